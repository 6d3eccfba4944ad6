using System;
using System.Collections;
using System.IO;
using System.Xml;

namespace Sage.Configuration
{
	/// <summary>
	/// When a NamedPropertyStorage writes its properties to its file.
	/// </summary>
	public enum SavePolicy
	{
		SaveOnDemand
	}

	/// <summary>
	/// A user's named set of string properties, kept in the file
	/// &lt;ApplicationData&gt;/Sage/PropertyStorage/&lt;name&gt;.xml; written when Save is called.
	/// </summary>
	public class NamedPropertyStorage : IDisposable
	{
		private readonly string _file;
		private readonly Hashtable _properties = new Hashtable();

		public NamedPropertyStorage(string name, SavePolicy policy)
		{
			_file = Path.Combine(Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Sage"), "PropertyStorage"), name + ".xml");
			if (File.Exists(_file))
			{
				XmlDocument doc = new XmlDocument();
				doc.Load(_file);
				foreach (XmlElement property in doc.DocumentElement.ChildNodes)
				{
					_properties[property.GetAttribute("Name")] = property.InnerText;
				}
			}
		}

		/// <summary>
		/// The value of the property, empty when it was never written.
		/// </summary>
		public string ReadProperty(string name)
		{
			return (string)_properties[name] ?? string.Empty;
		}

		public void WriteProperty(string name, string value)
		{
			_properties[name] = value;
		}

		public void Save()
		{
			XmlDocument doc = new XmlDocument();
			doc.AppendChild(doc.CreateElement("Properties"));
			foreach (DictionaryEntry entry in _properties)
			{
				XmlElement property = doc.CreateElement("Property");
				property.SetAttribute("Name", (string)entry.Key);
				property.InnerText = (string)entry.Value;
				doc.DocumentElement.AppendChild(property);
			}
			Directory.CreateDirectory(Path.GetDirectoryName(_file));
			doc.Save(_file);
		}

		public void Dispose()
		{
		}
	}
}
