using System;
using System.IO;
using System.Threading;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;

namespace Sage.Services
{
	/// <summary>
	/// ProductManifest Class
	/// </summary>
	public class ProductManifest : IDisposable
	{
        #region constants
        private const string FileName = "ProductManifest.xml";
        private const string FolderName = "Larkspur";
        #endregion

        /// <summary>
        /// When set, all loads and saves use a ".test" copy of the file so tests do not touch the
        /// real manifest.
        /// </summary>
        public static bool testing = false;

        #region private class members
        // our internal list of suites, do not allow access to this property, but allow it to be serialized
        private UniqueArrayList _suites = new UniqueArrayList();
        private FileSystemWatcher _watcher = null;
        private FileSystemEventHandler _changeMethod = null;
        /// <summary>
        /// Set by Save so the watcher ignores the change event caused by this instance's own write.
        /// </summary>
        private bool _saved = false;
        #endregion

        #region constructors
        /// <summary> Default Constructor </summary>
		public ProductManifest()
		{
            Initialize();
        }

        /// <summary>
        /// If the file is missing or empty, Load writes a new empty file and returns null, so no
        /// watcher is started on that path until a later Save.
        /// </summary>
        public ProductManifest(bool loadFromDisk)
        {
            Initialize();

            if (!loadFromDisk)
                return;

            ProductManifest newpm = Load();
            if (newpm != null)
            {
                Copy(newpm);

                // monitor the file for changes
                string filename = GetFileName();
                if (_watcher == null)
                {
                    _watcher = new FileSystemWatcher(Path.GetDirectoryName(filename), Path.GetFileName(filename));
                    MonitorFile();
                }

                // Only unhooks the temporary manifest's watcher, if any; the suites it loaded now
                // belong to this instance.
                newpm.Dispose();
            }
        }

        // create product manifest using xml data
        public ProductManifest(string data)
        {
            Initialize();

            // Capacity is only a starting size; the stream grows if the encoded text is longer.
            MemoryStream stream = new MemoryStream(data.Length * 2);
            TextWriter writer = new StreamWriter(stream);
            writer.Write(data);
            writer.Flush();
            stream.Seek(0, SeekOrigin.Begin);

            XmlSerializer serializer = new XmlSerializer(typeof(ProductManifest));
            XmlTextReader xmlreader = new XmlTextReader(stream);
            // A null resolver stops the reader fetching external DTDs or entities named in the
            // XML.
            xmlreader.XmlResolver = null;

            ProductManifest pm = (ProductManifest)serializer.Deserialize(xmlreader);
            Copy(pm);

            if (xmlreader != null)
                xmlreader.Close();
        }
        #endregion

        #region public properties
        /// <summary>
        /// List of suites
        /// </summary>
        [XmlArrayItem(Type = typeof(Suite))]
        public ArrayList Suites
        {			
			get { return _suites; }
			// The serializer fills the list through this setter, so every suite still passes the
			// Name plus Version uniqueness check; a duplicate throws.
			set 
            { 
                _suites.Clear();
                foreach(Object suite in value)
                    _suites.Add(suite);
            }
        }
        #endregion

        /// <summary>
        /// Both name and version must match exactly (case-sensitive); returns null when no suite
        /// matches.
        /// </summary>
        public Suite GetSuite(string suitename, string suiteversion)
        {
            foreach (Suite s in _suites)
                if (s.Name == suitename && s.Version == suiteversion)
                    return s;
            return null;
        }

        /// <summary>
        /// Selects suites that have at least one product patch in the given status; suite-level
        /// patches are not considered here.
        /// </summary>
        public ArrayList GetSuites(Patch.PatchStatus status)
        {
            ArrayList returnValue = new ArrayList();
            foreach (Suite s in _suites)
            {
                if (s.HasProducts(status))
                    returnValue.Add(s);
            }
            return returnValue;
        }

        // this is to return the data for when we respond to a call letting us know about ourself
        public string GetData()
        {
            MemoryStream stream = new MemoryStream();
            XmlSerializer serializer = new XmlSerializer(typeof(ProductManifest));
            serializer.Serialize(stream, this);

            stream.Seek(0, SeekOrigin.Begin);
            TextReader reader = new StreamReader(stream);
            string data = reader.ReadToEnd();
            reader.Close();

            return data;
        }

