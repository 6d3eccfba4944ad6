/*
 * Saves and restores objects as XML files in the current user's isolated storage for the calling
 * assembly, grouping the files under a folder named by BucketName. The roaming flag picks the
 * store, so an object must be loaded with the same flag it was stored with. The Save event lets
 * other objects write their own settings when SaveSettings runs. The static methods convert
 * objects to and from XML strings without using storage.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using System.IO.IsolatedStorage;

namespace Sage.AOF
{
	/// <summary>
	/// Summary description for SettingsCoordinator.
	/// </summary>
	public class SettingsCoordinator
	{
		private string _bucketName = "General";
        public delegate void SaveHandler();
        public event SaveHandler Save;

        public void SaveSettings()
        {
            if (Save != null) { Save(); }
        }

        /// <summary>
        /// Get/Set the name of the bucket to store and load data from.
        /// </summary>
        public string BucketName
        { 
            get { return _bucketName; }
            set
            { 
                _bucketName = value;
                // An empty name falls back to "General", while null is kept as given.
                if (_bucketName != null && _bucketName.Length == 0) { _bucketName = "General"; }
            }
        }

		public void Store(string name, object objectToStore, bool roaming)
		{
			IsolatedStorageFile file = IsolatedStorageFile.GetStore(IsolatedStorageScope.User | IsolatedStorageScope.Assembly | (roaming ? IsolatedStorageScope.Roaming : IsolatedStorageScope.None), null, null);
			file.CreateDirectory(_bucketName);
			// FileMode.Create replaces any earlier file of the same name. A null objectToStore
			// therefore leaves an empty file, which Load later reads back as null.
			IsolatedStorageFileStream stream = new IsolatedStorageFileStream(Path.Combine(_bucketName, name), FileMode.Create, file);

            if (objectToStore != null)
            {
                XmlSerializer XMLSerializer = new XmlSerializer(objectToStore.GetType());
                XMLSerializer.Serialize(stream, objectToStore);
            }
            stream.Close();
			file.Close();
		}

		public object Load(string name, Type type, bool roaming)
		{
            XmlTextReader reader = null; 
            IsolatedStorageFile file = null;
            IsolatedStorageFileStream stream = null;

            // Any failure here ends in the catch block and returns null, whether the file is
            // missing, the bucket folder is missing or the XML does not match type.
            try
            {
                file = IsolatedStorageFile.GetStore(IsolatedStorageScope.User | IsolatedStorageScope.Assembly | (roaming ? IsolatedStorageScope.Roaming : IsolatedStorageScope.None), null, null);	
                stream = new IsolatedStorageFileStream(Path.Combine(_bucketName,name), FileMode.Open, file);

                XmlSerializer XMLSerializer = new XmlSerializer(type);
                reader = new XmlTextReader(stream);
                // A null resolver keeps the reader from fetching any external resources that the
                // stored XML refers to.
                reader.XmlResolver = null;
                return XMLSerializer.Deserialize(reader);
            }
            catch
            {
                // File must not exist yet.
                return null;
            }
            finally
            {
                if (reader != null) { reader.Close(); }
                if (stream != null) { stream.Close(); }
                if (file  != null) { file.Close(); }
            }
		}

        public static string GenericSerialize(object objectToSerialize)
        {
            string result = null;
            if (objectToSerialize != null)
            {
                Stream stream = new MemoryStream();

                XmlSerializer serializer = new XmlSerializer(objectToSerialize.GetType()); 
                XmlTextWriter writer = new XmlTextWriter(stream, System.Text.Encoding.Default);
                serializer.Serialize(writer, objectToSerialize);

                stream.Seek(0, SeekOrigin.Begin);

                XmlDocument doc = new XmlDocument();
                doc.Load(stream);
                // Reloading the bytes into an XmlDocument and taking the root element's OuterXml
                // drops the XML declaration, leaving only the element text.
                result = doc.DocumentElement.OuterXml;

                // Cleanup
                writer.Close();
            }
            return result;
        }

        public static object GenericDeserialize(string data, Type type)
        {
            XmlSerializer serializer = new XmlSerializer(type);
            // The Document node type makes the reader parse data itself as XML content rather than
            // treat it as a file name.
            XmlTextReader reader = new XmlTextReader(data, XmlNodeType.Document, null);
            reader.XmlResolver = null;
            return serializer.Deserialize(reader);
		}
	}
}
