using System;
using System.ComponentModel;
using System.Data;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Summary description for tsDbConnection.
	/// </summary>
	[ToolboxItem(false)]
	public class tsDbConnection : Component, IDbConnection
	{
		#region data members..
		private string			_connectionString = null;
		private string			_provider = null;
		private string			_userid = null;
		private string			_password = null;
		private IDataBridge		_dataBridge = null;
		private string			_dbName = null;
		private ConnectionState	_connectionState = ConnectionState.Closed;
		private bool			_rlsOn = true;
		private bool			_do_compatibility_check = false;
		private bool			_write_capability = false;
        /// <summary>
        /// All option flags are filled in from the connection string and only take effect on the
        /// next Open.
        /// </summary>
        private bool _disable_cache_coherency_manager = false;

		private ConnectionRefreshedHandler   _delegateConnectionRefreshed = null;
		private TableChangedHandler          _delegateTableChanged = null;
		#endregion
		
		#region Constructor/Desctructor..
		public tsDbConnection(System.ComponentModel.IContainer container)
		{
			///
			/// Required for Windows.Forms Class Composition Designer support
			///
			container.Add(this);
			this.InitializeComponent();
		}

		public tsDbConnection()
		{
			this.InitializeComponent();
		}
		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private Container		 components = null;

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() 
		{
			components = new System.ComponentModel.Container();
		}
		#endregion


		#region public properties...


		public Data.CRE.IDataBridge DataBridge
		{
			get {return _dataBridge;}
		}

		/// <summary>
		/// Interface to support data transaction processing.
		/// </summary>
		public Sage.Data.CRE.Transactional.IDataConnection Transactional
		{
			get
			{
				// Returns null when the bridge is null or does not support transactions.
				if (_dataBridge is Sage.Data.CRE.ITransactional)
				{
					return ((Sage.Data.CRE.ITransactional)_dataBridge).Transactional;
				}
				return null;
			}
		}
		
		
		#endregion
		#region Public method

		public void StartTableCaching()
		{
			// Does nothing before Open, or when the bridge has no cache management.
			IDataBridgeCacheManagement cacheManager = _dataBridge as IDataBridgeCacheManagement;
            if (cacheManager != null)
            {
                cacheManager.StartCursorCaching();
            }
		}

		public void StopTableCaching()
		{
			IDataBridgeCacheManagement cacheManager = _dataBridge as IDataBridgeCacheManagement;
			if (cacheManager != null)
			{
				cacheManager.StopCursorCaching();
			}
		}

		/// <summary>
		/// Parse the connection string and store all the pieces in their
		/// respective data members.
		/// </summary>
		private void ParseConnectionString()
		{
			// recaculate the connection string.
			Close();
			_dbName = null;
			_password = null;

			// parse the connection string.
			foreach (string s in _connectionString.Split(';'))
			{
				string[] pair = s.Split(new char[] { '=' }, 2);
				// Keys are lower-cased before matching, so the constants they are compared with
				// must be lower case.
				string key = pair[0].Trim().ToLower();
				string val = String.Empty;
				if (pair.Length > 1)
				{
					val = pair[1];
				}
				
				switch (key)
				{
					case tsDbConnectionString.DBQ:
						_dbName = ConnectionStringPathEscapeTool.DescapePath( val );
						break;
					case tsDbConnectionString.PVD:
						_provider = val;
						break;
					case tsDbConnectionString.UID:
						_userid = val;
						break;
					case tsDbConnectionString.PWD:
						_password = val;
						break;
					case tsDbConnectionString.CCM:
						// Convert.ToBoolean throws FormatException for anything but "true" or
						// "false" in any case. An empty value also throws.
						_disable_cache_coherency_manager = Convert.ToBoolean(val);
						break;
                    case tsDbConnectionString.RLS:
                        _rlsOn = Convert.ToBoolean(val);
                        break;
					case tsDbConnectionString.DCC:
						_do_compatibility_check = Convert.ToBoolean(val);
						break;
                    case tsDbConnectionString.DEV:
                        // CheckKey reads fixed positions up to index 36. A shorter value throws
                        // ArgumentOutOfRangeException and a non-numeric slice throws
                        // FormatException, so either one aborts the parse.
                        _write_capability = CheckKey(val);
                        break;
					default:
						// ignore for now.
						break;
				}
			}
		}

        internal bool CheckKey(String key)
        {
            // Every slice must parse and match before write capability is granted. Otherwise it
            // stays false.
            String dev_uid = key.Substring(24, 6);
            String devid_sha1 = key.Substring(30, 7);
            String key1 = key.Substring(20, 4);
            String key2 = key.Substring(15, 4);
            String key3 = key.Substring(10, 4);

            if 
            ( 
                   key.Substring(0, 9) == "{59dd626a".ToUpper() 
                && Convert.ToInt32(dev_uid) * -1 == 80792 
                && Convert.ToInt32(devid_sha1, 16) == 207323913
                && Convert.ToInt32(key1, 16) == 35143
                && Convert.ToInt32(key2, 16) == 20444
                && Convert.ToInt32(key3, 16) == 51715 
            )
            {
                return true;
            }

            return false;
        }


		public tsDbTransaction BeginTransaction()
		{
			return (tsDbTransaction)((IDbConnection)this).BeginTransaction();
		}

		public tsDbCommand CreateCommand()
		{
			return (tsDbCommand)((IDbConnection)this).CreateCommand();
		}

		/// <summary>
		/// Close and Open must bracket the name change, because the name is only passed to the
		/// bridge inside Open.
		/// </summary>
		public void ChangeDatabase(string databaseName)
		{
			// close current connection
			Close();

			// reopen the connection with the new parameters
			_dbName = databaseName;

			// re-open the connection
			Open();
		}

		/// <summary>
		/// The isolation level is ignored.
		/// </summary>
		public IDbTransaction BeginTransaction(System.Data.IsolationLevel il)
		{
			return BeginTransaction();
		}

		#endregion
		#region Overrides
		IDbTransaction IDbConnection.BeginTransaction()
		{
			tsDbTransaction retVal = new tsDbTransaction();
			retVal.BeginTransaction(this);
			return retVal;
		}

		/// <summary>
		/// gets a unique connection state.
		/// </summary>
		public ConnectionState State
		{
			get{ return _connectionState;}
		}

		/// <summary>
		/// get/set the connection string.
		/// </summary>
		public string ConnectionString
		{
			get{ return _connectionString;}
			set
			{
				// reparse the connection string.
				_connectionString = value;
				// Setting the string closes any open connection first. The caller must call Open
				// again.
				ParseConnectionString();
			}
		}

		/// <summary>
		/// Create a database command object for the current connection. Caller
		/// is responsible for cleaning up the object when they are done with
		/// it.
		/// </summary>
		/// <returns>tsDbCommand object.</returns>
		IDbCommand IDbConnection.CreateCommand()
		{
			tsDbCommand cmd = new tsDbCommand();
			cmd.Initialize(this);
			return cmd;
		}

		/// <summary>
		/// Open a connection to the file system.
		/// </summary>
		public void Open()
		{
			if (State != ConnectionState.Open)
			{
				if (_provider == null || _provider == String.Empty)
				{
					throw new tsDbConnectionException("Provider must be set for data connection.");
				}
				// A new bridge is created on every open, and the events are subscribed on that new
				// bridge each time.
				_dataBridge = new Sage.Data.CRE.DataBridge();
				// The flags start empty and are OR'd together. Row-level security is on unless the
				// string turns it off.
				OpenOptions opts = (OpenOptions) 0;
				if (_rlsOn)
				{
					opts |= OpenOptions.Security;
				}
				if (_do_compatibility_check)
				{
					opts |= OpenOptions.CompatibilityCheck;
				}
				if (_write_capability)
				{
					opts |= OpenOptions.WriteCapability;
				}
				if (_disable_cache_coherency_manager)
				{
					opts |= OpenOptions.DisableCacheCoherencyManager;
				}
				_dataBridge.OpenConnection(_dbName, _provider, _userid, _password, opts);
				_connectionState = ConnectionState.Open;
				((IDataBridgeCacheManagement)_dataBridge).ConnectionRefreshed += new ConnectionRefreshedHandler(DataBridge_ConnectionRefreshed);
				((IDataBridgeCacheManagement)_dataBridge).TableChanged +=new TableChangedHandler(DataBridge_TableChanged);
			}
		}

		/// <summary>
		/// close the current connection to the file system.
		/// </summary>
		public void Close()
		{
			// State becomes Closed even when no bridge was ever opened.
			if (_dataBridge != null)
			{
				_dataBridge.CloseConnection();
			}
			_connectionState = ConnectionState.Closed;
		}

		/// <summary>
		/// get the current database name
		/// </summary>
		public string Database
		{
			get{ return _dbName;}
		}

		/// <summary>
		/// Timeout for the current connection. Currently not supported.
		/// </summary>
		public int ConnectionTimeout
		{
			get{ return 0;}
		}

		/// <summary>
		/// Called when the object is disposed.
		/// </summary>
		/// <param name="disposing">flag that indicates whether the caller is the
		/// destructor</param>
		protected override void Dispose( bool disposing )
		{
			Close();
			base.Dispose (disposing);
		}
		#endregion

		#region CacheManagement

		public event ConnectionRefreshedHandler ConnectionRefreshed
		{
			add
			{
				// Adding a handler already in the list does nothing, so each handler fires at most
				// once per event.
				if (_delegateConnectionRefreshed == null)
				{
					_delegateConnectionRefreshed		= value;
				}
				else
				{
					System.Collections.ArrayList invocationList = new System.Collections.ArrayList(_delegateConnectionRefreshed.GetInvocationList());
					if (!invocationList.Contains(value))
					{
						_delegateConnectionRefreshed	+= value;
					}
				}
			}
			remove
			{
				if (_delegateConnectionRefreshed != null)
				{
					_delegateConnectionRefreshed -= value;
				}
			}
		}

		private void DataBridge_ConnectionRefreshed(object sender, System.EventArgs e)
		{
			if (_delegateConnectionRefreshed != null)
			{
				// The sender is replaced with this connection, so subscribers see the connection
				// rather than the bridge.
				_delegateConnectionRefreshed(this, new System.EventArgs());
			}
		}

		public event TableChangedHandler TableChanged
		{
			add
			{
				if (_delegateTableChanged == null)
				{
					_delegateTableChanged			= value;
				}
				else
				{
					System.Collections.ArrayList invocationList = new System.Collections.ArrayList(_delegateTableChanged.GetInvocationList());
					if (!invocationList.Contains(value))
					{
						_delegateTableChanged				+= value;
					}
				}
			}
			remove
			{
				if (_delegateTableChanged != null)
				{
					_delegateTableChanged -= value;
				}
			}
		}

		private void DataBridge_TableChanged(object sender, string tableName)
		{
			if (_delegateTableChanged != null)
			{
				_delegateTableChanged(this, tableName);
			}
		}

		#endregion

	}
}