        #region private methods
        #region serialization methods
        /// <summary> Get the filename where the product manifest gets saved and loaded from </summary>
        /// <returns> Return the full path to the ProductManifest.xml file </returns>
        public static string GetFileName()
        {
            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), FolderName);
            // Creates the folder on first use so the later file write cannot fail for a missing
            // directory.
            Directory.CreateDirectory(path);
            string filename = Path.Combine(path, FileName) + (testing ? ".test" : "");
            return filename;
        }

        /// <summary> Save the product code object to a file </summary>
        public void Save()
        {
            _saved = true;

            string filename = GetFileName();
            // CreateText overwrites any existing file; its write raises the watcher event that
            // _saved suppresses.
            TextWriter p = File.CreateText(filename);

            XmlSerializer serializer = new XmlSerializer(typeof(ProductManifest));
            serializer.Serialize(p, this);
            p.Close();

            if (File.Exists(filename) && _watcher == null)
            {
                // monitor the file for changes
                _watcher = new FileSystemWatcher(Path.GetDirectoryName(filename), Path.GetFileName(filename));
                MonitorFile();
            }
        }

        /// <summary> Load the filename and deserialize it so we have information about products owned contained in the data file </summary>
        private ProductManifest Load()
        {
            string filename = GetFileName();
            ProductManifest productManifest = null;

            if (File.Exists(filename))
            {
                XmlTextReader xmlReader = null;
                TextReader reader = new StreamReader(File.OpenRead(filename));
                XmlSerializer serializer = new XmlSerializer(typeof(ProductManifest));

                xmlReader = new XmlTextReader(reader);
                xmlReader.XmlResolver = null;
                try
                {
                    Object o = serializer.Deserialize(xmlReader);
                    if (o != null && o is ProductManifest)
                        productManifest = (ProductManifest)o;
                }
                catch (InvalidOperationException)
                {
                    productManifest = null;
                }

                if (xmlReader != null)
                    xmlReader.Close();

                if (reader != null)
                    reader.Close();
            }
            
            // A missing file, or content that is not a manifest, is replaced by this instance's
            // current contents.
            if (productManifest == null)
            {
                Save();
                productManifest = null;
            }

            return productManifest;
        }
        #endregion

        #region file monitoring
        private void MonitorFile()
        {
            if (_watcher == null)
                return;

            this._changeMethod = new FileSystemEventHandler(_watcher_Changed);
            _watcher.EnableRaisingEvents = true;
            this._watcher.Changed += this._changeMethod;
        }
        private void _watcher_Changed(object sender, FileSystemEventArgs e)
        {
            // Waits for the writing process to finish before reading, since the event can fire
            // while the file is still locked or partly written.
            Thread.Sleep(500);
            // if we are the ones changing the file we dont need do anything about it
            if (_saved)
            {
                // reset the saved flag so that we can now monitor future changes
                _saved = false;
            }
            else if (e.ChangeType ==  WatcherChangeTypes.Changed)
            {
                ProductManifest newpm = Load();
                // Load returns null if the file vanished, so Copy and Dispose are skipped in that
                // case.
                if (newpm != null)
                {
                    Copy(newpm);
                    newpm.Dispose();
                }
            }
        }
        #endregion

        /// <summary> Copy another product manifest into this one </summary>
        private void Copy(ProductManifest p)
        {
            // Items are shared, not cloned, with the source manifest.
            _suites.Clear();

            foreach (Suite s in p.Suites)
                _suites.Add(s);
        }

        /// <summary> Make sure our unique properties in our local collections are defined </summary>
        private void Initialize()
        {
            // Unique keys are added only while the list is empty, so repeated calls do not add
            // "Name" and "Version" twice.
            if (_suites.Count == 0)
            {
                _suites.UniqueProperties.Add("Name");
                _suites.UniqueProperties.Add("Version");
            }
        }
        #endregion

        #region IDisposable Members

        /// <summary>
        /// Only detaches the change handler; the watcher keeps raising events into nothing
        /// afterwards.
        /// </summary>
        public void Dispose()
        {
            if (_watcher != null)
                this._watcher.Changed -= this._changeMethod;
        }

        #endregion
    }
}
