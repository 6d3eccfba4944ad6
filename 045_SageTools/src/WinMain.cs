using System;
using System.Xml;

// This tool will fetch data from the Manifest file
// and send it to another repository 
// for processing and sales tracking.
namespace Sage.Tools
{
	public class WinMain
	{
		public WinMain()
		{
		}

		[STAThread]
		static void Main()
		{
            // Any failure ends the process with no output and a normal exit. Missing files,
            // registry entries, or network errors all end up here.
            try
            {
                // first we need to fetch
                // the manifest file data
                DataCollectionService manifestReader = new DataCollectionService();

                // manifestReader is pulling the data directly from the 
                // manifest file.
                // now we need to transform it into a format that can be understood
                // by our new web service.

                XmlDocument webMessage = new XmlDocument();

                // We are going to create a node called 'ProductInstallation'
                // the other elements and attributes we add onto it are there to describe
                // what information we are collecting and any details (ex: registration).
                XmlElement xmlInstallation = webMessage.CreateElement("ProductInstallation");
                // The root element must be appended before any children, because an XmlDocument
                // allows only one document element.
                webMessage.AppendChild(xmlInstallation);

                // here is our registration element and all of the associated data that goes with it.
                XmlElement xmlRegistration = webMessage.CreateElement("Registration");
                XmlAttribute attrRegName = webMessage.CreateAttribute("name");
                attrRegName.Value = manifestReader.RegistrationName;
                // Setting the attribute Value escapes quotes, ampersands, and angle brackets in
                // the name, so any registration text is accepted.
                xmlRegistration.Attributes.Append(attrRegName);
                xmlInstallation.AppendChild(xmlRegistration);

                // here we create an attribute for the registration node.
                // this is the registration number or often called the client number.
                XmlAttribute attrRegNumber = webMessage.CreateAttribute("number");
                attrRegNumber.Value = manifestReader.RegistrationNumber;
                xmlRegistration.Attributes.Append(attrRegNumber);
                // The element is already a child of the root, so appending it again only moves it
                // back to the end. It is not duplicated.
                xmlInstallation.AppendChild(xmlRegistration);

                // this is the product manifest piece
                XmlElement xmlManifest = webMessage.CreateElement("ProductManifest");
                // the manifest data is built to be an xml that we are inserting immediatly below
                // top profile manifest node.
                xmlManifest.InnerXml = manifestReader.ProductManifest;
                // Assigning InnerXml reparses the manifest fragment. Malformed markup throws
                // XmlException here, and the catch below swallows it, so nothing is sent.
                xmlInstallation.AppendChild(xmlManifest);

                // this tool uses the http post method to send data to our web service.
                HttpSendService sendService = new HttpSendService();

                // this address is subject to change...
                sendService.URL = "http://productinstall.example:8080/default.aspx";

                // assigning the complete outer xml to our properties payload.
                sendService.Message = webMessage.OuterXml;
                // This runs synchronously on the main thread and uses the default request timeout.
                sendService.Send();
            }
            catch( Exception )
            {
                // do nothing
                // dont need to error
            }
		}
	}
}
