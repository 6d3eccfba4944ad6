/*
 * Reads localized text items from an XML file whose existence is checked on construction and
 * whenever a different file is assigned. GetText resolves a single node by XPath, and
 * GetTextCollection gathers every item element under an XPath. Both reload the file on each call
 * and pass each node to _GetItemValue. That method picks the value for the current thread culture,
 * falls back to a default, and runs untyped or "raw" values through
 * FormattingService.ReplaceDescriptions.
 */
using System;
using System.IO;
using System.Collections;
using System.Xml;
using System.Globalization;
using System.Threading;
using Sage.Business.CRE;

using Sage.AOF;

namespace Sage.Business.CRE
{
	public class TextService
	{
		private FileInfo _file;
		private string _itemNodeName = "Item";
		private string _cultureNodeName = "culture";

		/// <summary>
		/// An empty name throws ArgumentException, and a path to a missing file throws
		/// FileNotFoundException carrying only the short file name.
		/// </summary>
		public TextService(string fullFileName)
		{
			if(fullFileName.Length == 0)
			{
				throw new ArgumentException("Text service construction requires a valid file name.", "fullFileName");
			}
			_file = new FileInfo(fullFileName);
			if(!_file.Exists)
			{
				throw new FileNotFoundException(_file.Name);
			}
		}

		public TextService(FileInfo file)
		{
			if(file.FullName.Length == 0)
			{
				throw new ArgumentException("Text service construction requires a valid file name.", "fullFileName");
			}
			if(!file.Exists)
			{
				throw new FileNotFoundException(file.Name);
			}

			this._file = file;
		}

		public string FileName
		{
			get
			{
				return this._file.FullName;
			}
			set
			{	
				if(value.Length == 0)
				{
					throw new Exception("File property on the text service requires a valid file name.");
				}
		
				// Assigning the current full path again does nothing, so no existence check is
				// repeated.
				if(_file.FullName != value)
				{
					_file = new FileInfo(value);
					if(!_file.Exists)
					{
						throw new FileNotFoundException(_file.Name);
					}
				}
			}
		}

		public FileInfo File
		{
			get
			{
				return this._file;
			}
			set
			{
				// Only a file with a different full path is checked and stored; the same path
				// keeps the existing FileInfo.
				if(this._file.FullName != value.FullName)
				{
					// Verify that the file exists
					if(!value.Exists)
					{
						throw new FileNotFoundException(value.Name);
					}
				
					this._file =  value;
				}
			}
		}

		/// <summary>
		/// Used only by GetTextCollection as the descendant element name to collect, defaulting to
		/// "Item".
		/// </summary>
		public string ItemNodeName
		{
			get
			{
				return this._itemNodeName;
			}
			set
			{
				_itemNodeName = value;
			}
		}

		/// <summary>
		/// Names the child elements that _GetItemValue scans for lang/value pairs.
		/// </summary>
		public string CultureNodeName
		{
			get
			{
				return this._cultureNodeName;
			}
			set
			{
				_cultureNodeName = value;
			}
		}

		public string GetText(string xpathExpression)
		{
			WorkingSet ws = new WorkingSet();
			CultureInfo rManager = new CultureInfo("en-US");

			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.Load(_file.FullName);
			XmlNode node;
			XmlElement root = doc.DocumentElement;
			// The expression is evaluated relative to the document element; when nothing matches,
			// an empty string is returned.
			node = root.SelectSingleNode(xpathExpression);

			string retVal = "";
			if(node != null)
			{
				retVal = _GetItemValue(node);
			}

			return retVal;
		}

		public ArrayList GetTextCollection(string xpathExpression)
		{
			string itemValue = "";
			ArrayList retVal = new ArrayList();
			
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			
			doc.Load(_file.FullName);
			XmlNodeList nodes;
			XmlElement root = doc.DocumentElement;
			// For example, "Messages" becomes "Messages//Item", which matches Item elements at any
			// depth under Messages in document order.
			nodes = root.SelectNodes(xpathExpression+"//"+_itemNodeName);
			
			foreach(XmlNode node in nodes)
			{
				itemValue = _GetItemValue(node);
				retVal.Add(itemValue);
			}
			return retVal;
		}

		private string _GetItemValue(XmlNode item)
		{
			CultureInfo thisTextCulture;
			thisTextCulture = Thread.CurrentThread.CurrentCulture;
						
			string type = "raw";

			string retVal="";
			string defaultVal="";
			string itemValue = "";
			string txtCulture="";

			// if the current item has child nodes.  we are working with culture/value pairs.
			if(item.HasChildNodes)
			{
				// Text as the first child means the item holds its value inline, so no culture
				// selection is applied.
				if(item.FirstChild is XmlText)
				{
					itemValue = item.InnerText;
				}
				else
				{
					XmlNodeList valueNodes;
					valueNodes = item.SelectNodes("./"+_cultureNodeName);
					// Each culture element must have lang and value attributes. With lang=""
					// value="Hello" and lang="fr-FR" value="Bonjour", an fr-FR thread gets
					// "Bonjour" and a de-DE thread gets the default "Hello".
					foreach(XmlNode valueNode in valueNodes)
					{
						XmlNode langAttribute = valueNode.SelectSingleNode("./@lang");
						txtCulture = langAttribute.Value;
						XmlNode valueAttribute = valueNode.SelectSingleNode("./@value");
						itemValue = valueAttribute.Value;
						// sets the default if not specified
						if(txtCulture.Length == 0)
						{
							defaultVal = itemValue;
						}
						// exit out of the looking if a culture match
						if(txtCulture == thisTextCulture.Name)
						{
							break;
						}
						// if not a culture match and not the default.... clear item value
						itemValue = "";
					}
					// if the culture was not matched, use the value from the default culture
					if(itemValue.Length == 0)
					{
						itemValue = defaultVal;
					}
				}
			} 
			// no culture element exists
			else
			{
				// look for culture/value attributes
				XmlNode valAttribute = item.SelectSingleNode("./@value");
				if(valAttribute != null)
				{
					itemValue = valAttribute.Value;
				}
				XmlNode cultAttribute = item.SelectSingleNode("./@culture");
				if(cultAttribute != null)
				{
					txtCulture = cultAttribute.Value;
				}
				if(txtCulture.Length > 0)
				{
					if(txtCulture != thisTextCulture.Name)
					{
						itemValue = "";
					}
				}
			}
			// find the type of the item
			XmlNode typeAttribute = item.SelectSingleNode("./@type");
			if(typeAttribute != null)
			{
				type = typeAttribute.Value;
			}
			// process the value
			if(type == "raw")
			{
				FormattingService frm = new FormattingService();
				itemValue = frm.ReplaceDescriptions(itemValue);
			}
			
			return itemValue;
		
		}
	}
}
