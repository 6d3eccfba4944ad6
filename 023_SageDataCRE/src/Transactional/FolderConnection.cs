using System;
using System.IO;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// A connection over the data files of one folder: gateway files with a PVData folder and
	/// dictionary (ZZ_FILE_SCAN_DATA), their DATA_DCT_* dictionary tables and one table per
	/// record type. Subclasses choose the folder and the files and may add tables.
	/// </summary>
	internal abstract class FolderConnection : IDataConnection, IDisposable
	{
		protected const string TableName_FileScan_Data = "ZZ_FILE_SCAN_DATA";
		private const string Data_DataTypeSuffix = "DATA";

		private ConnectState _state = ConnectState.Closed;
		private string _dbq = string.Empty;
		private NameMode _naming = NameMode.Consecutive;
		private string _uid = string.Empty;
		private string _pwd = string.Empty;
		private string _root;
		private DataFolder _df;
		private TransactionGroup _tg;
		private DatabaseManager _db;
		private IDataTransaction _txn;

		public event ConnectionRefreshedHandler ConnectionRefreshed;

		/// <summary>
		/// The folder of the connection, from DatabaseQualifier.
		/// </summary>
		protected abstract string Root { get; }

		/// <summary>
		/// Adds the specifications of the files served to scan.
		/// </summary>
		protected abstract void AddFiles(FileScanner scan, object[] tag);

		/// <summary>
		/// Adds the data file tables; subclasses add theirs before or after.
		/// </summary>
		protected virtual void AddTables(DatabaseManager db, IVirtualDataFolder df)
		{
			FileScanner scan = new FileScanner();
			// Without a PVData folder the folder holds no data files.
			if (Directory.Exists(Path.Combine(_root, PervasiveDataFileInfo.DataSubfolder())))
			{
				scan.Filter = new DataFileFilter(_root);
				AddFiles(scan, new object[] { typeof(XioDataFile), true });
			}
			FileScanCursorFactory files = new FileScanCursorFactory(this);
			files.Add(TableName_FileScan_Data, scan);
			db.AddFactory(files);

			// The dictionary scans and tables the metadata procedures read (ZZ_DATA, ZZ_DATA_X), as
			// the accounting connection serves them.
			TableFileScanCursorFactory dcts = new TableFileScanCursorFactory(this);
			dcts.Add("ZZ_DICT_FILE_SCAN_DATA", TableName_FileScan_Data, false);
			dcts.Add("ZZ_X_DICT_FILE_SCAN_DATA", TableName_FileScan_Data, false, true);
			db.AddFactory(dcts);

			DictionaryCursorFactory dct = new DictionaryCursorFactory(this, df);
			dct.Add(Data_DataTypeSuffix, TableName_FileScan_Data, typeof(DictionaryFileManager));
			dct.Add("ZZ_DATA", "ZZ_DICT_FILE_SCAN_DATA", typeof(DictionaryFileManager));
			dct.Add("ZZ_DATA_X", "ZZ_X_DICT_FILE_SCAN_DATA", typeof(DictionaryFileManager));
			db.AddFactory(dct);

			IOCursorFactory io = new IOCursorFactory(this, df);
			io.Add(Data_DataTypeSuffix);
			db.AddFactory(io);
		}

		#region IDataConnection implementation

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
				_state = ConnectState.Open;
				_root = Root;
				_df = new DataFolder(_root, CursorMode.Compatible, _uid, _pwd);
				_tg = new TransactionGroup();
				_db = new DatabaseManager(GetType().Name, this);
				_txn = new EmptyTransaction(this);
				AddTables(_db, _df);
				error = false;
			}
			finally
			{
				if (error) Close();
			}
		}

		public void Close()
		{
			if (_state == ConnectState.Open)
			{
				if (_db != null) _db.Close();
				if (_tg != null) _tg.Close();
				if (_df != null) _df.Close();
				_state = ConnectState.Closed;
			}
		}

		public void Dispose()
		{
			Close();
		}

		public IDataCursor CreateCursor(string name)
		{
			return CreateCursor(name, CursorMode.Compatible, true);
		}

		public IDataCursor CreateCursor(string name, CursorMode mode, bool open_incompatible)
		{
			Validations.OpenConnectState(_state);
			return _db.CursorFactory(name, mode, open_incompatible);
		}

		public IDataFormat CreateFormatter()
		{
			Validations.OpenConnectState(_state);
			return new DataFormatter(_df);
		}

		/// <summary>
		/// Creates the data file in the folder, then builds the tables again so it can be used at
		/// once.
		/// </summary>
		public void CreateFile(string fileName, string dictionaryName, int fileCode)
		{
			Validations.OpenConnectState(_state);
			XioDataFile dataFile = new XioDataFile(_df);
			dataFile.Create(Path.Combine(_root, Path.GetFileName(fileName)), dictionaryName, 0, fileCode, TransactionGroup, CursorMode.New);
			dataFile.Close();
			_db.ClearAll();
			_df.Refresh();
			AddTables(_db, _df);
			if (ConnectionRefreshed != null)
			{
				ConnectionRefreshed(this, EventArgs.Empty);
			}
		}

		public IDataTransaction BeginTransaction()
		{
			Validations.OpenConnectState(_state);
			return _txn = new XioTransaction(this, _df);
		}

		#endregion
	}
}
