/*
 * Gives callers table-level access to a Transactional data store through cursors: it reads records
 * into DataTables and inserts, updates or deletes records. Each public ExecuteScan or
 * ExecuteNonQuery call first stores per-call state (_parameterHash, _lockAction, _action) that the
 * private scan and filter helpers read, and runs ResetCallState in its finally block. A single
 * table goes straight to the private ExecuteScan, which gets a cursor, builds filters in
 * SetupFilters and walks the records. For a comma-separated table list, each table is scanned on
 * its own and the results are joined in memory by JoinTables or CrossJoinTables. The two event
 * delegates are static, so every DataBridge in the process shares them; a change made through one
 * bridge is broadcast to all of them, either at once or, in delayed mode, when FlushCache is
 * called. OpenConnection must run before any other member, because it creates _connection and the
 * schema-table cursor that most members use.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using Sage.Configuration;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
	/// <summary>
    /// Defines a class to provide data access to the Transactional data
    /// store.
	/// </summary>
	[CLSCompliant(false)]
    public partial class DataBridge : 
        IDataBridge, IDataBridgeFormatting, ITransactional, IDataBridgeKeys, IDataBridgeCacheManagement
	{
		#region Internal Enumerations
		/// <summary>
		/// The operation in progress. The private scan reads it to pick the cursor mode, to decide
		/// whether to build a result table, and to decide what to do with each matched record.
		/// </summary>
		private enum ActionType
		{ SELECT, INSERT, UPDATE, DELETE }
		/// <summary>
		/// BYKEY_CHANGESONLY is set by SetupFilters when FilterBuilder.KeyedQuery accepts a
		/// non-select filter. In that mode each record is also checked against local filters, and
		/// an update or delete on a record that fails the check raises DataConflictException.
		/// </summary>
		private enum RecordUpdateMode
		{ NORMAL, BYKEY_CHANGESONLY }
		/// <summary>
		/// PREFILTERING means the filter list was handed to the cursor's IDataFilter. POSTFILTERING
		/// means filters were given but not applied by the cursor, so DataTable.Select applies them
		/// to the filled table after the scan; this is allowed only for selects.
		/// </summary>
		private enum FilterType
		{ NONE, PREFILTERING, POSTFILTERING }
		#endregion

		#region Private Constants
		private const int XIO_RECORD = 2;

		private const int XIO_HEADER = 1;
		/// <summary>
		/// Sentinel compared with the key of _rnfSettings. While the key equals it, no record
		/// window applies and every visited record passes the window check.
		/// </summary>
		private const int UNINITIALIZED = -100;
		/// <summary>
		/// Marks a command inside an update value, in the form leader + command + leader + data,
		/// which ResolveValue parses.
		/// </summary>
		private const string COMMANDLEADER = "___";
		/// <summary>
		/// Matches the -1 that string.IndexOf returns when nothing is found.
		/// </summary>
		private const int NOTFOUND = -1;
        /// <summary>
        /// Token to represent the 'default record'.
        /// </summary>
        public const string DEFAULT_VALUES = "__DEFAULT_RECORD_VALUES__";
		/// <summary>
		/// When a TableChanged notification names this table, OnTableChanged resets the
		/// connection's cache coherency control and raises ConnectionRefreshed.
		/// </summary>
		private const string CustomDescriptionAndSectionsTable = "CTL_TS_SECTIONS";
		#endregion

		#region Private Variables
		/// <summary>
		/// Created by SetupConnectionAndState and set back to null by CloseConnection. Most members
		/// use it without a null check, so they need an open connection.
		/// </summary>
		private IDataConnection _connection;
		/// <summary>
		/// Read cursor on ZZ_SCHEMA_TABLES, shared by ValidTableName and GetTableNames. It is
		/// recreated by setup, CreateFile and RaiseConnectionRefreshed, and by TableCursor when it
		/// is no longer open.
		/// </summary>
		private IDataCursor _tableCursor;
		private TSTransaction _transaction;
		/// <summary>
		/// Comes from the RLS_ON option. Together with _rlsSettings, it decides whether
		/// EnableSecurity and DisableSecurity call the cursor's RLS methods.
		/// </summary>
		private bool _rlsOn;
		/// <summary>
		/// Every CreateCursor call here passes the negation of this flag as its third argument.
		/// </summary>
		private bool _open_compatible;
		/// <summary>
		/// ExecuteNonQuery throws InvalidOperationException when this flag is false.
		/// </summary>
		private bool _can_write;
		private string _connectionType;
        /// <summary>
        /// Kept so that GetSystemConnection can open its second bridge with the same options.
        /// </summary>
        private OpenOptions _cachedOptions;
        /// <summary>
        /// Created on first use by GetSystemConnection; closed and cleared by CloseConnection.
        /// </summary>
        private IDataBridge _cachedSystemConnection;
		// Field attributes
		private string _connectionid;
		/// <summary>
		/// Password, folder and connection type are kept so SetupConnectionAndState can apply them
		/// to the connection it creates.
		/// </summary>
		private string _connectpwd;
		private string _dataFolder;
        /// <summary>
        /// While true, ExecuteNonQuery records changed table names in _delayFlushTables instead of
        /// raising TableChanged.
        /// </summary>
        private bool _delayFlush;
        /// <summary>
        /// Holds each table name at most once, because the name is added only when absent.
        /// FlushCache raises TableChanged for every entry and then clears the list.
        /// </summary>
        private StringCollection _delayFlushTables;
		// Connection events


        private static ConnectionRefreshedHandler _delegateConnectionRefreshed = null;
        /// <summary>
        /// Both event delegates are static, so handlers added through any instance receive
        /// notifications raised by every instance.
        /// </summary>
        private static TableChangedHandler _delegateTableChanged = null;

		/// <summary>
		/// Applied to the connection's ICacheCoherencyControl.Enabled before the connection opens;
		/// it is true unless NOT_CONNECTION_CACHE_ENABLED was passed.
		/// </summary>
		private bool _connectionCacheCoherencyManagerEnabled;

		// Cursor caching
        private Hashtable _cachedTableCursors;
		/// <summary>
		/// While true, GetCursor reuses cursors from _cachedTableCursors and CloseCursor leaves
		/// them open; StopCursorCaching closes them.
		/// </summary>
		private bool _caching;

		// needed by ExecuteScan
		private ArrayList _rlsSettings;
		/// <summary>
		/// Record window filled by FilterBuilder.BuildFilters. The key is the first and the value
		/// the last zero-based record count to use, both inclusive; the key equals UNINITIALIZED
		/// when no window applies.
		/// </summary>
		private DictionaryEntry _rnfSettings;
		/// <summary>
		/// Maps parameter literals to their values. It is used to resolve table names, the text of
		/// post-filters and join criteria, and the names in table aliases.
		/// </summary>
		private Hashtable _parameterHash;
		/// <summary>
		/// The fields from here on are set at the start of each public call and read by the private
		/// helpers, so one bridge cannot serve two calls at the same time.
		/// </summary>
		private LockAction _lockAction;
		private ActionType _action;
		private RecordUpdateMode _updateMode;
		private FilterType _filterType;
		#endregion
		/// <summary>
		/// Gets the location of the data directory.
		/// </summary>
		public string DataFolder
		{
			// Returns the connection's DatabaseQualifier, which setup sets from
			// PathRegistrar.ResolveUrl, or an empty string when there is no connection.
			// OnTableChanged compares this value, ignoring case.
			get
			{
				return _connection != null ? _connection.DatabaseQualifier : "";
			}
		}
		public IDataConnection Transactional
		{
			get
			{
				return _connection;
			}
		}
		/// <summary>
		/// Re-creates the schema cursor when it is not open. _tableCursor must not be null here, so
		/// this is usable only between OpenConnection and CloseConnection.
		/// </summary>
		private IDataCursor TableCursor
		{
			get 
			{ 
				if (_tableCursor.State != CursorState.Open)
				{
					_tableCursor = _connection.CreateCursor("ZZ_SCHEMA_TABLES", CursorMode.Read, !_open_compatible);
				}
				return _tableCursor; 
			}
		}

        #region IDataBridgeCacheManagement Members

        /// <summary>
        /// Notifies whoever knows about this that a connection has been reset
        /// </summary>
        public event ConnectionRefreshedHandler ConnectionRefreshed
        {
            // The first handler becomes the delegate itself. Later handlers are added only if they
            // are not already in the invocation list, so registering the same handler twice leaves
            // it firing once.
            add
            {
                if (_delegateConnectionRefreshed == null)
                {
                    _delegateConnectionRefreshed = value;
                }
                else
                {
                    ArrayList list = new ArrayList(_delegateConnectionRefreshed.GetInvocationList());
                    lock (_delegateConnectionRefreshed)
                    {
                        if (!list.Contains(value))
                            _delegateConnectionRefreshed += value;
                    }
                }
            }
            // Removal is skipped when no handler is registered at all.
            remove
            {
                if (_delegateConnectionRefreshed != null)
                {
                    lock (_delegateConnectionRefreshed)
                    {
                        _delegateConnectionRefreshed -= value;
                    }
                }
            }
        }

		/// <summary>
		/// Same add-once and remove pattern as ConnectionRefreshed, on the shared static
		/// TableChanged delegate.
		/// </summary>
		public event TableChangedHandler TableChanged
		{
			add
			{
                if (_delegateTableChanged == null)
                {
                    _delegateTableChanged = value;
                }
                else
                {
                    ArrayList list = new ArrayList(_delegateTableChanged.GetInvocationList());
                    lock (_delegateTableChanged)
                    {
                        if (!list.Contains(value))
                            _delegateTableChanged += value;
                    }
                }
			}
			remove
			{
			    if (_delegateTableChanged != null)
				{
					lock (_delegateTableChanged)
					{
						_delegateTableChanged -= value;
					}
				}
			}
		}
        #endregion



		#region Public Methods
        /// <summary>
        /// Signals to the cache coherency manager to delay flushing cache entries.
        /// </summary>
        /// <param name="delay">Turns the delaying mode either on or off.</param>
        public void DelayCacheFlush(bool delay)
        {
            // Turning the delay off does not send the queued names; only FlushCache sends them.
            _delayFlush = delay;
        }

		/// <summary>
		/// First refreshes this bridge's cursors and raises ConnectionRefreshed, then raises
		/// TableChanged once for each queued table name, with this bridge as sender, and finally
		/// empties the queue.
		/// </summary>
		public void FlushCache()
		{
			RaiseConnectionRefreshed();

			// notify everyone else we need to clear any cached data they are holding
            DataBridge bridge = this;

            if (_delegateTableChanged != null)
            {
                lock (_delegateTableChanged)
                {
                    foreach (string tablename in _delayFlushTables)
                    {
                        _delegateTableChanged(bridge, tablename);
                    }
                }
            }

            // The queue is cleared even when no TableChanged handler is registered, so names
            // queued with no listener are dropped.
            _delayFlushTables.Clear();
		}

		public string GetTableName(string path, string recordType)
		{
			return TableNameServices.GetTableName(path, recordType);
		}

		/// <summary>
        /// Opens a connection to the Transactional database.
		/// </summary>
		/// <param name="datafolder">name of the data folder</param>
		/// <param name="connectiontype">The type of connection string</param>
		/// <param name="username">user name</param>
		/// <param name="options">Set of OpenOptions that ammend the transactional dataopen</param>
		/// <param name="password">connection password.</param>
		/// <example>
		/// <code>
		/// DataBridge dataBridge = new DataBridge();
		/// // open the data folder
		/// dataBridge.OpenConnection(@"C:\Data\sample", "Transactional", "Tester", "test", OpenOptions.NONE);
		/// </code>
		/// </example>
		public void OpenConnection(string datafolder, string connectiontype, string username, string password, OpenOptions options)
		{
            // The options are cached for every call, including OpenOptions.NONE.
            _cachedOptions = options;
			// With OpenOptions.NONE, the four option flags are not assigned and keep whatever
			// values they already had.
			if (options != OpenOptions.NONE)
			{
				OpenOptions openOptions = options;
				_rlsOn = (openOptions & OpenOptions.RLS_ON) == OpenOptions.RLS_ON;
				_open_compatible = (openOptions & OpenOptions.OPEN_COMPATIBLE) == OpenOptions.OPEN_COMPATIBLE;
				_can_write = (openOptions & OpenOptions.CAN_WRITE) == OpenOptions.CAN_WRITE;
				// This flag works in reverse: coherency management is on unless
				// NOT_CONNECTION_CACHE_ENABLED is present.
				_connectionCacheCoherencyManagerEnabled= ((openOptions & OpenOptions.NOT_CONNECTION_CACHE_ENABLED) != OpenOptions.NOT_CONNECTION_CACHE_ENABLED);
			}

			// save these values for cursor re-establishment later
			_connectionid = username;
			_connectpwd = password;
			_dataFolder = datafolder;
			_connectionType = connectiontype;
        
			// Setup reads the four fields assigned above, so they must be set first. Afterwards
			// the bridge subscribes its own OnTableChanged to the static TableChanged event; the
			// add-once check stops a second OpenConnection on the same bridge from registering it
			// twice.
			SetupConnectionAndState();
			// handle own events
			TableChanged += new TableChangedHandler(OnTableChanged);
		}

        /// <summary>
        /// Returns an IDataBridge that points to the System folder, using the same username and password as the current connection.
        /// </summary>
        /// <returns></returns>
        public IDataBridge GetSystemConnection()
        {
            // Created once, for the "local" folder with the "System" connection type, using the
            // current connection's user and password and the cached options. Later calls return
            // the same bridge until CloseConnection clears it.
            if (_cachedSystemConnection == null)
            {
                _cachedSystemConnection = new DataBridge();
                _cachedSystemConnection.OpenConnection("local", "System", _connection.UserID, _connection.Password, _cachedOptions);
            }
            return _cachedSystemConnection;
        }

		public void StartCursorCaching()
		{
			_caching = true;
		}
		public void StopCursorCaching()
		{
			// Closes and removes every cached cursor, so cursors previously returned by GetCursor
			// must not be used afterwards.
			_caching = false;
			CloseCachedCursors();
		}
		/// <summary>
        /// Closes the connection to the Transactional database.
		/// </summary>
		public void CloseConnection()
		{
			// Closes in this order: schema cursor, cached cursors, connection, system connection.
			// The null checks let a second call skip the parts that are already closed.
			if (_tableCursor != null)
			{
				_tableCursor.Close();
                _tableCursor = null;
			}

			StopCursorCaching();

			if (_connection != null)
			{
				_connection.Close();
				_connection = null;
			}

            if (_cachedSystemConnection != null)
            {
                _cachedSystemConnection.CloseConnection();
                _cachedSystemConnection = null;
            }
        }

        /// <summary>
        /// Creates a file with the current connection settings.
        /// </summary>
        /// <param name="fileName">The name of the file.</param>
        /// <param name="dictionaryName">The name of the dictionary to use.</param>
        /// <param name="fileCode">Name of the file.</param>
        public void CreateFile(string fileName, string dictionaryName, int fileCode)
        {
            _connection.CreateFile(fileName, dictionaryName, fileCode);

            // handle if the file is re-created. We'll need to re-establish our 
            // object table cursor pointing to non-nuked file.
            _tableCursor.Close();
            // The schema cursor and the transaction are rebuilt on the connection, as
            // SetupConnectionAndState does.
            _tableCursor = _connection.CreateCursor("ZZ_SCHEMA_TABLES", CursorMode.Read, !_open_compatible);
            _transaction = new TSTransaction(_connection);
        }

        /// <summary>
        /// Takes field prefix and data and formats or unformats 
        /// string based in object.
        /// </summary>
        public string FormatField(int code, int sectionnumber, string text, bool format)
        {
            // A new formatter is requested on each call. When the connection returns none, the
            // text comes back unchanged; otherwise format chooses FormatField and its opposite
            // chooses UnformatField.
            string ret = text;
            IDataFormat formatter = _connection.CreateFormatter();
            if (formatter != null)
            {
                ret = format ? formatter.FormatField(code, sectionnumber, text) : formatter.UnformatField(code, sectionnumber, text);
            }
            return ret;
        }

        public string GetSection(int fieldCode, int sectionNumber, int section, string text)
        {
            // Falls back to returning the whole text when there is no formatter.
            string ret = text;
            IDataFormat formatter = _connection.CreateFormatter();
            if (formatter != null)
            {
                ret = formatter.GetSection(fieldCode, sectionNumber, section, text);
            }
            return ret;
        }

        public int GetSectionCount(int fieldCode)
        {
            // Returns 0 when the connection provides no formatter.
            int ret = 0;
            IDataFormat formatter = _connection.CreateFormatter();
            if (formatter != null)
            {
                ret = formatter.GetNumSections(fieldCode);
            }
            return ret;
        }

		#region IDataBridge Members
		/// <summary>
        /// Determines if a table name is valid.
		/// </summary>
		/// <param name="tablename">the table name to validate</param>
		/// <returns>true if the table name is valid</returns>
		public bool ValidTableName(string tablename)
		{
			// Positions the shared schema cursor by an exact match on TABLE_NAME and returns
			// whether a record was found; the cursor stays on that record afterwards.
			TableCursor.RecordBuffer["TABLE_NAME"] = tablename;
			return TableCursor.FetchEQ();
		}

        public DataTable GetRecordCount(string tableName)
        {
            // The result always has one Int32 column named COUNT. For an unknown table it has no
            // rows; otherwise it has exactly one row.
            DataTable table = new DataTable(tableName);
            table.Columns.Add("COUNT", typeof(Int32));

            if (ValidTableName(tableName) == false)
            {
                return table;
            }

            Int32 count = 0;

            using (IDataCursor cursor = _connection.CreateCursor(tableName, CursorMode.Read, !_open_compatible))
            {
                // Uses the cursor's FetchCount when it implements IDataCursorEx; otherwise counts
                // records by walking from FetchFirst to the end.
                IDataCursorEx exCursor = cursor as IDataCursorEx;
                if( exCursor != null )
                {
                    count = exCursor.FetchCount();
                }
                else
                {
                    bool recordExists = cursor.FetchFirst();
                    count = 0;
                    while (recordExists)
                    {
                        count++;
                        recordExists = cursor.FetchNext();
                    }
                }
                cursor.Close();
                table.Rows.Add(new object[] { count });
            }
            return table;
        }

        public ArrayList GetFields(string tablename)
        {
            ArrayList fields = new ArrayList();
            // Returns the table's fields as TSFieldInfo objects, sorted by the private GetFields
            // overload.
            using (IDataCursor cursor = _connection.CreateCursor(tablename, CursorMode.Read, !_open_compatible))
            {
                fields = GetFields(cursor, tablename);
                cursor.Close();
            }
            return fields;
        }

        /// <summary>
        /// This function fills the passed in table object
        /// with the FieldDef structure that is used in the
        /// RecordBuffer[..] object.
        /// </summary>
        /// <param name="table"></param>
        public void GetFieldDefSchema(DataTable table)
        {
            // Adds one column for each public field of FieldDef, named after the field and with
            // the FieldAttribute name as caption.
            FieldInfo[] fields = typeof(FieldDef).GetFields();

            foreach (FieldInfo info in fields)
            {
                FieldAttribute[] attrs = (FieldAttribute[])info.GetCustomAttributes(typeof(FieldAttribute), false);
                // Fields whose attribute is marked Internal are skipped.
                if (attrs.Length == 1 && attrs[0].Internal == false)
                {
                    DataColumn col = table.Columns.Add(info.Name, info.FieldType);
                    col.Caption = attrs[0].Name;
                }
                else if (attrs.Length != 1)
                {
                    // Every field needs exactly one FieldAttribute. A field with none or several
                    // throws, possibly after earlier columns have already been added to the table.
                    throw new SystemStoredProcedureException("Illegal number of attributes per field");
                }
            }
        }

        public ITSFieldInfo GetFieldObject(string tableName, string fieldName)
        {
            // The DEFAULT_VALUES token gets an empty TSFieldInfo without opening a cursor.
            if (fieldName == DEFAULT_VALUES)
            {
                return new TSFieldInfo();
            }

            TSFieldInfo info = null;

            // Returns null for an unknown field and also when opening the cursor or reading the
            // schema throws for any reason.
            try
            {
                using (IDataCursor cursor = _connection.CreateCursor(tableName, CursorMode.Read, !_open_compatible))
                {
                    if (cursor.RecordBuffer.FieldSchema.IsValidFieldName(fieldName))
                    {
                        info = new TSFieldInfo(cursor.RecordBuffer.FieldSchema, string.Empty, fieldName);
                    }
                    cursor.Close();
                }
            }
            catch
            {
                // Eat this exception, since want to return null from this function.
                info = null;
            }

            return info;
        }

		/// <summary>
        /// Scans a table of value and returns the values in a DataTable.
		/// </summary>
		/// <param name="tablename">the table name to scan</param>
		/// <param name="filters">the filters to limit the scan</param>
        /// <param name="parameterHash">The mapping of parameter litterals to actual values.</param>
		/// <param name="tableAliases">Table aliases.</param>
		/// <param name="selectFields">the fields to select in the scan.</param>
		/// <param name="fieldAliases">Field aliases.</param>
		/// <param name="lockAction">the action to take on the record when scanning</param>
		/// <returns>A DataTable containing the results of the scan.</returns>
		public DataTable ExecuteScan(string tablename, string filters, Hashtable parameterHash, 
			Hashtable tableAliases,  
			StringCollection selectFields,
			Hashtable fieldAliases,
			LockAction lockAction
			)
		{
			DataTable output = null;
			_parameterHash	= parameterHash;
			_lockAction		= lockAction;
			_action			= ActionType.SELECT;

			try 
			{
				// A name such as "A,B" splits into two tables and takes the join path; a name
				// without commas takes the single-table path.
				string[] tableNames = tablename.Split(',');

				// multiple table processessing
				if (tableNames.Length >= 2)
				{
					// cannot push down or optimize like single table queries
					ArrayList resultTables = new ArrayList();
					string filtersToUse = filters;
					// When the filter text contains OR between spaces, in any case, the filter
					// cannot be split per table. Each table is then scanned in full, and
					// JoinTables receives crossJoin as true so the whole filter is applied after
					// the cross product. An empty filter also leads to a cross join.
					Regex regex = new Regex(@"(?i).*[ ]+OR[ ]+.*");
					if (regex.Match(filters).Success)
					{
						filtersToUse = "";
					}

					ArrayList relationTables = new ArrayList();

					// handle select queries
					foreach (string product_table in tableNames)
					{
						int affected = 0;
						// Each table is scanned with only its own filter clauses and the columns
						// it needs, including columns used to join with the other tables.
						DataTable newTable = ExecuteModifiedScan(product_table, filtersToUse, new ArrayList(tableNames), tableAliases, selectFields, out affected);
						// Renames the result to its alias, if it has one, so join criteria written
						// with aliases match the table names.
						SetAliasTableName(newTable, tableAliases);
						relationTables.Add(newTable);
						resultTables.Add(newTable.TableName);
					}

					// Each pass of JoinTables replaces the first two result sets with their join,
					// and CrossJoinTables joins until one is left, so the loop ends. output holds
					// the final joined table.
					while (relationTables.Count > 1)
					{
						int recordCount = 0;
						output = JoinTables(relationTables, filters, (filtersToUse.Length == 0) ? true : false, resultTables, selectFields, out recordCount);
					}
				}
					// handle single table queries
				else if (tableNames.Length == 1)
				{
					// For a single table, an alias is mapped back to the real table name before
					// scanning.
					string table = tablename;
					if (tableAliases != null)
					{
						table = (tableAliases[tablename] == null) ? tablename : ((string)tableAliases[tablename]);
					}
					int recordsAffected = 0;
					output = ExecuteScan(table, filters, selectFields, null, out recordsAffected);
				}
			}
			catch (TSMarshalDataException exp)
			{
				// Secure errors become SecurityException and insufficient-memory errors become
				// OutOfMemoryException; other TS errors propagate again.
				if (exp.GetErrorCode() == tsErrorCodes.sqlERROR_SECURE)
				{
					throw new System.Security.SecurityException(exp.Message, exp);
				}
				else if (exp.GetErrorCode() == tsErrorCodes.sqlERROR_INSFMEM)
				{
					throw new OutOfMemoryException(exp.Message, exp);
				}
				else
				{
					throw exp;
				}
			}
			finally
			{
				// Renames result columns through fieldAliases. This runs in finally, but only when
				// a table was produced.
				if (fieldAliases != null && fieldAliases.Count > 0 && output != null)
				{
					foreach (DataColumn column in output.Columns)
					{
						if (fieldAliases.ContainsKey(column.ColumnName))
						{
							column.ColumnName = fieldAliases[column.ColumnName].ToString();
						}
					}
				}
				// Clears the per-call state, whether the scan succeeded or threw.
				ResetCallState();
			}

			return output;
		}

		/// <summary>
		/// Executes a query against the TS database that does not return results.
		/// </summary>
		public void ExecuteNonQuery(string tablename, string filters, Hashtable parameterHash, Hashtable values, 
			QueryType querytype, out int recordsAffected
			)
		{
			string[] tableNames = tablename.Split(',');
			recordsAffected = 0;

			_parameterHash	= parameterHash;

			try 
			{
				recordsAffected	= 0;
				_action			= ActionType.SELECT;
				// Maps the query type to an action. Any other value leaves SELECT, which is
				// rejected just below.
				switch (querytype)
				{
					case QueryType.INSERT:
						_action = ActionType.INSERT;
						break;
					case QueryType.DELETE:
						_action = ActionType.DELETE;
						break;
					case QueryType.UPDATE:
						_action = ActionType.UPDATE;
						break;
				}
			    if (_action == ActionType.SELECT)
				{
					throw new InvalidOperationException("Invalid argument, ACTIONTYPE.SELECT");
				}

                // The permission check comes after the query-type check, so a SELECT query type is
                // reported before missing write permission.
                if (!_can_write)
                {
                    throw new InvalidOperationException("You do not have write permission.");
                }

				// multiple table processessing
				if (tableNames.Length >= 2)
				{
					// Each table is processed with its share of the values. recordsAffected is
					// overwritten on each pass, so it ends up holding the count of the last table
					// processed.
					foreach (string product_table in tableNames)
					{
						ExecuteModifiedNonQuery(product_table, filters, new ArrayList(tableNames), values, out recordsAffected );
					}
				}
					// handle single table queries
				else if (tableNames.Length == 1)
				{
					// Single-table updates, inserts and deletes go through the private scan with
					// no select fields.
					ExecuteScan(tablename, filters, null, values, out recordsAffected);
				}
			}
			catch (TSMarshalDataException exp)
			{
				if (exp.GetErrorCode()== tsErrorCodes.sqlERROR_SECURE)
				{
					throw new System.Security.SecurityException(exp.Message, exp);
				}
				else if (exp.GetErrorCode() == tsErrorCodes.sqlERROR_INSFMEM)
				{
					throw new OutOfMemoryException(exp.Message, exp);
				}
				else
				{
					throw exp;
				}
			}
			finally
			{
				ResetCallState();
                // After any affected records, every table named in the request is reported,
                // including tables with no changes in a multi-table call. The finally block also
                // reports if an exception followed an earlier change.
                if (recordsAffected > 0 && _delegateTableChanged != null)
                {
                    DataBridge bridge = this;
                    lock (_delegateTableChanged)
                    {
                        foreach (string tableName in tableNames)
                        {
                            // In delayed mode a name is queued only once; otherwise TableChanged
                            // is raised immediately with this bridge as sender.
                            if (_delayFlush)
                            {
                                if (!_delayFlushTables.Contains(tableName))
                                {
                                    _delayFlushTables.Add(tableName);
                                }
                            }
                            else
                            {
                                _delegateTableChanged(bridge, tableName);
                            }
                        }
                    }
                }
			}
		}

        /// <summary>
        /// Gets the transaction object.
        /// </summary>
        public ITSTransaction GetTransaction()
        {
            return _transaction;
        }

		public string[] GetTableNames()
		{
			ArrayList tableNames = new ArrayList();

			// Walks the shared schema cursor from the first record to the last, collecting each
			// TABLE_NAME.
			bool exists = TableCursor.FetchFirst();
			while (exists)
			{
				tableNames.Add(TableCursor.RecordBuffer["TABLE_NAME"]);
				exists = TableCursor.FetchNext();
			}

			return tableNames.ToArray(typeof(string)) as string[];
		}
        #endregion
        #endregion
        /// <summary>
		/// Scans a table of values and returns the values in a DataTable.
		/// </summary>
		/// <param name="tablename">the table name to scan</param>
		/// <param name="filters">the filters to limit the scan</param>
		/// <param name="selectFields">the fields to select in the scan.</param>
		/// <param name="values">the values to be set in the returned values</param>
		/// <param name="recordsAffected">Number of records affected by the operation</param>
		/// <returns>A DataTable containing the results of the scan.</returns>
		/// <remarks>This method is used to process both the ExecuteScan and ExecuteNonQuery methods.  This
		/// method modifies the filters to pull out the necessary components and pushes all the work down to the transactional library.</remarks>
		private DataTable ExecuteScan(string tablename, string filters, StringCollection selectFields, Hashtable values, 
			out int recordsAffected
			)
		{
			recordsAffected = 0;
			bool postFiltering = false;

			#region Determine table to read from

            // The table name may itself be a parameter literal; FilterBuilder.GetValue resolves it
            // through _parameterHash.
            tablename = (string)FilterBuilder.GetValue(tablename, _parameterHash);

            #endregion

			#region Determine what columns are truly selected columns

			// Defaults mode applies when DEFAULT_VALUES is the only select field. All-columns mode
			// applies for a null or empty list or a single "*".
			bool gettingDefaults	= GettingDefaults(selectFields);
			bool allColumns			= AllColumns(selectFields);


			// This empties the caller's collection. allColumns was computed before the clear and
			// stays false, so in defaults mode AddRow copies values column by column while
			// SetupTable creates every column.
			if (gettingDefaults == true)
			{
				// Clear out the select field names, so we don't create a seperate column.
				selectFields.Clear();
			}
			#endregion Determine what are the truly selected columns.

			DataTable returnTable = null;

			// Gets a cursor for the table, from the cache when caching is on, and positions it on
			// its first record.
			IDataCursor cursor = GetCursor(tablename);
			try
			{
				// if retrieving values (a SELECT statement) setup the table and columns
				if (_action == ActionType.SELECT)
				{
					// Only selects build a result table; for inserts, updates and deletes
					// returnTable stays null.
					returnTable = SetupTable(cursor, tablename, selectFields);
				}
            
				IDataCursorEx dCursor = cursor as IDataCursorEx;
				// A select on an empty table returns the table with columns but no rows, without
				// setting filters. This check runs only when the cursor implements IDataCursorEx,
				// and it is skipped in defaults mode.
				if (dCursor != null && dCursor.FetchCount() == 0 && _action == ActionType.SELECT && gettingDefaults == false)
				{
					return returnTable;
				}

				IDataRecordLock dataLock = cursor as IDataRecordLock;
				// UnlockAll releases every lock on a lockable cursor and returns without scanning;
				// for a select the table has columns but no rows.
				if (_lockAction == LockAction.UnlockAll && dataLock != null)
				{
					dataLock.UnlockAllRecords();
					return returnTable;
				}
				else
				{
					if (dCursor != null)
					{
						// FetchDefaults loads default values into the record buffer, which becomes
						// the single returned row. Cursors without IDataCursorEx fall through to
						// the normal scan, which stops after the first record in defaults mode.
						if (gettingDefaults)
						{
							dCursor.FetchDefaults();
							AddRow(ref returnTable, cursor, allColumns);
							return returnTable;
						}
					}
				}

				_filterType = FilterType.NONE;
				try
				{
					#region Filter Management

					ArrayList localFilters = new ArrayList();
					Hashtable primaryKeys = new Hashtable();

					// May replace returnTable with a wider table for post-filtering and rewrite
					// values in keyed mode. It also sets _filterType, _updateMode, _rlsSettings
					// and _rnfSettings, which the loop below reads.
					SetupFilters(cursor, filters, ref primaryKeys, ref localFilters, ref values, ref returnTable, ref postFiltering);
            

					#endregion

					// Security is enabled before the first fetch so row-level security governs the
					// whole scan, and it is disabled again in the finally block.
					EnableSecurity(cursor);
					bool recordsExist = cursor.FetchFirst();
					int count = 0;

					// An insert does not walk records: it loads defaults, overlays the supplied
					// values and inserts one record.
					if (_action == ActionType.INSERT)
					{

						if (dCursor != null)
						{
							dCursor.FetchDefaults();
						}

						// Push into the record buffer the 'new' values.
						SetValues(cursor, values);
						// Records affected is always one, on an insert.
						recordsAffected = 1;
					}
					else
					{
						// This repositioning applies only to pre-filtered cursors; the result of
						// the earlier FetchFirst is replaced.
						if (_filterType == FilterType.PREFILTERING)
						{
							cursor.FetchPrevious();
							// pre-filtered cursors are BOF when the cursor is opened - when we fetch first, if there are records
							// then recordsExist should be true
							recordsExist = cursor.FetchNext();
						}

						while (recordsExist)
						{

							switch (_action)
							{
								case ActionType.SELECT:
									// Selects use only the record-window check. A record that
									// passes is locked first when LockOnScan is requested and the
									// cursor supports locking.
									if (MeetsCriteria(cursor, count))
									{
										if (_lockAction == LockAction.LockOnScan && dataLock != null)
										{
											dataLock.LockRecord();
										}
										AddRow(ref returnTable, cursor, allColumns);

										recordsAffected++;
									}
									break;
								case ActionType.DELETE:
									// In normal mode, a record outside the criteria is skipped. In
									// keyed mode the first such record throws
									// DataConflictException with its current values, the requested
									// values and the primary keys.
									Hashtable duplicateKeyRow = new Hashtable();
									if (MeetsCriteria(cursor, count, localFilters, ref duplicateKeyRow) == true)
									{
										DeleteRow(cursor as IDataChange);
										recordsAffected++;
									}
									else if (_updateMode == RecordUpdateMode.BYKEY_CHANGESONLY)
									{
										throw new DataConflictException(duplicateKeyRow, values, primaryKeys);
									}
									break;
								case ActionType.UPDATE:
									Hashtable _duplicateKeyRow = new Hashtable();
									if (MeetsCriteria(cursor, count, localFilters, ref _duplicateKeyRow))
									{
										// A matched record is updated and counted only when there
										// is at least one value to set.
										if (values.Count > 0)
										{
											SetValues(cursor, values);
											recordsAffected++;
										}
									}
									else if (_updateMode == RecordUpdateMode.BYKEY_CHANGESONLY)
									{
										throw new DataConflictException(_duplicateKeyRow, values, primaryKeys);
									}
									break;
							}

							// Ends the scan once the window is passed. With a window of 2 to 4,
							// records at counts 0 to 4 are examined, the record at count 5 is
							// visited and fails the check, and the loop then stops.
							if (!(_rnfSettings.Key.Equals(DataBridge.UNINITIALIZED)) && count > (int)_rnfSettings.Value)
							{
								break;
							}

							recordsExist = cursor.FetchNext();
							count++;

							// Defaults mode handles at most one record.
							if (gettingDefaults)
							{
								break;
							}

						} // end while (recordsExist)
					}
				}
				finally
				{
					// The table is completed even when the scan throws: EndLoadData closes the
					// load begun in SetupTable, and AcceptChanges marks every row as unchanged
					// before any post-filtering.
					DisableSecurity(cursor);
					if (returnTable != null)
					{
						returnTable.EndLoadData();
						returnTable.AcceptChanges();
						// Post-filtering returns a new table holding only the matching rows and
						// the requested columns.
						if (_filterType == FilterType.POSTFILTERING)
						{
							returnTable = PerformPostFiltering(returnTable, selectFields, filters);
						}
					}
				}
			}
			finally
			{
				// The cursor is closed here unless caching is on, in which case it stays open in
				// the cache.
				CloseCursor(cursor);
			}
			 
			return returnTable;
		}
		private void CloseCursor(IDataCursor cursor)
		{
			// Cached cursors are closed later, by CloseCachedCursors.
			if (!_caching)
			{
				cursor.Close();
                cursor.Dispose();
                cursor = null;
			}
		}
		/// <summary>
		/// Gets the appropriate cursor for the specified tablename.  This method will check
		/// if cursors are being cached to use an appropriate cursor.
		/// </summary>
		/// <param name="tableName">The name of the TS table beginning with ZZ_</param>
		/// <returns>An open <see cref="IDataCursor"/></returns>
		private IDataCursor GetCursor(string tableName)
		{
			// A cached cursor keeps the read or write mode it was created with, so cursors are
			// cached per table and mode. CreateCursor picks that mode from the action in progress.
			IDataCursor cursor = null;
			// For a table named CUST, selects use the key "CUST:R" and all other actions use
			// "CUST:W".
			string cacheKey = tableName + ((_action == ActionType.SELECT) ? ":R" : ":W");
			// get cached cursor if caching.
			if( _caching )
			{
				// A cursor taken from the cache keeps the position and filter from its last use,
				// which is why SetupFilters clears the filter first.
				cursor = _cachedTableCursors[cacheKey] as IDataCursor;
			}
			if (cursor == null)
			{
				cursor = CreateCursor(tableName);
				// if caching, store cursor.
				if( _caching )
					_cachedTableCursors.Add(cacheKey, cursor);
			}
			return cursor;		
		}
		/// <summary>
		/// Adds a row to the table based on the transactional data cursor
		/// </summary>
		/// <param name="sourceTable"></param>
		/// <param name="cursor"></param>
		/// <param name="allColumns">A flag that indicates all columns will be added.</param>
        private void AddRow(ref DataTable sourceTable, IDataCursor cursor, bool allColumns)
		{
            // In all-columns mode the whole record buffer is copied into an array with one slot
            // per table column. Otherwise each column is filled by looking up its name in the
            // buffer.
            if (allColumns)
            {
                object[] values = new object[sourceTable.Columns.Count];
                cursor.RecordBuffer.GetValues(values);
                sourceTable.Rows.Add(values);
            }
            else
            {
                DataRow row = sourceTable.NewRow();
                foreach (DataColumn column in sourceTable.Columns)
                {
                    row[column] = cursor.RecordBuffer[column.ColumnName];
                }
                sourceTable.Rows.Add(row);
            }
		}
        private void SetValues(IDataCursor cursor, Hashtable values)
		{
            // The cursor must implement IDataChange; otherwise the cast throws.
            IDataChange dataChange = (IDataChange)cursor;

            foreach (string key in values.Keys)
            {
                cursor.RecordBuffer[key] = ResolveValue(cursor, values[key]);
            }

            // Values are written to the buffer for any action, but only INSERT and UPDATE commit
            // them.
            if (_action == ActionType.INSERT)
            {
                dataChange.Insert();
            }
            else if (_action == ActionType.UPDATE)
            {
                dataChange.Update();
            }
		}
		private void DeleteRow(IDataChange dataChange)
		{
			// The record at the cursor's current position is deleted.
			dataChange.Delete();
		}

		// UTILITY FUNCTIONS
		#region Utility Functions

		private Hashtable GetFieldHash(IDataCursor cursor, string tableName)
		{
			// Lookups ignore case, so a select field "name" finds a schema field "NAME". A
			// duplicate field name would make Add throw.
			Hashtable fields = new Hashtable(CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);

			IDataFieldSchema schema = cursor.RecordBuffer.FieldSchema;
			for (int idx = 0; idx < schema.FieldCount; ++idx)
			{
				int fieldNum				= schema.GetFieldNumByOrdinal(idx);
				TSFieldInfo fieldInfo		= new TSFieldInfo(schema, "", fieldNum);
				fields.Add(fieldInfo.Name,fieldInfo);
			}

			return fields;
		}
		/// <summary>
		/// Explicit select lists add one column per non-empty name, with the field's data type and
		/// its description as caption. All-columns mode adds every field in sorted order.
		/// </summary>
		private void SetupSelectFields(IDataCursor cursor, DataTable dataTable, StringCollection selectFields)
		{
			// Create column definitions
			if (!AllColumns(selectFields))
			{
				Hashtable tablefields = GetFieldHash(cursor, dataTable.TableName);
				foreach (string field in selectFields)
				{
					try
					{
						if	(field.Length == 0)
						{
							continue;
						}

						TSFieldInfo ti = (TSFieldInfo)tablefields[field];

						DataColumn columnInfo = dataTable.Columns.Add(ti.Name, ti.DataType);
						columnInfo.Caption = ti.Description;
					}
					catch
					{
						// Any failure while adding a column, including an unknown name whose
						// lookup returns null, is reported as a field missing from the table.
						throw new DataBridgeBaseException(string.Format("Field {0} does not exist in table {1}.", field, dataTable.TableName));
					}
				}
			}
			else
			{
                ArrayList fields = GetFields(cursor, dataTable.TableName);
				foreach (TSFieldInfo fInfo in fields)
				{
					DataColumn col = dataTable.Columns.Add(fInfo.Name, fInfo.DataType);
					col.Caption = fInfo.Description;
				}
			}
		}


		#region Input Filtering
		private bool MeetsCriteria(IDataCursor cursor, int count)
		{
			Hashtable duplicateRow = null;
			return MeetsCriteria(cursor, count, null, ref duplicateRow);
		}
        /// <summary>
        /// Window check: every record passes when no window is set; otherwise the count must lie
        /// within key and value inclusive, so a window of 2 to 4 accepts counts 2, 3 and 4.
        /// </summary>
        private bool MeetsCriteria(IDataCursor cursor, int count, ArrayList localFilters, ref Hashtable currentValues)
		{
			// RecordsToBeAffected processing
			bool meets = (int)_rnfSettings.Key == DataBridge.UNINITIALIZED
				|| ((int)_rnfSettings.Key != DataBridge.UNINITIALIZED && count >= (int)_rnfSettings.Key && count <= (int)_rnfSettings.Value);

		    // In keyed mode a record inside the window must also pass the local filters;
		    // FilterBuilder fills currentValues, which go into DataConflictException when the
		    // check fails.
		    if (_updateMode == RecordUpdateMode.BYKEY_CHANGESONLY)
		    {
				if (meets)
				{
					meets = FilterBuilder.MeetsFilterCriteria(cursor, localFilters, _parameterHash, ref currentValues);
				}
		    }
			
			return meets;
		}

		private DataTable PerformPostFiltering(DataTable dataTable, StringCollection selectFields, string filters)
		{
			try
			{
				// Clone copies only the schema, so matching rows are added to an empty table with
				// the same columns.
				DataTable table = dataTable.Clone();
				StringBuilder rowFilter = new StringBuilder(filters);
                if (_parameterHash != null)
                {
                    string strValue;
                    foreach (DictionaryEntry item in _parameterHash)
                    {
                        strValue = item.Value.ToString();
                        // Strings and DateTimes are quoted with inner quotes doubled, so O'Brien
                        // becomes 'O''Brien'; other values use ToString unquoted. Each literal is
                        // replaced wherever it occurs in the filter text.
                        if (item.Value is string || item.Value is DateTime)
                        {
                            strValue = string.Format("'{0}'", item.Value.ToString().Replace("'", "''"));
                        }
                        rowFilter.Replace((string)item.Key, strValue);
                    }
                }
				// DataTable.Select evaluates the rewritten filter against the full scan result.
				DataRow[] copyRows = dataTable.Select(rowFilter.ToString());
				foreach (DataRow row in copyRows)
				{
					table.Rows.Add(row.ItemArray);
				}
				// Remove additional columns
				RemoveExtraColumns(table, selectFields);
				dataTable = table;
			}
			catch (Exception exp)
			{
				// Any failure, such as invalid filter syntax, is rethrown as ApplicationException
				// carrying only the original message.
				throw new ApplicationException(string.Format("Error in post-filtering step: {0}", exp.Message));
			}
			return dataTable;
		}

		private void RemoveExtraColumns(DataTable table, StringCollection selectFields)
		{
			// Removes the columns that were added only for filtering. It does nothing in
			// all-columns mode, and column names must match the select fields exactly.
			if (!AllColumns(selectFields))
			{
				ArrayList deletedColumns = new ArrayList();
				foreach (DataColumn column in table.Columns)
				{
					if (selectFields.Contains(column.ColumnName) == false)
					{
						deletedColumns.Add(column);
					}
				}
				foreach (DataColumn column in deletedColumns)
				{
					table.Columns.Remove(column);
				}
			}
		}
		#endregion Input Filtering

		#region Input Filter and Continued Support

		private void EnableSecurity(IDataCursor cursor)
		{
			// this block makes RLS, defined by the call to OpenConnection, work for the object scanning
			if (cursor is IDataRecordSecurity)
			{
				IDataRecordSecurity rls = (IDataRecordSecurity)cursor;
				// RLS is used when the filters produced RLS settings or the connection was opened
				// with RLS_ON; the settings may be null in the second case.
				if (_rlsSettings != null || _rlsOn == true)
				{
					rls.EnableRLS(_rlsSettings);
				}	
			}
		}

		private void DisableSecurity(IDataCursor cursor)
		{
			if (cursor is IDataRecordSecurity)
			{
				IDataRecordSecurity rls = (IDataRecordSecurity)cursor;
				// Uses the same condition as EnableSecurity, so each enable is matched by a
				// disable.
				if (rls != null && (_rlsSettings != null || _rlsOn == true))
				{
					rls.DisableRLS(_rlsSettings);
				}
			}
		}
		/// <summary>
		/// Resolves the currentValue to 
		/// </summary>
		/// <param name="cursor"></param>
		/// <param name="currentValue"></param>
		/// <returns>Null value if the currentValue is a delete command.  Any other value of the currentValue.</returns>
		private object ResolveValue(IDataCursor cursor, object currentValue)
		{
			// Only updates interpret command strings; inserts store values exactly as given.
			if (_action != ActionType.UPDATE)
			{
				return currentValue;
			}

            object value = currentValue;
			if (currentValue.GetType() == typeof(string))
			{
				string op = (string)currentValue;
				// The value must be longer than the leader, start with it and contain a second
				// leader. "___ITSFieldInfo___ABC" gives a command "ITSFieldInfo" (index 3, length
				// 12) and data "ABC" (from index 18); values without this form are returned
				// unchanged.
				if (op.Length > COMMANDLEADER.Length && op.Substring(0, COMMANDLEADER.Length) == COMMANDLEADER)
				{
					int commandEnd = op.IndexOf(COMMANDLEADER, COMMANDLEADER.Length);
					if (commandEnd != NOTFOUND)
					{
						string command = op.Substring(COMMANDLEADER.Length, commandEnd-COMMANDLEADER.Length);
						string data = op.Substring(commandEnd+COMMANDLEADER.Length);
						value =	ProcessCommand(cursor, command, data);
					}
				}
			}
			return value;
		}

		private void SetupFilters(IDataCursor cursor, string filters, ref Hashtable primaryKeys,
            ref ArrayList localFilters, ref Hashtable values, ref DataTable returnTable, ref bool pushDown)
		{
			// enable OS filtering
			IDataFilter filter = cursor as IDataFilter;
			// Clears any filter left on the cursor, which matters when the cursor came from the
			// cache.
			if (filter != null)
			{
				filter.ClearFilter();
			}
			// _filterType is set on every call so the scan never sees the value from an earlier
			// call.
			_filterType = FilterType.NONE;
			// Determine the actual filter filters that will be put into the application
			ArrayList filterList = new ArrayList();
			// If there are filters
			if (filters.Length != 0)
			{
				FilterBuilder.PushDownOverride pushDownOverride = FilterBuilder.PushDownOverride.NOOVERRIDE;

                // remove extra parens
				ParenRemover cleaner = new ParenRemover();
				// Splits the filter text into clauses with outer parentheses removed; later steps
				// work on this clause list.
				ArrayList temporaryClauses = cleaner.Process(filters);

				// check for unique processing
                if (_action != ActionType.SELECT)
                {
                    // Keyed mode is decided only for updates and deletes, based on the clauses and
                    // the values.
                    _updateMode = RecordUpdateMode.NORMAL;
                    if (FilterBuilder.KeyedQuery(cursor, temporaryClauses, values))
                    {
                        _updateMode = RecordUpdateMode.BYKEY_CHANGESONLY;
                    }
                }
                // In keyed mode AdjustFilters rewrites the clauses and fills primaryKeys,
                // localFilters and values; MeetsCriteria and DataConflictException use them later.
                if (_updateMode == RecordUpdateMode.BYKEY_CHANGESONLY)
                {
                    temporaryClauses = FilterBuilder.AdjustFilters(cursor, temporaryClauses, _parameterHash, ref primaryKeys, ref localFilters, ref values);
                }

				// Builds the cursor filter list and may also set the RLS settings, the record
				// window and a push-down override.
				filterList = FilterBuilder.BuildFilters(temporaryClauses, cursor.RecordBuffer.FieldSchema, _parameterHash, ref _rlsSettings, ref _rnfSettings, ref pushDownOverride);
				if (filter != null) 
				{
					// check for indexing
					int newIndex = 0;
					// Switches the cursor to another index when FilterBuilder finds one that fits
					// the filters.
					if (FilterBuilder.DetermineIndexEligability(filterList, cursor.IndexSchema, cursor.Index, ref newIndex) == true)
					{
						cursor.Index = newIndex;
					}
					// required - see TS documentation regarding proper usage of OS filtering
					pushDown = FilterBuilder.CanPushDown(filterList);
					// An explicit override from the filters takes precedence over what CanPushDown
					// decided.
					switch(pushDownOverride)
					{
						case FilterBuilder.PushDownOverride.PUSHDOWN_OFF:
							pushDown = false;
							break;
						case FilterBuilder.PushDownOverride.PUSHDOWN_ON:
							pushDown = true;
							break;
					}
					filter.SetFilter(filterList, pushDown);
					// An empty filter list still counts as pre-filtering when a record window, a
					// security list or keyed mode is in use, because the scan loop depends on the
					// cursor being positioned before the first record.
					if (filterList.Count != 0 || (int)_rnfSettings.Key != UNINITIALIZED || _rlsSettings != null || _updateMode == RecordUpdateMode.BYKEY_CHANGESONLY)
					{
						_filterType = FilterType.PREFILTERING;
					}
				}
			}

			// Filters were given, but either the cursor has no IDataFilter or none of the
			// pre-filter conditions held, so the filters are applied after the scan.
			if (_filterType == FilterType.NONE && filters.Length != 0)
			{
				// filters were supplied but only support the processing without any filtering
				// nothing happened on the record buffer, so use all of the records.
				_filterType = FilterType.POSTFILTERING;
			}

			if (_filterType == FilterType.POSTFILTERING && _action == ActionType.SELECT)
			{
				// The result table is rebuilt to include the fields that the filters use, so
				// DataTable.Select can test them; RemoveExtraColumns drops them again.
				returnTable = ResetTable(cursor, filterList, returnTable);
			}
			else if (_filterType == FilterType.POSTFILTERING && _action != ActionType.SELECT)
			{
				// Updates and deletes cannot filter after reading, so they fail here before any
				// record is changed.
				throw new DataBridgeBaseException("Unable to post-filter on an update query.");
			}
		}
		private DataTable ResetTable(IDataCursor cursor, ArrayList filterList, DataTable initialTable)
		{
			// Keeps the current column order and appends each filter field that is not already a
			// column.
			StringCollection columns = new StringCollection();
			foreach (DataColumn column in initialTable.Columns)
			{
				columns.Add(column.ColumnName);
			}

			StringCollection fieldsInvolves = FilterBuilder.GetFieldNamesFromFilters(filterList, cursor.RecordBuffer.FieldSchema);
			foreach (string field in fieldsInvolves)
			{
				if (columns.Contains(field) == false)
				{
					columns.Add(field);
				}
			}

			// SetupTable checks the table name again and starts a new BeginLoadData.
			return SetupTable(cursor, initialTable.TableName, columns);
		}

		private bool GettingDefaults(StringCollection selectFields)
		{
			bool retVal = false;
 			// True only for a list with exactly one entry equal to DEFAULT_VALUES.
 			if (selectFields != null && selectFields.Count == 1 && selectFields[0] == DEFAULT_VALUES)
			{
				retVal = true;
			}

			return retVal;
		}

		private bool AllColumns(StringCollection selectFields)
		{
			bool retVal = false;
 			// True for a null list, an empty list, or a single "*"; a list like {"*", "ID"} is
 			// treated as an explicit list.
 			if (selectFields == null ||
				(selectFields != null && selectFields.Count == 0) || 
 				(selectFields != null && selectFields.Count == 1 && selectFields[0] == "*") )
			{
				retVal = true;
			}

			return retVal;
		}

		private DataTable SetupTable(IDataCursor cursor, string tablename, StringCollection selectFields)
		{
			DataTable retTable = null;

			// Checked through the shared schema cursor; an unknown table throws before any column
			// is built.
			if (!ValidTableName(tablename))
			{
				throw new DataBridgeBaseException("Invalid table specified.");
			}

			retTable = new DataTable(tablename);
			// Paired with EndLoadData in the scan's finally block.
			retTable.BeginLoadData();
			SetupSelectFields(cursor, retTable, selectFields);

			return retTable;
		}

		private IDataCursor CreateCursor(string tablename)
		{
			// Selects open read cursors; every other action opens a write cursor.
			CursorMode mode = (_action == ActionType.SELECT) ? CursorMode.Read : CursorMode.Write;

			IDataCursor cursor = _connection.CreateCursor(tablename, mode, !_open_compatible);
			// Positions the new cursor on its first record; the scan later calls FetchFirst again
			// before reading.
			cursor.FetchFirst();

			return cursor;
		}

		private object ProcessCommand(IDataCursor cursor, string command, string data)
		{
			object value = null;
			// The only supported command. It returns the current record's value for the field
			// described by data, so an update can copy one field's existing value into another.
			if (command == "ITSFieldInfo")
			{
				TSFieldInfo fi = new TSFieldInfo(data);
				value = cursor.RecordBuffer[fi.Name];
			}
			else
			{
				throw new DataBridgeBaseException("Unknown processing command");
			}
			return value;
		}

		private string RemoveSpaces(string source)
		{
			return source.Replace(" ", "_");
		}

		#endregion Input Filter and Continued Support
		#endregion

		#region Metadata
		private ArrayList GetFields(IDataCursor cursor, string tableName)
		{
			// Fields are read in ordinal order and then sorted by TSFieldInfo's own comparison, so
			// the list is not in schema order.
			ArrayList ret = new ArrayList();
			IDataFieldSchema schema = cursor.RecordBuffer.FieldSchema;
			int FieldCount = schema.FieldCount;

			for ( int i = 0; i < FieldCount; i++)
			{
				int FieldNumber = schema.GetFieldNumByOrdinal(i);
				TSFieldInfo info = new TSFieldInfo(schema, "", FieldNumber); 
				ret.Add(info); 
			}
			ret.Sort();
			return ret;
		}
		#endregion

		#region Alias processing
		/// <summary>
		/// Determines if the table name on the data table needs to be set to an alias name and sets it appropriately.
		/// </summary>
		/// <param name="table"></param>
		/// <param name="aliasHash"></param>
		private void SetAliasTableName(DataTable table, Hashtable aliasHash)
		{
			// With no aliases the table name is left unchanged.
			if (aliasHash == null)
			{
				return;
			}
			foreach (string alias in aliasHash.Keys)
			{
				string tablename = aliasHash[alias].ToString();
				// The real name of an alias may itself be a parameter literal, so it is resolved
				// before comparing.
				tablename = (_parameterHash != null && _parameterHash.Contains(tablename) == true) ? _parameterHash[tablename].ToString() : tablename;
				// The comparison ignores case; the first alias that matches renames the table and
				// the search stops.
				if (string.Compare(table.TableName, tablename, true) == 0)
				{
					table.TableName = alias;
					break;
				}
			}
		}
		#endregion

		#region Multi-table query
		private DataTable ExecuteModifiedScan(string tablename, string filters, ArrayList allTables, Hashtable aliasHash, StringCollection selectFields, out int recordsAffected)
		{
			StringCollection otherFields = new StringCollection();
			// Reduces the filter to this table's clauses; otherFields receives the fields of this
			// table that other clauses refer to.
			string singleTableFilters = GetFiltersForTable(tablename, filters, allTables, ref otherFields);
			// The columns to read are this table's select fields plus the fields needed for
			// joining.
			StringCollection columns = GetSelectFieldsForTable(tablename, selectFields, otherFields);
			string tablenameToUse = tablename;
			if (aliasHash != null)
			{
				tablenameToUse = (aliasHash[tablename] == null) ? tablename : aliasHash[tablename].ToString();
			}

			return ExecuteScan(tablenameToUse, singleTableFilters, columns, null, out recordsAffected);
		}

		private void ExecuteModifiedNonQuery(string tablename, string filters, ArrayList allTables, Hashtable values, 
			out int recordsAffected
			)
		{
			recordsAffected = 0;
			StringCollection otherFields = new StringCollection();
			string singleTableFilters = GetFiltersForTable(tablename, filters, allTables, ref otherFields);
			// compile list of modified values 
			Hashtable modifiedValues = new Hashtable();
			if (values != null)
			{
				// Only values that belong to this table are passed on, so one request can update
				// several tables.
				foreach (string fieldName in values.Keys)
				{
					string newFieldName = fieldName;
					object newFieldValue = values[fieldName];
					string foreignTable = "";
					string foreignValueTable = "";
					string foreignValueField = "";
					// Resolves the field being set to its table and field name.
					FilterBuilder.FromForeignTable(newFieldName, allTables, ref foreignTable, ref newFieldName);
					// A string value that names a field of one of the listed tables is replaced by
					// that field's name.
					if (newFieldValue.GetType() == typeof(string))
					{
						string tryValueField = (string)newFieldValue;
						if (FilterBuilder.FromForeignTable(tryValueField, allTables, ref foreignValueTable, ref foreignValueField) == true)
						{
							newFieldValue = (object)foreignValueField;
						}
					}
					// Kept only when the field belongs to this table and the value is a literal or
					// a field of the same table.
					if (foreignTable == tablename)
					{
						if (foreignValueTable == tablename || foreignValueTable.Length == 0)
						{
							modifiedValues.Add(newFieldName, newFieldValue);
						}
					}
				}
			}

			// Deletes need no values; an insert or update with no values for this table is
			// skipped, and recordsAffected stays 0.
			if (modifiedValues.Count > 0 || _action == ActionType.DELETE)
			{
				ExecuteScan(tablename, singleTableFilters, null, modifiedValues, out recordsAffected);
			}
		}

		private DataTable JoinTables(ArrayList resultSets, string filters, bool crossJoin, ArrayList allTables, StringCollection selectFields, out int recordsAffected)
		{
			// A cross join ignores the join criteria and filters the full product instead.
			if (crossJoin == true)
			{
				return CrossJoinTables(resultSets, filters, allTables, selectFields, out recordsAffected);
			}

			recordsAffected = 0;
			DataTable leftTable = (DataTable)resultSets[0];
			DataTable rightTable = (DataTable)resultSets[1];

			StringCollection colsInvolved = new StringCollection();
			ParenRemover cleaner = new ParenRemover();
			ArrayList filterList = cleaner.Process(filters);
			ArrayList restrictedTables = new ArrayList();
			restrictedTables.AddRange(leftTable.TableName.Split(','));
			restrictedTables.Add(rightTable.TableName);
			// Extracts the criteria that link the right table to the tables already joined, and
			// collects the right-table columns those criteria use.
			string singleTableFilters = FilterBuilder.ExtractJoinCriteria(rightTable.TableName, restrictedTables, _parameterHash, filterList, ref colsInvolved);
			DataTable newTable = new DataTable();
			
			// Output columns list the right table first, then the left, each qualified as
			// TABLE.COLUMN unless the name already contains a dot.
			foreach (DataColumn column in rightTable.Columns)
			{
				DataColumn newColumn;

				if (column.ColumnName.IndexOf(".") == NOTFOUND )
					newColumn = new DataColumn(string.Format("{0}.{1}", rightTable.TableName, column.ColumnName), column.DataType);
				else
					newColumn = new DataColumn(column.ColumnName, column.DataType);
				newColumn.Caption = column.Caption;
				newTable.Columns.Add(newColumn);
			}
			// The left table's own columns are renamed in place, so the Select below can use the
			// qualified names.
			foreach (DataColumn column in leftTable.Columns)
			{
				if (column.ColumnName.IndexOf(".") == NOTFOUND)
				{
					column.ColumnName = string.Format("{0}.{1}", leftTable.TableName, column.ColumnName);
				}
				DataColumn newColumn = new DataColumn(column.ColumnName, column.DataType);
				newColumn.Caption = column.Caption;
				newTable.Columns.Add(newColumn);
			}
			// replace && with AND
			singleTableFilters = singleTableFilters.Replace("&&", "AND");
			// For each right row, every reference to one of its columns in the criteria becomes
			// the row's value in quotes, with inner quotes doubled, as in O'Neil to 'O''Neil';
			// DataTable.Select then finds the matching left rows.
			foreach (DataRow row in rightTable.Rows)
			{
				string modifiedFilters = singleTableFilters;
				foreach (string col in colsInvolved)
				{
					string subst = row[col].ToString().Replace("'", "''");

		            modifiedFilters = modifiedFilters.Replace(string.Format("{0}.{1}", rightTable.TableName, col), string.Format("'{0}'", subst));
				}
				DataRow[] hitRows = leftTable.Select(modifiedFilters);
				foreach(DataRow hitRow in hitRows)
				{
					// Values are concatenated right first, then left, to match the column order
					// built above.
					ArrayList values = new ArrayList(row.ItemArray);
					int firstLength = values.Count;
					int secondLength = hitRow.ItemArray.Length;
					values.AddRange(hitRow.ItemArray);
					newTable.Rows.Add(values.ToArray());
					values.RemoveRange(firstLength, secondLength);
				}
			}
			// The merged table is named "LEFT,RIGHT" and takes the place of both inputs, so
			// repeated passes fold in the tables one at a time.
			recordsAffected = newTable.Rows.Count;
			newTable.TableName = string.Format("{0},{1}", leftTable.TableName , rightTable.TableName);
			resultSets.RemoveAt(0);
			resultSets.RemoveAt(0);
			resultSets.Insert(0, newTable);

            // Once only the final table is left and select fields were given, unrequested columns
            // are dropped and the rest are put in select order.
            if (resultSets.Count == 1 && selectFields.Count > 0)
            {
                CleanUpSelectedColumns(newTable, selectFields);

                newTable = RearrangeColumns(newTable, selectFields);

                resultSets.RemoveAt(0);
                resultSets.Insert(0, newTable);
            }


			newTable.AcceptChanges();

			return newTable;
		}

		private DataTable CrossJoinTables(ArrayList resultSets, string filters, ArrayList allTables, StringCollection selectFields, out int recordsAffected)
		{
			// recordsAffected is always 0 on this path.
			recordsAffected = 0;
			// Prefixes every column with its table name; Join then depends on the names being
			// unique across tables.
			foreach (DataTable table in resultSets)
			{
				foreach (DataColumn column in table.Columns)
				{
					column.ColumnName = string.Format("{0}.{1}", table.TableName, column.ColumnName);
				}
			}

			// create proper table
			DataTable joinedTable = null;
			// Each Join call replaces the first two tables with their product. Tables of 3 and 4
			// rows give 12 rows before filtering.
			while (resultSets.Count != 1)
			{
				joinedTable = Join(resultSets);
			}
            DataTable outputTable = joinedTable.Clone();
            // The whole filter is applied once, to the full product; an empty filter keeps every
            // row.
            DataRow[] rowsHit = joinedTable.Select(filters);
            foreach (DataRow rowHit in rowsHit)
            {
                outputTable.Rows.Add(rowHit.ItemArray);
            }
            return outputTable;
		}

		private DataTable Join(ArrayList resultSets)
		{
			DataTable interTable = new DataTable();
            
			foreach (DataColumn column in ((DataTable)resultSets[0]).Columns)
			{
				DataColumn newColumn = interTable.Columns.Add(column.ColumnName, column.DataType);
				newColumn.Caption = column.Caption;
			}

			foreach (DataColumn column in ((DataTable)resultSets[1]).Columns)
			{
				DataColumn newColumn = interTable.Columns.Add(column.ColumnName, column.DataType);
				newColumn.Caption = column.Caption;
			}

            // Every row of the first table is paired with every row of the second, with the first
            // table's values first.
            foreach (DataRow row in ((DataTable)resultSets[0]).Rows)
            {
                ArrayList values = new ArrayList(row.ItemArray);
                int firstLength = values.Count;
                
                foreach (DataRow innerRow in ((DataTable)resultSets[1]).Rows)
                {
                    values.AddRange(innerRow.ItemArray);
                    int secondLength = innerRow.ItemArray.Length;
                    interTable.Rows.Add(values.ToArray());
                    values.RemoveRange(firstLength, secondLength);
                }
            }
			// The product replaces both inputs at the front of the list.
			resultSets.RemoveAt(0);
			resultSets.RemoveAt(0);
			resultSets.Insert(0, interTable);
 			return interTable;
		}

        private DataTable RearrangeColumns(DataTable newTable, StringCollection selectedFields)
        {
            DataTable table = new DataTable();
            Hashtable headerHash = new Hashtable();
            Int32 counter = 0;
            foreach (string item in selectedFields)
            {
                // Table parameters in a selected name are resolved before the column lookup.
                string columnName = FilterBuilder.ReplaceTableParameter(item, _parameterHash);
                DataColumn column = newTable.Columns[columnName];
                DataColumn newColumn = table.Columns.Add(column.ColumnName, column.DataType);
                newColumn.Caption = column.Caption;
                // Maps each output position to the ordinal of its source column; the loop below
                // copies values in select order.
                headerHash.Add(counter++, column.Ordinal);
            }
            // One array is reused for every row, since each row added takes the array's current
            // contents.
            object[] values = new object[selectedFields.Count];
            foreach (DataRow row in newTable.Rows)
            {
                foreach (int index in headerHash.Keys)
                {
                    values[index] = row[(int)headerHash[index]];
                }
                table.Rows.Add(values);
            }
            return table;
        }

		private string GetFiltersForTable(string tablename, string filters, ArrayList allTables, ref StringCollection otherFields)
		{
			// Splits the filter into clauses and lets FilterBuilder keep only those for this
			// table.
			ParenRemover cleaner = new ParenRemover();
			ArrayList temporaryClauses = cleaner.Process(filters);
			return FilterBuilder.ModifyFiltersForTable(tablename, allTables, temporaryClauses, ref otherFields);
		}


		private StringCollection GetSelectFieldsForTable(string tablename, StringCollection selectFields, StringCollection otherFields)
		{
			StringCollection fields = new StringCollection();

            string simpleField;
			foreach (string field in selectFields)
			{
				// Keeps only select fields written as TABLE.FIELD where the part before the first
				// dot equals this table name exactly; with table ORDERS, "ORDERS.ID" becomes "ID".
				if (field.Length > tablename.Length && field.IndexOf(".") != NOTFOUND && 
					field.Substring(0, field.IndexOf(".")) == tablename)
				{
					simpleField = field.Substring(tablename.Length + 1);
					fields.Add(simpleField);
				}
			}
			// Join fields are added only when something was selected from this table. An empty
			// result is treated by AllColumns as all columns.
			if (fields.Count > 0)
			{
				foreach (string other in otherFields)
				{
					if (fields.Contains(other) == false)
					{
						fields.Add(other);
					}
				}
			}
			return fields;
		}

        private void CleanUpSelectedColumns(DataTable newTable, StringCollection selectedFields)
        {
            // Selected names are resolved through the table parameters so they match the joined
            // table's column names.
            ArrayList extractedColumns = new ArrayList();
            foreach (string item in selectedFields)
            {
                extractedColumns.Add(FilterBuilder.ReplaceTableParameter(item, _parameterHash));
            }

            // Columns are collected first and removed afterwards, because the column collection
            // cannot change while it is being enumerated.
            ArrayList removedColumns = new ArrayList();
            foreach (DataColumn column in newTable.Columns)
            {
                if (extractedColumns.Contains(column.ColumnName) == false)
                {
                    removedColumns.Add(column);
                }
            }

            foreach (DataColumn column in removedColumns)
            {
                newTable.Columns.Remove(column);
            }
        }
		#endregion



		#region Event Handlers
		private void OnTableChanged(object sender, string tablename)
		{
			// someone else flushed the cache
			DataBridge inputBridge = sender as DataBridge;
			// The handler is on the static event, so it runs for changes reported by every bridge;
			// notifications from other senders are ignored.
			if (inputBridge != null)
			{
				// Acts on changes made by this bridge or by another bridge on the same data
				// folder, ignoring case, and only while this bridge is connected.
				if (inputBridge == this
					|| (	
							this.Transactional != null				// we have a connection
							&& inputBridge.DataFolder.ToUpper() == this.DataFolder.ToUpper()	// on the same folder
						)
					)
				{
					// the table was changed to a table that we hold in our cache manager
					// so we should refresh the connection by clearing all our work.
					if (tablename == CustomDescriptionAndSectionsTable)			// the description cache
					{
						// Only a change to the sections table resets the coherence cache,
						// refreshes this bridge's cursors and resets the related connections
						// through ConnectionManager.
						ICacheCoherencyControl cachecoherencyconnection = this.Transactional as ICacheCoherencyControl;
						if (cachecoherencyconnection != null)
						{
							cachecoherencyconnection.Reset();
						}

						RaiseConnectionRefreshed();
						ConnectionManager.ResetRelatedConnections(this.Transactional);
					}
				}
			}
		}
		#endregion

		#region Connection support
		private void SetupConnectionAndState()
		{
			// open the connection
			_connection = ConnectionFactory.CreateConnection(_connectionType);
			// The folder is resolved by PathRegistrar before it becomes the database qualifier.
			_connection.DatabaseQualifier = PathRegistrar.ResolveUrl(_dataFolder);
			_connection.Password = _connectpwd;
			_connection.UserID = _connectionid;

			// turn the info manager off?
			ICacheCoherencyControl cachecontrol = _connection as ICacheCoherencyControl;
			// The coherency flag must be applied before Open.
			if (cachecontrol != null)
			{
				cachecontrol.Enabled = _connectionCacheCoherencyManagerEnabled;
			}

			_connection.Open();
			// Refresh notifications from the connection go to RaiseConnectionRefreshed.
			_connection.ConnectionRefreshed += new ConnectionRefreshedHandler(_connection_ConnectionRefreshed);

			// Any previous schema cursor is closed before a new one is created on the new
			// connection.
			if (_tableCursor != null)
			{
				_tableCursor.Close();
			}
			_tableCursor = _connection.CreateCursor("ZZ_SCHEMA_TABLES", CursorMode.Read, !_open_compatible);
			_transaction = new TSTransaction(_connection);
		}

		private void _connection_ConnectionRefreshed(object sender, EventArgs e)
		{
			// Forwards the connection's refresh to this bridge's own refresh steps and listeners.
			RaiseConnectionRefreshed();
		}

        /// <summary>
        /// notify everyone else we need fresh copies of everything we're holding
        /// </summary>
        private void RaiseConnectionRefreshed()
        {
            // Cached cursors are closed first, so later scans open new cursors on the refreshed
            // connection.
            CloseCachedCursors();

            // re-establish
            if (_tableCursor != null)
            {
                _tableCursor.Close();
            }

            // _connection must be open here, because the schema cursor is recreated on it.
            _tableCursor = _connection.CreateCursor("ZZ_SCHEMA_TABLES", CursorMode.Read, !_open_compatible);

            DataBridge bridge = this;

            // Every ConnectionRefreshed handler registered through any instance is called, with
            // this bridge as sender.
            if (_delegateConnectionRefreshed != null)
            {
                lock (_delegateConnectionRefreshed)
                {
                    _delegateConnectionRefreshed(bridge, new EventArgs());
                }
            }
        }

		private void CloseCachedCursors()
		{
			// release cached cursors
			foreach (IDataCursor cursor in _cachedTableCursors.Values)
			{
				// Every cached cursor, for reading and for writing, is closed before the cache is
				// emptied.
				cursor.Close();
			}
			_cachedTableCursors.Clear();
		}

        #region IDataBridgeKeys Members

        public bool IsKeyActive(string fileType, string filename, int keyNumber)
        {
            // Forwards to the connection's IKeyActivation; any other connection type throws
            // DataException.
            if (_connection is IKeyActivation)
            {
                return ((IKeyActivation)_connection).IsKeyActive(fileType, filename, keyNumber);
            }
            else throw new DataException("Connection does not implement IDataFolder");       
        }

        public void DeactivateKey(string fileType, string filename, int keyNumber)
        {
            // Deactivating calls ActivateKey with false.
            if (_connection is IKeyActivation)
            {
                ((IKeyActivation)_connection).ActivateKey(fileType, filename, keyNumber, false);
            }
            else throw new DataException("Connection does not implement IDataFolder");  
        }
        
        public void ActivateKey(string fileType, string filename, int keyNumber)
        {
            // Activating calls ActivateKey with true.
            if (_connection is IKeyActivation)
            {
                ((IKeyActivation)_connection).ActivateKey(fileType, filename, keyNumber, true);
            }
            else throw new DataException("Connection does not implement IDataFolder");  
        }
        #endregion
		#endregion
    }
}
