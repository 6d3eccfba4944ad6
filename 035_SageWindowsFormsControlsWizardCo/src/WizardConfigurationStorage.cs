/*
 * Stores, per setup abbreviation and per Windows user, the ID of the wizard element that was last
 * active, in WizardConfiguration.xml inside the given folder. The constructor loads that file or
 * starts an empty SetupConfiguration document, adds an element named by the abbreviation if it is
 * missing, and saves. The getter and setter then work on a child of that element named by the
 * encoded user name, so the constructor must run first.
 */
using System.Windows.Forms;
using System.Xml;
using System.IO;

namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// This cl will handle the refreshing of mysetup configuration file.
	/// </summary>
	internal class WizardConfigurationStorage
	{
		private const string DOCELEMENT = "<SetupConfiguration></SetupConfiguration>";
		private const string LASTACTIVEELEM = "LastActiveElementID";
		private const string CONFIGFILENAME = "\\WizardConfiguration.xml"; 
		/// <summary>
		/// Joined with the abbreviation this forms an XPath with descendant steps, e.g.
		/// abbreviation ACC gives //SetupConfiguration//ACC.
		/// </summary>
		private const string ROOT_NODE = "//SetupConfiguration//";
		
		private XmlDocument _xmlDoc;
		private string _setupAbbr;
		private string _userName;
		private string _sFileName;

		public WizardConfigurationStorage( string sAbbr, string sConfigPath)
		{
			_setupAbbr = sAbbr;
			// EncodeLocalName turns the user name into a legal XML element name (a space becomes
			// _x0020_), so it can be used as the tag of the per-user element.
			_userName = XmlConvert.EncodeLocalName( SystemInformation.UserName);
			_sFileName = sConfigPath + CONFIGFILENAME;

			if(!File.Exists( _sFileName))
			{
				// Reading the property creates _xmlDoc; the lines below use the field directly and
				// depend on this having happened.
				ConfigurationStorageDocument.LoadXml( DOCELEMENT);
			}
			else
			{
       			ConfigurationStorageDocument.Load( _sFileName);
			}

			XmlNode oNode = _xmlDoc.SelectSingleNode( ROOT_NODE + _setupAbbr);
			if( oNode == null)
			{
				XmlElement e1 = _xmlDoc.CreateElement( _setupAbbr);
				_xmlDoc.DocumentElement.AppendChild(e1);
				_xmlDoc.Save( _sFileName);
			}
		}
		private XmlDocument ConfigurationStorageDocument
		{
			get
			{
				if( _xmlDoc == null)
				{
					_xmlDoc = new XmlDocument();
					_xmlDoc.XmlResolver = null;
				}
				return _xmlDoc;
			}
		}
		public string GetLastActiveElementID()
		{
			XmlNode oNode = _xmlDoc.SelectSingleNode( ROOT_NODE + _setupAbbr);
			foreach( XmlNode xNode in oNode.ChildNodes)
			{
				if( xNode.Name == _userName)
				{
					foreach( XmlAttribute xAttrib in xNode.Attributes)
					{
						if( xAttrib.Name == LASTACTIVEELEM)
						{
							return xAttrib.Value;
						}
					}
				}
			}
			return null;
		}
		public void SetLastActiveElementID( string sLastActiveElementID)
		{
			// Null or empty IDs are ignored, so nothing is written and the file is left as it was.
			if( sLastActiveElementID == null || sLastActiveElementID == "")
			{
				return;			
			}
			XmlNode oNode = _xmlDoc.SelectSingleNode( ROOT_NODE + _setupAbbr);
			bool bFound = false;
			foreach( XmlNode xNode in oNode.ChildNodes)
			{
				if( xNode.Name == _userName)
				{
					foreach( XmlAttribute xAttrib in xNode.Attributes)
					{
						if( xAttrib.Name == LASTACTIVEELEM)
						{
							xAttrib.Value = sLastActiveElementID;
							bFound = true;
							break;
						}
					}
					break;
				}
			}
			// bFound stays false both when no user element exists and when one exists without the
			// attribute; in either case a new user element holding the ID is appended, and the
			// file is saved on every accepted call.
			if( !bFound)
			{
				XmlElement e1 = _xmlDoc.CreateElement( _userName);
				e1.SetAttribute( LASTACTIVEELEM, sLastActiveElementID);
				oNode.AppendChild( e1);
			}
			_xmlDoc.Save( _sFileName);
		}
	}

}
