/*
 * Implements a data connection over a folder of data files. Open resolves the database qualifier
 * to a root folder and builds a DataFolder, TransactionGroup and DatabaseManager. It then
 * registers control tables and several cursor factories with the manager, so cursors can be
 * created by table name. Data files are found by a FileScanner whose specifications come from the
 * file-type list and the file-locations control table, and files rejected by DataFileFilter are
 * recorded in a corrupt-files table. File-system watchers on the root and each configured data
 * path call Reset, which only sets a flag; the next CreateFormatter, CreateCursor or
 * BeginTransaction sees the flag and rebuilds the tables and factories.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Threading;
using Sage.Configuration;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// Setters of the connection properties are checked with Validations.ClosedConnectState, and
    /// most other members are checked with Validations.OpenConnectState. Close, Reset, Dispose and
    /// the key methods skip that check.
    /// </summary>
    internal class AccountingDataConnection : IDataConnection, IDisposable, IKeyActivation, ICacheCoherencyControl
    {
        private const string InternalPrefix = "ZZ";
        private const string Data_DataTypeSuffix = "DATA";
        /// <summary>
        /// Composes to "ZZ_DATA". The names below all start with the same prefix, and ControlPrefix
        /// yields names such as "ZZ_CTL_XCF_SECTIONS".
        /// </summary>
        private const string InternalData_DataTypeSuffix = InternalPrefix + "_" + Data_DataTypeSuffix;
        private const string TableName_FileScan_Data = InternalPrefix + "_FILE_SCAN_DATA";
        private const string TableName_FileScan_CorruptData = InternalPrefix + "_FILE_SCAN_CORRUPT_DATA";
        private const string TableName_TableFileScan_Data = InternalPrefix + "_TABLE_FILE_SCAN_DATA";
        private const string TableName_DictFileScan_Data = InternalPrefix + "_DICT_FILE_SCAN_DATA";
        private const string TableName_X_DictFileScan_Data = InternalPrefix + "_X_DICT_FILE_SCAN_DATA";
        private const string ControlPrefix = InternalPrefix + "_CTL_XCF_";
        private const string TableName_Control_CompanyInfo = ControlPrefix + "COMPANY_INFORMATION";
        private const string TableName_Control_FileLocations = ControlPrefix + "FILE_LOCATIONS";
        private const string TableName_Control_Sections = ControlPrefix + "SECTIONS";
        private const string TableName_Control_Interfaces = ControlPrefix + "INTERFACES";
        private const string TableName_Control_AltKeys = ControlPrefix + "ALT_KEYS";
        private const string TableName_Control_CustomLists = ControlPrefix + "CUSTOM_LISTS";

        private ConnectState _state;
        private bool _reset;    // can't dispose of database objects when already in a process that is using them
        private bool _resetting; // is true when the connection goes through the process of recreating itself
        /// <summary>
        /// Set only while CreateFile runs. While it is set, CheckResetFlag discards reset requests
        /// raised by the watchers, and CreateFile performs its own single rebuild.
        /// </summary>
        private bool _resetCacheOverride;

        private string _dbq;
        private NameMode _naming;
        private string _uid;
        private string _pwd;
        private TransactionGroup _tg;
        private DataFolder _df;
        private DatabaseManager _db;
        private IDataTransaction _txn;
        private CorruptDataFilesTable _corruptFiles;

        public event ConnectionRefreshedHandler ConnectionRefreshed;


        /// <summary>
        /// Starts closed with an empty qualifier and empty credentials. _txn starts as an
        /// EmptyTransaction, so it is non-null before the first BeginTransaction. Open replaces the
        /// corrupt-files table built here.
        /// </summary>
        public AccountingDataConnection()
        {
            _state = ConnectState.Closed;
            _dbq = string.Empty;
            _naming = NameMode.Consecutive;
            _uid = string.Empty;
            _pwd = string.Empty;
            _txn = new EmptyTransaction(this);
            _corruptFiles = new CorruptDataFilesTable(TableName_FileScan_CorruptData);
        }

        /// <summary>
        /// Builds the schema in a fixed order. The control tables come first because
        /// InitFileScanFactory creates a cursor on the file-locations table through _db. The
        /// file-scan factory precedes the factories that name ZZ_FILE_SCAN_DATA. The corrupt-files
        /// scan runs last, after its folder specs have been added. The scanner cache is enabled
        /// only for this sequence and is cleared even if a step throws.
        /// </summary>
        private void OpenInitialization()
        {
            FileScanner.UseScannerCache();
            try
            {
                InitTables();
                InitFileScanFactory();
                InitTableFileScanFactory();
                InitDctCursorFactory();
                InitIOCursorFactory();
                InitCorruptDataFilesTable();
            }
            finally
            {
                FileScanner.ClearScannerCache();
            }
        }

        /// <summary>
        /// Registers the six control tables, each built by _df from its ZZ_CTL_XCF_ name.
        /// InitFileScanFactory reads the FILE_LOCATIONS table.
        /// </summary>
        private void InitTables()
        {
            _db.AddTable(_df.General(TableName_Control_CompanyInfo));
            _db.AddTable(_df.Files(TableName_Control_FileLocations));
            _db.AddTable(_df.Sections(TableName_Control_Sections));
            _db.AddTable(_df.Interfaces(TableName_Control_Interfaces));
            _db.AddTable(_df.AltKeys(TableName_Control_AltKeys));
            _db.AddTable(_df.CustomLists(TableName_Control_CustomLists));
        }

        /// <summary>
        /// Builds one FileScanner for the whole database: a TS.CTL spec in the root, then one
        /// "*.&lt;type&gt;" spec per file type that has a dictionary. Each spec points to the
        /// DATA_PATH from the file-locations table, or to the root when there is no row or the path
        /// is empty. For example, a type "GLT" with no location row is scanned as "*.GLT" under the
        /// root. The same folder and pattern pairs are given to _corruptFiles.
        /// </summary>
        private void InitFileScanFactory()
        {
            FileScanCursorFactory ff = new FileScanCursorFactory(this);
            FileScanner scan = new FileScanner();
            object[] spec;

            // File types come from a separate SystemConnection, which is opened here and closed in
            // the finally block together with both cursors.
            IDataConnection system = new SystemConnection();
            IDataCursor typ = null;
            IDataCursor loc = null;

            system.Open();
            string root = PathRegistrar.ResolveUrl(_dbq);

            // Every specification shares this same array: the XioDataFile type and true.
            spec = new object[] { typeof(XioDataFile), true };

            // The filter caches the PVData folders of the resolved root. Its ExcludedFound setter
            // adds CorruptFileFound as a handler rather than replacing existing ones.
            scan.Filter = new DataFileFilter(root);
            ((DataFileFilter)scan.Filter).ExcludedFound = new DataFileFilter.ExcludedFileFoundHandler(CorruptFileFound);
            scan.AddSpecification(root, "TS.CTL", spec);

            try
            {
                typ = system.CreateCursor("NAM_TS_FILE_TYPES");
                int typ_abr = typ.RecordBuffer.FieldSchema.GetFieldNum("FILE_TYPE");
                int typ_dct = typ.RecordBuffer.FieldSchema.GetFieldNum("NO_DICTIONARY");

                loc = CreateCursor(TableName_Control_FileLocations);
                int loc_abr = loc.RecordBuffer.FieldSchema.GetFieldNum("FILE_ABBR");
                int loc_path = loc.RecordBuffer.FieldSchema.GetFieldNum("DATA_PATH");

                bool more = typ.FetchFirst();
                while (more)
                {
                    // Types flagged NO_DICTIONARY get no scan spec and are not tracked for
                    // corruption.
                    if (!typ.RecordBuffer.GetBoolean(typ_dct))
                    {
                        string abr = typ.RecordBuffer.GetString(typ_abr);
                        string pattern = string.Format("*.{0}", abr);

                        loc.RecordBuffer.PutString(loc_abr, abr);

                        // Looks up the location row keyed by the file-type code just written into
                        // the buffer.
                        bool found = loc.FetchEQ();
                        string location_path = root;

                        if (found)
                        {
                            string path = loc.RecordBuffer.GetString(loc_path);
                            if (path != string.Empty)
                            {
                                location_path = path;
                            }
                        }

                        scan.AddSpecification(location_path, pattern, spec);

                        _corruptFiles.AddFolderSpec(location_path, pattern);
                    }
                    more = typ.FetchNext();
                }
            }
            finally
            {
                if (typ != null) typ.Close();
                if (loc != null) loc.Close();
                system.Close();
            }

            // The scanner is published as ZZ_FILE_SCAN_DATA only after the loop. If reading the
            // types throws, no factory is added.
            ff.Add(TableName_FileScan_Data, scan);
            _db.AddFactory(ff);
        }

        /// <summary>
        /// Exposes three views of ZZ_FILE_SCAN_DATA under separate table names. The boolean
        /// arguments are interpreted by TableFileScanCursorFactory.
        /// </summary>
        private void InitTableFileScanFactory()
        {
            TableFileScanCursorFactory ff = new TableFileScanCursorFactory(this);
            ff.Add(TableName_TableFileScan_Data, TableName_FileScan_Data, true);
            ff.Add(TableName_DictFileScan_Data, TableName_FileScan_Data, false);
            ff.Add(TableName_X_DictFileScan_Data, TableName_FileScan_Data, false, true);  // This is for the XC files
            _db.AddFactory(ff);
        }

        /// <summary>
        /// Maps data-type suffixes to the scan table that supplies their files: "DATA" to the full
        /// file scan, "ZZ_DATA" to the dictionary file scan and "ZZ_DATA_X" to the X dictionary
        /// scan. All three use DictionaryFileManager.
        /// </summary>
        private void InitDctCursorFactory()
        {
            DictionaryCursorFactory ff = new DictionaryCursorFactory(this, _df);
            ff.Add(Data_DataTypeSuffix, TableName_FileScan_Data, typeof(DictionaryFileManager));
            ff.Add(InternalData_DataTypeSuffix, TableName_DictFileScan_Data, typeof(DictionaryFileManager));
            ff.Add("ZZ_DATA_X", TableName_X_DictFileScan_Data, typeof(DictionaryFileManager));
            _db.AddFactory(ff);
        }

        private void InitIOCursorFactory()
        {
            IOCursorFactory ff = new IOCursorFactory(this, _df);
            // Only the "DATA" suffix is registered with the IO cursor factory.
            ff.Add(Data_DataTypeSuffix);
            _db.AddFactory(ff);
        }

        /// <summary>
        /// Called by DataFileFilter when a scanned file is rejected. Records the file and its
        /// CorruptionStatus as a row of _corruptFiles.
        /// </summary>
        private void CorruptFileFound(string fileName, CorruptionStatus status)
        {
            _corruptFiles.AddRow(fileName, status);
        }

        private void InitCorruptDataFilesTable()
        {
            // Scans the folder specs added during InitFileScanFactory, then exposes the result as
            // the table built under ZZ_FILE_SCAN_CORRUPT_DATA.
            _corruptFiles.ScanForCorruptFiles();
            _db.AddTable(_corruptFiles.Table);
        }

        #region IDataConnection implementation

        /// <summary>
        /// Open, GetFilePath and ResetCacheCoherencyManagers each resolve this value through
        /// PathRegistrar.ResolveUrl to obtain the root folder.
        /// </summary>
        public string DatabaseQualifier
        {
            get { return _dbq; }
            set
            {
                Validations.ClosedConnectState(_state);
                _dbq = value;
            }
        }

        public NameMode NamingMode
        {
            get { return _naming; }
            set
            {
                Validations.ClosedConnectState(_state);
                _naming = value;
            }
        }

        public string UserID
        {
            get { return _uid; }
            set
            {
                Validations.ClosedConnectState(_state);
                _uid = value;
            }
        }

        public string Password
        {
            get { return _pwd; }
            set
            {
                Validations.ClosedConnectState(_state);
                _pwd = value;
            }
        }

        public ConnectState State
        {
            get { return _state; }
        }

        public IDataSchema Schema
        {
            get
            {
                Validations.OpenConnectState(_state);
                // The DatabaseManager itself serves as the schema.
                return _db;
            }
        }

        public int TransactionGroup
        {
            get
            {
                Validations.OpenConnectState(_state);
                return _tg.Number;
            }
        }

        public IDataTransaction CurrentTransaction
        {
            get
            {
                Validations.OpenConnectState(_state);
                return _txn;
            }
        }

        public void Open()
        {
            Validations.ClosedConnectState(_state);
            bool error = true;

            try
            {
                // State is set to Open before anything is built, so the CreateCursor calls made
                // during initialization pass the open-state check.
                _state = ConnectState.Open;
                string root = PathRegistrar.ResolveUrl(_dbq);

                _df = new DataFolder(root, CursorMode.Compatible, _uid, _pwd);
                _tg = new TransactionGroup();
                _db = new DatabaseManager("Accounting Data", this);
                // Recreated on each Open because Close sets it to null.
                _corruptFiles = new CorruptDataFilesTable(TableName_FileScan_CorruptData);

                OpenInitialization();
                // Watchers start only after the schema exists, since UpdateWatchList reads a
                // cursor from it.
                ResetCacheCoherencyManagers();
                ConnectionManager.AddConnection(this);
                error = false;
            }
            finally
            {
                // Any exception leaves error true. Close then tears down whatever was already
                // created, and the exception still propagates.
                if (error)
                {
                    Close();
                }
            }
        }

        public void Close()
        {
            // Does nothing unless open, so a second Close or a Dispose after Close has no effect.
            if (_state == ConnectState.Open)
            {
                if (_db != null)
                {
                    _db.Close();
                }
                if (_tg != null)
                {
                    _tg.Close();
                }
                if (_df != null)
                {
                    // The folder goes after the tables, which close their own files; it closes
                    // the files of any cursors still open.
                    _df.Close(); // close files, df handles any open cursors
                }

                // Also dropped here: the cache watchers and the ConnectionManager registration.
                _corruptFiles = null;
                _state = ConnectState.Closed;
                ClearCacheManagementSystem();
                ConnectionManager.RemoveConnection(this);
            }
        }

        /// <summary>
        /// Creates a data file for a dictionary. If a "&lt;name&gt;.def" template exists in the
        /// default data folder it is copied; otherwise an empty file is created in the current
        /// transaction group. The connection is then rebuilt directly, while the override flag
        /// drops any watcher-raised reset, and the finally block clears any reset flag left over
        /// from the work.
        /// </summary>
        public void CreateFile(string filename, string dictionaryname, int fileCode)
        {
            try
            {
                _resetCacheOverride = true;
                Validations.OpenConnectState(_state);
                string dictionaryFileName = dictionaryname;
                // The search is case-insensitive, and Remove cuts from the first ".dct" to the
                // end. So "GLT.DCT" gives dictionaryname "GLT" while dictionaryFileName keeps
                // "GLT.DCT", and "GLT" gives dictionaryFileName "GLT.dct".
                if (dictionaryname.ToLower().IndexOf(".dct") != -1)
                {
                    dictionaryname = dictionaryname.Remove(dictionaryname.ToLower().IndexOf(".dct"), (dictionaryname.Length - dictionaryname.ToLower().IndexOf(".dct")));
                }
                else
                {
                    dictionaryFileName = dictionaryname + ".dct";
                }
                string defaultDataFilePath = "";
                if (System.IO.File.Exists(Path.Combine(Sage.Configuration.Paths.Accounting.DefaultDataFolder, string.Format("{0}.def", dictionaryname))))
                {
                    defaultDataFilePath = Path.Combine(Sage.Configuration.Paths.Accounting.DefaultDataFolder, string.Format("{0}.def", dictionaryname));
                }
                // Places the file in the folder configured for this file type, or in the root.
                string newFilePath = GetFilePath(filename, dictionaryname);
                XioDataFile dataFile = new XioDataFile(_df);
                if (defaultDataFilePath.Length == 0)
                {
                    //create default data file if it can not be located in the defaults folder
                    dataFile.Create(
                        newFilePath,
                        dictionaryFileName,
                        0,
                        fileCode,
                        this.TransactionGroup,
                        CursorMode.New
                        );
                }
                else
                {
                    //copy existing default data file
                    dataFile.CopyDataFile(defaultDataFilePath, newFilePath, true);
                }
                dataFile.Close();

                ResetConnection();// we want source code to be able to use new files immediately
            }
            finally
            {
                _resetCacheOverride = false;
                _reset = false; // clear reset flag so that no other code will reset us
            }
        }

        public IDataFormat CreateFormatter()
        {
            // Applies a pending Reset before handing out an object bound to _df.
            CheckResetFlag();
            Validations.OpenConnectState(_state);
            return new DataFormatter(_df);
        }

        public IDataCursor CreateCursor(string name)
        {
            // Defaults to compatible mode and allows opening incompatible files.
            return CreateCursor(name, CursorMode.Compatible, /* open_incompatible */ true);
        }

        public IDataCursor CreateCursor(string name, CursorMode mode, bool open_incompatible)
        {
            CheckResetFlag();
            Validations.OpenConnectState(_state);
            // The DatabaseManager picks the factory that owns the table name.
            return _db.CursorFactory(name, mode, open_incompatible);
        }

        public IDataTransaction BeginTransaction()
        {
            CheckResetFlag();
            Validations.OpenConnectState(_state);
            // Only one transaction is tracked. An explicit transaction still held in _txn is
            // rolled back before the new XioTransaction replaces it; the initial EmptyTransaction
            // and non-explicit ones are simply replaced.
            if (_txn != null && _txn.Mode == TransactionMode.Explicit)
            {
                _txn.Rollback();
            }

            return _txn = new XioTransaction(this, _df);
        }

        /// <summary>
        /// Informs the connection that the underlying state of the database may have changed and it must rebuild any internal data structures.
        /// Failure to do so may result in corrupted data being written, missing or invisible records, or unexpected performance issues.
        /// </summary>
        public void Reset()
        {
            // Called from FileSystemWatcher handlers, which run on other threads. It only sets the
            // flag, and the rebuild happens in CheckResetFlag.
            _reset = true;
        }

        #endregion

        #region ICacheCoherencyControl Members

        /// <summary>
        /// When false, ResetCacheCoherencyManagers neither clears nor creates any watchers.
        /// </summary>
        private bool _ccmEnabled = true;
        /// <summary>
        /// One CacheCoherencyManager per watched folder. _watchList holds the same folders
        /// lower-cased so each is added once.
        /// </summary>
        private ArrayList _cacheCoherencyManagers = new ArrayList();
        CacheCoherencyManagementUpdater _cacheWatchListManager = null; // watches for updates to CTL_R1.MKD.
        ArrayList _watchList = new ArrayList();

        public bool Enabled
        {
            get { return _ccmEnabled; }
            set { _ccmEnabled = value; }
        }

        // This function gets all the paths into the watch list as well as assign cache coherency managers to them to monitor for changes.
        private void UpdateWatchList()
        {
            // Adds a manager for each non-empty DATAPTH that is not yet watched. The comparison
            // goes through ToLower, so "C:\Data" and "c:\data" share one manager. CreateCursor
            // runs CheckResetFlag; during a rebuild _resetting is true, so the call does not
            // recurse.
            using (IDataCursor locations = CreateCursor("CTL_TS_FILE_LOCATIONS"))
            {
                try
                {
                    bool more = locations.FetchFirst();
                    while (more)
                    {
                        string p = (string)locations.RecordBuffer["DATAPTH"];
                        if (p.Length > 0 && _watchList.Contains(p.ToLower()) == false)
                        {
                            _cacheCoherencyManagers.Add(new CacheCoherencyManager(p, this));
                            _watchList.Add(p.ToLower());
                        }
                        more = locations.FetchNext();
                    }
                }
                finally
                {
                    locations.Close();
                }
            }
        }
        /// <summary>
        /// Disposes every manager and the control-file watcher and empties the watch list. Called
        /// by Close and before the managers are rebuilt.
        /// </summary>
        private void ClearCacheManagementSystem()
        {
            //shut down system cache coherency managers
            for (int i = 0; i < _cacheCoherencyManagers.Count; i++)
            {
                CacheCoherencyManager ccm = (CacheCoherencyManager)_cacheCoherencyManagers[i];
                ccm.Dispose();
            }
            _cacheCoherencyManagers.Clear();
            if (_cacheWatchListManager != null)
            {
                _cacheWatchListManager.Dispose();
            }
            _watchList.Clear();
        }
        /// <summary>
        /// Rebuilds the schema in place: clears the DatabaseManager, refreshes the folder,
        /// recreates the corrupt-files table and reruns OpenInitialization, then watches any newly
        /// configured data paths. Existing managers are kept. ConnectionRefreshed is raised last,
        /// after the schema is rebuilt.
        /// </summary>
        private void ResetConnection()
        {
            _db.ClearAll();
            _df.Refresh();
            _corruptFiles = new CorruptDataFilesTable(TableName_FileScan_CorruptData);
            OpenInitialization();
            UpdateWatchList();
            if (ConnectionRefreshed != null)
            {
                ConnectionRefreshed(this, new EventArgs());
            }
        }
        /// <summary>
        /// Starts from a clean set of watchers: one on pvdata\ts_ctl\CTL_R1.MKD under the root, a
        /// manager on the root itself, then one manager per configured data path through
        /// UpdateWatchList.
        /// </summary>
        private void ResetCacheCoherencyManagers()
        {
            if (!Enabled) return;
            ClearCacheManagementSystem();

            string root = PathRegistrar.ResolveUrl(_dbq);
            _cacheWatchListManager = new CacheCoherencyManagementUpdater(Path.Combine(root, @"pvdata\ts_ctl\CTL_R1.MKD"), this);
            _cacheCoherencyManagers.Add(new CacheCoherencyManager(root, this));
            _watchList.Add(root.ToLower());
            // prime the system
            UpdateWatchList();
        }
        /// <summary>
        /// Returns at once during a rebuild, and drops the flag while CreateFile holds the
        /// override. Otherwise the flag is cleared before rebuilding, so a Reset raised during the
        /// rebuild is kept for the next call. _resetting is cleared in finally, so a failed rebuild
        /// does not block later ones.
        /// </summary>
        private void CheckResetFlag()
        {
            if (_resetting) return;
            if (_resetCacheOverride) _reset = false;
            if (_reset)
            {
                _resetting = true;
                _reset = false;
                try
                {
                    ResetConnection();
                }
                finally
                {
                    _resetting = false;
                }
            }
        }



        #endregion
        #region IKeyActivation Members

        // Creates a physical filepath for a given existing or new file
        private string GetFilePath(string fileName, string dictionaryName)
        {
            string newPath = PathRegistrar.ResolveUrl(fileName);
            string root = PathRegistrar.ResolveUrl(_dbq);

            // Only the bare file name is kept. It is combined with the root, or with the DATAPTH
            // of the location row whose FILEABR equals the dictionary name.
            fileName = Path.GetFileName(fileName);
            newPath = Path.Combine(root, fileName);

            using (IDataCursor locations = CreateCursor("CTL_TS_FILE_LOCATIONS"))
            {
                try
                {
                    locations.FetchFirst();
                    locations.RecordBuffer["FILEABR"] = dictionaryName;
                    if (locations.FetchEQ())
                    {
                        string path = (string)locations.RecordBuffer["DATAPTH"];
                        if (path.Length > 0)
                        {
                            newPath = Path.Combine(path, fileName);
                        }
                    }
                }
                finally
                {
                    locations.Close();
                }
            }
            // Appends the dictionary name as an extension unless the path already ends with it,
            // compared case-insensitively. For example, "Ledger" with "GLT" becomes "Ledger.GLT",
            // while "Ledger.glt" is unchanged.
            if (newPath.Substring(newPath.Length - dictionaryName.Length, dictionaryName.Length).ToUpper() != dictionaryName.ToUpper())
            {
                return string.Format("{0}.{1}", newPath, dictionaryName);
            }
            return newPath;
        }

        public void Dispose()
        {
            // Dispose is the same as Close.
            Close();
        }

        public bool IsKeyActive(string abbr, string filename, int keyNumber)
        {
            // Key activation is delegated to the DataFolder, which exists only after Open.
            return _df.IsKeyActive(abbr, filename, keyNumber);
        }

        public void ActivateKey(string abbr, string filename, int keyNumber, bool activate)
        {
            _df.ActivateKey(abbr, filename, keyNumber, activate);
        }

        #endregion
    }

    // used by cache managers for updates to CTL_R1.MKD
    internal class CacheCoherencyManagementUpdater : IDisposable
    {
        /// <summary>
        /// Watches a single file, and any Changed event on it calls Reset on the connection. If the
        /// cache is null or the file is missing at construction, the watcher is never configured
        /// and no events arrive.
        /// </summary>
        FileSystemWatcher _watcher = new FileSystemWatcher();
        FileSystemEventHandler OnFileChangedHandler = null;

        private ICacheCoherencyControl _cache = null;

        public CacheCoherencyManagementUpdater(string watchFile, ICacheCoherencyControl cache)
        {
            _cache = cache;
            if (_cache == null) return;
            if (!File.Exists(watchFile)) return;

            OnFileChangedHandler = new FileSystemEventHandler(OnFileChanged);
            _watcher.Path = Path.GetDirectoryName(watchFile);
            _watcher.Filter = Path.GetFileName(watchFile);
            _watcher.EnableRaisingEvents = true;
            _watcher.Changed += OnFileChangedHandler;
        }

        #region IDisposable Members

        /// <summary>
        /// Unhooks and disposes the watcher once; later calls find it null.
        /// </summary>
        public void Dispose()
        {
            if (_watcher != null)
            {
                _watcher.Changed -= OnFileChangedHandler;
                _watcher.Dispose();
                _watcher = null;
            }
            GC.SuppressFinalize(this);
        }

        #endregion

        private void OnFileChanged(object sender, FileSystemEventArgs e)
        {
            _cache.Reset();
        }
    }

    // Used by cache coherency manager and the files in its watchlist.
    // Will watch if a new file is added or old one is removed from a given path
    internal class CacheCoherencyManager : IDisposable
    {
        FileSystemWatcher _pathWatcher = new FileSystemWatcher();
        FileSystemWatcher _pvPathWatcher = new FileSystemWatcher();
        FileSystemWatcher _pvPathCreationWatcher = new FileSystemWatcher();
        ICacheCoherencyControl _cache;
        string _path = "";
        Mutex _listsMutex = new Mutex();
        FileSystemEventHandler OnFileCreatedHandler = null;
        FileSystemEventHandler OnFileDeletedHandler = null;
        /// <summary>
        /// Watches the folder for files created or deleted, but not changed, and calls Reset for
        /// each one. Nothing is watched if the cache is null or the folder does not exist.
        /// </summary>
        public CacheCoherencyManager(string path, ICacheCoherencyControl cache)
        {
            _cache = cache;
            _path = path;
            if (_cache == null) return;

            if (!Directory.Exists(_path)) return;

            OnFileCreatedHandler = new FileSystemEventHandler(OnFileCreated);
            OnFileDeletedHandler = new FileSystemEventHandler(OnFileDeleted);
            Initialize();
        }

        private void Initialize()
        {
            //whenever a file changes, we want to handle it. explicitly put file as a filter, otherwise it will filter out most of the events
            _pathWatcher.Filter = "*.*";
            _pathWatcher.Path = _path;
            _pathWatcher.EnableRaisingEvents = true;

            //add required delegates
            _pathWatcher.Created += OnFileCreatedHandler;
            _pathWatcher.Deleted += OnFileDeletedHandler;

        }

        private void Detach()
        {
            //remove required delegates
            _pathWatcher.Created -= OnFileCreatedHandler;
            _pathWatcher.Deleted -= OnFileDeletedHandler;
        }

        private void CheckForReset(string name, bool newFile)
        {
            //filter our pvsw file

            if (name.IndexOf("~pvsw~.loc") != -1) return;

            // Every other create or delete in the folder, temporary files included, marks the
            // connection for rebuild.
            _cache.Reset();
        }

        private void OnFileCreated(object sender, FileSystemEventArgs e)
        {
            CheckForReset(e.Name, true);
        }

        private void OnFileDeleted(object sender, FileSystemEventArgs e)
        {
            CheckForReset(e.Name, false);
        }

        #region IDisposable Members

        /// <summary>
        /// Detaches both handlers before disposing, once; later calls find the watcher null.
        /// </summary>
        public void Dispose()
        {
            if (_pathWatcher != null)
            {
                Detach();
                _pathWatcher.Dispose();
                _pathWatcher = null;
            }
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
