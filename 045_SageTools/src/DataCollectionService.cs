using System;
using System.IO;
using Microsoft.Win32;
using System.Xml;

namespace Sage.Tools
{
	/// <summary>
	/// This class is for reading a manifest file that
	/// includes all of the solvinor product installation
	/// configuration and packages installed.
	/// </summary>
	internal sealed class DataCollectionService
	{

		private string _registrationName = string.Empty;
		private string _registrationNumber = string.Empty;
		private string _productManifest = string.Empty;

		/// <summary>
		/// Constructor for the Installation Manifest Reader
		/// and will load up the XML manifest file.
		/// </summary>
		public DataCollectionService()
		{
			LoadData();
		}

		/// <summary>
		/// Returns the path and filename for the Product Manifest file
		/// </summary>
		private string ProductManifestPath
		{
			get
			{
				return Path.Combine( Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), 
									 "Larkspur" + Path.DirectorySeparatorChar + 
									 "ProductManifest.xml" );
			}
		}

		private string InstallActivationPath
		{
			get
			{
				return Path.Combine( SolvinorSystemDirectory, 
									 "WinInst" + Path.DirectorySeparatorChar +
									 "AccActivation.xml" );
			}
		}
		private string SolvinorSystemDirectory
		{
			get
			{
				// The key is opened read-only from HKLM. A missing key or value throws, so
				// LoadData fails before it checks any file.
				RegistryKey generalKey = Registry.LocalMachine.OpenSubKey(@"Software\Solvinor\General", false );
				if ( generalKey == null )
				{
					throw new Exception( "Solvinor General Registry key does not exist.");
				}
				object value = generalKey.GetValue("System Directory" );
				if ( value == null )
				{
					throw new Exception("System Directory Key in Solvinor General Registry does not exits.");
				}
				// The cast throws InvalidCastException if the value is stored as a non-string
				// registry type.
				return (string)value;
			}
		}

		/// <summary>
		/// Fetches the ProductManifest XML 
		/// </summary>
		public string ProductManifest
		{
			get
			{
				return _productManifest;
			}
		}

		/// <summary>
		/// fetches the Registration Number, aka Client Number.
		/// </summary>
		public string RegistrationNumber
		{
			get
			{
				return _registrationNumber;
			}
		}

		/// <summary>
		/// fetches the registration name.
		/// </summary>
		public string RegistrationName
		{
			get
			{
				return _registrationName;
			}
		}

		/// <summary>
		/// Loads the XML Manifest file into memory so that it
		/// can be referenced by the client.
		/// </summary>
		private void LoadData()
		{
			// Both files are checked before either is parsed, so a half-installed machine fails
			// before any XML is read.
			if ( File.Exists(InstallActivationPath)==false ) 
			{
				throw new Exception("Sage Solvinor Install activation file not found.");
			}

			if ( File.Exists( ProductManifestPath ) == false ) 
			{
				throw new Exception("Sage Solvinor Product Manifest file not found.");
			}

			XmlDocument xmlDoc = new XmlDocument();
			// With no resolver, external entities and DTD references in the file are never
			// fetched.
			xmlDoc.XmlResolver = null;
			xmlDoc.Load( InstallActivationPath );
			// The "//" search matches a Configuration element at any depth. Only the first match
			// is used.
			XmlNode node = xmlDoc.SelectSingleNode( "//Configuration/RegistrationName" );
			if ( node == null )
			{
				throw new Exception("Unable to locate Registration Name in install activation file.");
			}
			// InnerText flattens any child markup, so only the text content is kept.
			_registrationName = node.InnerText;

			// The client number is stored as the registration number, and WinMain posts it under
			// that name.
			node = xmlDoc.SelectSingleNode( "//Configuration/ClientNumber" );
			if ( node == null )
			{
				throw new Exception("Unable to locate Registration Number in install activation file.");
			}
			_registrationNumber = node.InnerText;

			//
			// lets load up the product manifest now
			//
			xmlDoc = new XmlDocument();
			// The new document needs its own null resolver. The setting does not carry over from
			// the previous instance.
			xmlDoc.XmlResolver = null;
			xmlDoc.Load( ProductManifestPath );
			XmlNode manifest = xmlDoc.SelectSingleNode( "//ProductManifest" );
			if ( manifest == null )
			{
				throw new Exception("Unable to locate Product information in ProductManfest file.");
			}
			// InnerXml drops the ProductManifest wrapper itself. WinMain re-wraps the children in
			// its own element of the same name.
			_productManifest = manifest.InnerXml;
		}
	}
}
