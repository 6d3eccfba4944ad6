using System;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using Sage.Business.CRE;

namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// Helper class that reads a document and provides information about the Wizard configuration.
	/// </summary>
	internal class ArchiveMetaData
	{
		private XmlDocument _doc = null;
		private static bool _isNodeValid = true;

		public ArchiveMetaData(XmlDocument document)
		{
			// validate the document against the schema
			if(!ValidateNode(document))
				throw new ApplicationException("Invalid Archive XML");

			_doc = document;
		}

		/// <summary>
        /// Determines if the meta data contains only one data type.
		/// </summary>
		public bool OnlyOneDataType()
		{
			XmlNodeList dataTypes = _doc.SelectNodes("/ArchiveWizard/DataTypes/Type");

			// Zero types, or two or more, both give false.
			if(dataTypes.Count == 1)
				return true;
			else
				return false;
		}

		/// <summary>
		/// Return the single data type.
		/// </summary>
		public string SingleDataType
		{
			get
			{
				XmlNodeList dataTypes = _doc.SelectNodes("/ArchiveWizard/DataTypes/Type");

				if(dataTypes.Count == 1)
				{
					// Name is read without a null check; a Type without a Name attribute throws
					// here.
					string text = dataTypes[0].Attributes["Name"].Value;
					IFormattingService formattingService = new FormattingService();
					text = formattingService.ReplaceDescriptions(text);
                    return text;
                }
				else
					return null;
			}
		}

		/// <summary>
		/// Returns list of top-level data types (e.g. code, base identity, etc).
		/// </summary>
		public string[] TopLevelDataTypes
		{
			get
			{
				XmlNodeList dataTypes = _doc.SelectNodes("/ArchiveWizard/DataTypes/Type");
				// Array order follows document order of the Type nodes; an empty list gives an
				// empty array.
				string[] types = new string[dataTypes.Count];

				for(int i=0; i < dataTypes.Count; i++)
				{
					string text = dataTypes[i].Attributes["Name"].Value;
					IFormattingService formattingService = new FormattingService();
					types[i] = formattingService.ReplaceDescriptions(text);
				}

				return types;
			}
		}

		/// <summary>
		/// Returns list of criteria element ID's for a given data type (e.g. code, base identity, etc).
		/// </summary>
		public string[] CriteriaElementIDs(string dataType)
		{
			XmlNode node = GetTypeNode(dataType);

			// Throws NullReferenceException if the type has no Elements or CriteriaElements child;
			// PreprocessingElementIDs tolerates a missing PreprocessingElements node instead.
			XmlNodeList elementNodes = node.SelectSingleNode("Elements").SelectSingleNode("CriteriaElements").SelectNodes("Element");

			return ElementIDs(elementNodes);
		}

		/// <summary>
		/// Returns list of preprocessing element ID's for a given data type (e.g. code, base identity, etc).
		/// </summary>
		public string[] PreprocessingElementIDs(string dataType)
		{
			XmlNode node = GetTypeNode(dataType);

			XmlNode preNode = node.SelectSingleNode("Elements").SelectSingleNode("PreprocessingElements");

			if(preNode != null)
			{
				XmlNodeList elementNodes = preNode.SelectNodes("Element");

				return ElementIDs(elementNodes);
			}
			else
				return null;
		}

		/// <summary>
		/// Returns list of warning elements.
		/// </summary>
		public ElementMetaData[] WarningElements()
		{
			int count = 0;
			XmlNode warnNode = _doc.SelectSingleNode("ArchiveWizard").SelectSingleNode("WarningElement");
			XmlNode elementNode = null;

			if(warnNode != null)
			{
				elementNode = warnNode.SelectSingleNode("Element");
				// Any further Element children under WarningElement are ignored.
				count = 1; // only one warning element is loaded
			}

			// Array is empty when WarningElement is absent; if WarningElement has no Element
			// child, the array has one null entry.
			ElementMetaData[] elements = new ElementMetaData[count];
			if((count == 1) && (elementNode != null))
			{
				elements[0] = new ElementMetaData(elementNode);
			}

			return elements;
		}

		/// <summary>
		/// Returns list of criteria elements.
		/// </summary>
		public ElementMetaData[] CriteriaElements()
		{
			return GetElements("CriteriaElements");
		}

		/// <summary>
		/// Returns list of preprocessing elements.
		/// </summary>
		public ElementMetaData[] PreprocessingElements()
		{
			return GetElements("PreprocessingElements");
		}

		/// <summary>
		/// Returns the WelcomePage description.
		/// </summary>
		public StringBuilder WelcomePageDescription
		{
			get
			{
				XmlNode node = _doc.SelectSingleNode("ArchiveWizard").SelectSingleNode("WelcomePage");

				return GetPageAttribute(node, "Description");
			}
		}

		/// <summary>
		/// Returns the SelectData description.
		/// </summary>
		public StringBuilder SelectDataPageDescription
		{
			get
			{
				XmlNode node = _doc.SelectSingleNode("ArchiveWizard").SelectSingleNode("SelectDataPage");

				return GetPageAttribute(node, "Description");
			}
		}

		/// <summary>
		/// Determines whether the JournalPage should displayed by its Display attribute.
		/// </summary>
		public bool DisplayJournalPage()
		{
			XmlNode node = _doc.SelectSingleNode("ArchiveWizard").SelectSingleNode("JournalPage");

			StringBuilder display = GetPageAttribute(node, "Display");

			bool showPage = true;	// default

			// An absent or empty Display attribute keeps the page visible; any other value must
			// parse as "True" or "False" (case-insensitive), or Convert.ToBoolean throws
			// FormatException.
			if(display.Length > 0)
				showPage = Convert.ToBoolean(display.ToString());

			return showPage;
		}

		/// <summary>
		/// Gets the string value that is displayed as a warning when the user is trying to cancel the moving in progress.
		/// </summary>
		public StringBuilder CancelMoveWarning
		{
			get
			{
				XmlNode node = _doc.SelectSingleNode("ArchiveWizard").SelectSingleNode("MovingPage");

				StringBuilder attribute = new StringBuilder();

				// Missing page or attribute yields an empty builder, never null, matching
				// GetPageAttribute.
				if (node != null && node.Attributes["CancelMoveWarning"] != null)
				{
					attribute.Append(node.Attributes["CancelMoveWarning"].Value);
				}

				return attribute;
			}
		}

		private XmlNode GetTypeNode(string dataType)
		{
			// match up the data type to a top-level type node
			XmlNode match = null;
			XmlNodeList dataTypes = _doc.SelectNodes("/ArchiveWizard/DataTypes/Type");

			foreach(XmlNode type in dataTypes)
			{
				IFormattingService formattingService = new FormattingService();
				string nodeType = type.Attributes["Name"].Value;
				nodeType = formattingService.ReplaceDescriptions(nodeType);
				
                // Comparison is against the name after ReplaceDescriptions, so callers must pass
                // the formatted text returned by TopLevelDataTypes or SingleDataType, not the raw
                // Name attribute.
                if (nodeType == dataType)
				{
					match = type;
					break;
				}
			}

			// throw an exception if we couldn't find a match
			if(match == null)
				throw new ApplicationException("No matching type node was found.");

			return match;
		}

		private ElementMetaData[] GetElements(string type)
		{
			// The path spans every data type, so elements from all Type nodes are returned
			// together in document order, not only those of one type.
			string xpath = String.Format("{0}/{1}/{2}", "/ArchiveWizard/DataTypes/Type/Elements", type, "Element");
			XmlNodeList elementNodes = _doc.SelectNodes(xpath);

			int count = 0;
			if(elementNodes != null)
				count = elementNodes.Count;

			ElementMetaData[] elements = new ElementMetaData[count];

			int i=0;

			if(elementNodes != null)
			{
				foreach(XmlNode element in elementNodes)
				{
					elements[i] = new ElementMetaData(element);
					++i;
				}
			}
					
			return elements;
		}

		private string[] ElementIDs(XmlNodeList nodeList)
		{
			if(nodeList != null)
			{
				string[] elementIDs = new string[nodeList.Count];

				for(int i=0; i < nodeList.Count; i++)
				{
					// An Element without an ID attribute throws NullReferenceException.
					elementIDs[i] = nodeList[i].Attributes["ID"].Value;
				}

				return elementIDs;
			}
			else
				return null;
		}

		/// <summary>
		/// Validate an XML document against a schema.
		/// </summary>
		/// <param name="node">XmlNode of the document to validate.</param>
		/// <returns>true if valid, false if not.</returns>
		private static bool ValidateNode(XmlNode node)
		{
			// The flag is static and shared by every instance, so it is reset before each run;
			// OnValidation only ever sets it to false. Two validations running at once on
			// different threads would share this one flag.
			_isNodeValid = true;

			Assembly assembly = Assembly.GetExecutingAssembly();
			string resourceName = "Sage.Windows.Forms.CRE.Archive.xsd";
			Stream stream = assembly.GetManifestResourceStream(resourceName);
			XmlTextReader schemaTextReader = new XmlTextReader(stream);
			System.IO.StringReader strReader = new System.IO.StringReader(node.OuterXml);
			XmlTextReader xmlReader = new XmlTextReader(strReader);
			// Resolvers that hold nothing, so validation never fetches external DTDs or entities
			// referenced by the document (under Mono a null resolver also hides the schema).
			xmlReader.XmlResolver = new System.Xml.Resolvers.XmlPreloadedResolver();
			XmlValidatingReader validatingReader = new XmlValidatingReader(xmlReader);
			validatingReader.XmlResolver = new System.Xml.Resolvers.XmlPreloadedResolver();
			validatingReader.ValidationType = ValidationType.Schema;
			validatingReader.Schemas.Add(null, schemaTextReader);
			validatingReader.ValidationEventHandler += new ValidationEventHandler(OnValidation);
			try
			{
				// Reading to the end is what drives validation; each schema error raises
				// OnValidation instead of throwing, so errors are collected rather than stopping
				// the read. Malformed XML still throws XmlException.
				while (validatingReader.Read())
				{
				}
			}
			catch (XmlException)
			{
				throw;
			}

			schemaTextReader.Close();
			stream.Close();
			strReader.Close();
			xmlReader.Close();
			validatingReader.Close();
			return _isNodeValid;
		}

		private static void OnValidation(object sender, ValidationEventArgs args)
		{
			_isNodeValid = false;
		}

		/// <summary>
		/// Gets a page attribute (description, etc) for a given page node.
		/// </summary>
		/// <param name="node">Node to retrieve attribute from.</param>
		/// <param name="attributeName">Name of the attribute to retrieve.</param>
		/// <returns>StringBuilder containing the attribute value.</returns>
		private StringBuilder GetPageAttribute(XmlNode node, string attributeName)
		{
			StringBuilder description = new StringBuilder();

			if(node != null && node.Attributes[attributeName] != null)
				description.Append(node.Attributes[attributeName].Value);

			return description;
		}
	
	} // class ArchiveMetaData

	/// <summary>
	/// Helper class that holds information about an element.
	/// </summary>
	internal class ElementMetaData
	{
		private XmlNode _element = null;

		public ElementMetaData(XmlNode element)
		{
			_element = element;
		}

		public string ID
		{
			// ID, Assembly and Type assume the attribute exists and throw NullReferenceException
			// otherwise; Title and HelpTopic fall back to an empty string.
			get { return _element.Attributes["ID"].Value; }
		}

		public string Assembly
		{
			get { return _element.Attributes["Assembly"].Value; }
		}

		public string Type
		{
			get { return _element.Attributes["Type"].Value; }
		}

		public string Title
		{
			get 
			{ 
				XmlAttribute attrib = _element.Attributes["Title"];
				if(attrib != null)
				{
					IFormattingService formattingService = new FormattingService();
					string text = attrib.Value;
					// The title text goes through the same ReplaceDescriptions formatting as type
					// names.
					text = formattingService.ReplaceDescriptions(text);
					return text;
				}
				else
					return String.Empty;
			}
		}

		public string HelpTopic
		{
			get
			{
				XmlAttribute attrib = _element.Attributes["HelpTopic"];

				if(attrib != null)
					return attrib.Value;
				else
					return String.Empty;
			}
		}
	}
}
