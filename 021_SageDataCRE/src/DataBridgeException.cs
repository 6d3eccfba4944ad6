using System;
using System.Data;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;
using Sage.Diagnostics;

namespace Sage.Data.CRE {
	//-- DataBridgeBaseException
	#region DataBridgeBaseException
	/// <summary>
	/// DataBridgeBaseException is the base exception thrown by the DataBridge.
	/// </summary>
	[Serializable]		//  Must be serializable for .NET Remoting.
	[ComVisible(false)]	//	Cannot have a serializable exception derived from a ComVisible exception
	public class DataBridgeBaseException: DataException {
		// Constructors _____________________________________________
		protected DataBridgeBaseException( SerializationInfo si , 
			StreamingContext sc ) : base(si,sc){ }

		static DataBridgeBaseException() { }
		/// <summary>Empty constructor</summary>
		public DataBridgeBaseException() { }

		/// <summary>Normal constructor takes a message string</summary>
		public DataBridgeBaseException(string errMsg) : base(errMsg) {
			// Logging failures are swallowed so that a broken event log cannot replace the
			// exception being built with a different one.
			try {
				EventLogger.LogException(this); //Log the error
			}catch{}		//	Suppress error logging failure...
		}//public DataBridgeBaseException( string errMsg )

		/// <summary>
		/// Same as the message-only constructor: log the exception, and let no logging failure
		/// escape the constructor.
		/// </summary>
		public DataBridgeBaseException(string errMsg,Exception inner) : base(errMsg,inner) {
			try {
				EventLogger.LogException(this); //Log the error
			}catch{}		//	Suppress error logging failure...
		}//public DataBridgeBaseException( string errMsg , Exception inner)
	}//public class DataBridgeBaseException : DataException

	#endregion DataBridgeBaseException

	//-- DataConflictException
	#region DataConflictException
	/// <summary>
	/// The DataConflictException is thrown when a non-thread safe update is attempted 
	/// and a record was previously found to not have any data value differences, but now
	/// does when compared to the newest version of said record.
	/// </summary>
	[Serializable]		//  Must be serializable for .NET Remoting.
	public class DataConflictException : DataBridgeBaseException {
		protected DataConflictException( SerializationInfo si , 
			StreamingContext sc ) : base(si,sc){
			_currentValues = (System.Collections.Hashtable)si.GetValue("CurrentValues", typeof(System.Collections.Hashtable));
			_newValues = (System.Collections.Hashtable)si.GetValue("NewValues", typeof(System.Collections.Hashtable));
			_primaryKeyValues = (System.Collections.Hashtable)si.GetValue("PrimaryKeyValues", typeof(System.Collections.Hashtable));
			_message = si.GetString("ConflictMessage");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info, context);
			info.AddValue("CurrentValues", _currentValues, typeof(System.Collections.Hashtable));
			info.AddValue("NewValues", _newValues, typeof(System.Collections.Hashtable));
			info.AddValue("PrimaryKeyValues", _primaryKeyValues, typeof(System.Collections.Hashtable));
			info.AddValue("ConflictMessage", _message);
		}
		/// <summary>
		/// These start as empty tables but are replaced by the constructor arguments, so a null
		/// argument leaves the property null.
		/// </summary>
		System.Collections.Hashtable _currentValues = new System.Collections.Hashtable();
		System.Collections.Hashtable _newValues = new System.Collections.Hashtable();
		System.Collections.Hashtable _primaryKeyValues = new System.Collections.Hashtable();
		string _message = "";

		/// <summary>
		/// Every key in currentValues must also be in newValues, and every value must be non-null,
		/// or ToString throws while the message is being built. Keys in all three tables must be
		/// strings, or the foreach cast throws InvalidCastException.
		/// </summary>
		public DataConflictException(System.Collections.Hashtable currentValues,
									System.Collections.Hashtable newValues,
									System.Collections.Hashtable primaryKeys) : base("DataConflict") {
			_currentValues = currentValues;
			_newValues = newValues;
			_primaryKeyValues = primaryKeys;
			// The message is built once, here, and Message returns it from then on. Hashtable
			// enumeration order is unspecified, so lines may come out in any order.
			string str = "The record with primary key information:\r\n";
			foreach (string strKey in _primaryKeyValues.Keys)
				str += string.Format("{0}={1}\r\n", strKey, _primaryKeyValues[strKey].ToString());

			str += "has the following conflicting information:\r\n";
			// Tab-separated layout, e.g. "CUST_ID\t\t100\t\t200" for one conflicting field whose
			// current value is 100 and proposed value is 200.
			str += string.Format("Name\t\tCurrent Value\t\tProposed Value\r\n");
			foreach (string strKey in _currentValues.Keys)
				str += string.Format("{0}\t\t{1}\t\t{2}\r\n", strKey, _currentValues[strKey].ToString(), _newValues[strKey].ToString());
			
			// This must be assigned before the call below. The base constructor has already logged
			// once while _message was still empty, because the string "DataConflict" passed to it
			// is hidden by the Message override.
			_message = str;

			// As in the base constructors, a logging failure does not escape the constructor.
			try {
				EventLogger.LogException(this); //Log the error
			}catch{}		//	Suppress error logging failure...
		}//public DataConflictException(System.Collections.Hashtable currentValues)  


		/// <summary>
		/// The override makes the text passed to base ("DataConflict") invisible to callers. They
		/// see only the built report, or an empty string before the constructor has finished.
		/// </summary>
		public override string Message {
			get {
				return _message;
			}
		}

		/// <summary>
		/// The same Hashtable instance that was passed in, so changes made by the caller show
		/// through here.
		/// </summary>
		public System.Collections.Hashtable CurrentValues {
			get {
				return _currentValues;
			}
		}//public System.Collections.Hashtable CurrentValues

		/// <summary>
		/// The collection of new values that contain values that differ from the current version
		/// </summary>
		public System.Collections.Hashtable NewValues {
			get {
				return _newValues;
			}
		}//public System.Collections.Hashtable NewValues

		/// <summary>
		/// Gets the hastable containing the primary key values
		/// </summary>
		public System.Collections.Hashtable PrimaryKeyValues {
			get {
				return _primaryKeyValues;
			}
		}//public System.Collections.Hashtable PrimaryKeyValues
	}//public class DataConflictException : DataBridgeBaseException

	#endregion DataConflictException

	#region StoredProcedureOriginalQueryAttribute
	/// <summary>
	/// StoredProcedureOriginalQueryAttribute stores the original query
	/// that was converted to a stored procedure so that the Tableadapter Configuration
	/// Wizard can reflect on the stored procedure and still assume that it is dealing
	/// with a real query.
	/// </summary>
	[AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
	public class StoredProcedureOriginalQueryAttribute : Attribute {
		/// <summary>
		/// AllowMultiple is true on this attribute, so one method can carry several original
		/// queries.
		/// </summary>
		private string _sourceProcedureOriginalQuery = "";
		public StoredProcedureOriginalQueryAttribute(string query) {
			_sourceProcedureOriginalQuery = query;
		}//public StoredProcedureOriginalQueryAttribute(string query)

		/// <summary>
		/// Gets the original TSQL query from which the stored procedure was generate.
		/// </summary>
		public string OriginalQuery {
			get {
				return _sourceProcedureOriginalQuery;
			}
		}//public string OriginalQuery

	}//public class StoredProcedureOriginalQueryAttribute : Attribute

	#endregion StoredProcedureOriginalQuery
	#region StoredProcedureTableNameAttribute
	/// <summary>
	/// StoredProcedureTableNameAttribute stores the table from which the original
	/// query that was converted to a stored procedure was generated so that the 
	/// Tableadapter Configuration Wizard can reflect on the stored procedure and 
	/// still assume that it is dealing with a real query.
	/// </summary>
	[AttributeUsage(AttributeTargets.Method)]
	public class StoredProcedureTableNameAttribute : Attribute {
		private string _storedProcedureTableName = "";
		public StoredProcedureTableNameAttribute(string name) {
			_storedProcedureTableName = name;
		}//public StoredProcedureTableNameAttribute(string name)

		/// <summary>
		/// Gets the table against which the stored procedure is executed.
		/// </summary>
		public string StoredProcedureTableName {
			get {
				return _storedProcedureTableName;
			}
		}//public string StoredProcedureTableName

	}//public class StoredProcedureTableNameAttribute
	#endregion StoredProcedureTableNameAttribute
	#region StoredProcedureColumnsAttribute
	/// <summary>
	/// StoredProcedureColumnsAttribute stores the array of strings representing a 
	/// list of the columns selected by the original query that was converted to 
	/// a stored procedure so that the Tableadapter Configuration Wizard can 
	/// reflect on the stored procedure and still assume that it is dealing with a real query.
	/// </summary>
	[AttributeUsage(AttributeTargets.Method)]
	public class StoredProcedureColumnsAttribute : Attribute {
		private System.Collections.ArrayList _columns = null;
		public StoredProcedureColumnsAttribute(string[] columnNames) {
			// A null columnNames array makes the ArrayList constructor throw ArgumentNullException
			// when the attribute is read through reflection.
			_columns = new System.Collections.ArrayList(columnNames);
		}//public StoredProcedureColumnsAttribute(string[] columnNames)

		public System.Collections.ArrayList Columns {
			get {
				return _columns;
			}
		}//public System.Collections.ArrayList Columns
	}//public class StoredProcedureColumnsAttribute : Attribute
	#endregion StoredProcedureColumnsAttribute

	//-- ConnectionRefreshedHandler
	#region ConnectionRefreshedHandler
	/// <summary>
	/// The ConnectionRefreshedHandler is an EventHandler that is fed events
	/// taken from the transactional connection when the refresh event is 
	/// fired.
	/// </summary>
	public delegate void ConnectionRefreshedHandler(object sender,EventArgs e);
	#endregion ConnectionRefreshedHandler

	//-- TableChangedHandler
	#region TableChangedHandler
	/// <summary>
	/// The TableChangedHandler is the event handler that receives the 
	/// event signifying that the table named has been changed in the underlying data store.
	/// </summary>
	public delegate void TableChangedHandler(object sender,string tableName);
	#endregion TableChangedHandler

	//-- ICacheCoherencyControl
	#region ICacheCoherencyControl
	/// <summary>
	/// ICacheCoherencyControl exposes the ability to reset and enable or disable cache coherency control.
	/// </summary>
	public interface ICacheCoherencyControl {
		void Reset();
		bool Enabled { get; set; }
	}//public interface ICacheCoherencyControl
	#endregion ICacheCoherencyControl

	//-- IDataBridgeCacheManagement
	#region IDataBridgeCacheManagement
	/// <summary>
	/// IDataBridgeCacheManagement exposes the ability to flush and control the 
	/// underlying cache manager used by the DataBridge in the Document based data store.
	/// </summary>
	public interface IDataBridgeCacheManagement {
		/// <summary>
		/// Notify that a lengthy update transaction is beginning.
		/// </summary>
		void DelayCacheFlush(bool delay);
		/// <summary>
		/// Flush the cache and begin using the latest available files from the data source.
		/// </summary>
		void FlushCache();
		/// <summary>
		/// The ConnectionRefreshed event fires whenever the connection has been refreshed with fresh data.
		/// </summary>
		event ConnectionRefreshedHandler ConnectionRefreshed;
		/// <summary>
		/// The TableChanged event fires whenever a table within the underlying data store has been modified.
		/// </summary>
		event TableChangedHandler TableChanged;
		/// <summary>
		/// Start Caching the cursor
		/// </summary>
		void StartCursorCaching();
		/// <summary>
		/// Stop Caching the cursor
		/// </summary>
		void StopCursorCaching();
	}//public interface IDataBridgeCacheManagement
	#endregion IDataBridgeCacheManagement

	//-- IDataBridgeFormatting
	#region IDataBridgeFormatting
	/// <summary>
	/// IDataBridgeFormatting encapsulates the behavior that is specific to the various
	/// clients and underlying data stores being employed with the CRE.
	/// </summary>
	public interface IDataBridgeFormatting {
		/// <summary>
		/// Formats or unformats the text against the rules defined within the dictionary.
		/// </summary>
		string FormatField(int code, int sectionnumber, string text, bool format);
		/// <summary>
		/// Gets the string section of the original for the given section number.
		/// If you are not working with local data, this will not work properly because
		/// the properties are lost in the file transfer from one machine to another.
		/// </summary>
		string GetSection(int fieldCode, int sectionNumber, int section, string text);
		/// <summary>
		/// Gets the number of sections possible for this field.  It order to 
		/// use this method and get a true answer, this bridge must be pointing 
		/// to local data.
		/// </summary>
		int GetSectionCount(int fieldCode);
	}//public interface IDataBridgeFormatting
	#endregion IDataBridgeFormatting

	//-- IDataBridgeKeys
	#region IDataBridgeKeys
	/// <summary>
	/// The IDataBridgeKeys interface specifies the methods that are to be 
	/// implemented by an object that provides Key Activation behavior to the 
	/// underlying DataStore.  This object will be enumerated using a search
	/// path and will be used based upon the editions of the accounting product that the 
	/// given client supports.
	/// </summary>
	public interface IDataBridgeKeys {
		/// <summary>
		/// Activates an alternate key within the specified file.
		/// </summary>
		/// <param name="fileType">The four character abbreviation for the application containing the file e.g. GL, AP, AR</param>
		/// <param name="filename">The base file name e.g. GLGE, APVE, APIN, etc.</param>
		/// <param name="keyNumber">The key number to activate.</param>
		void ActivateKey(string fileType, string filename, int keyNumber);
		/// <summary>
		/// Deactivates an alternate key within the specified file.
		/// </summary>
		/// <param name="fileType">The four character abbreviation for the application containing the file e.g. GL, AP, AR</param>
		/// <param name="filename">The base file name e.g. GLGE, APVE, APIN, etc.</param>
		/// <param name="keyNumber">The key number to deactivate.</param>
		void DeactivateKey(string fileType, string filename, int keyNumber);
		/// <summary>
		/// Returns true if the key given is active.
		/// </summary>
		/// <param name="fileType">The four character abbreviation for the application containing the file e.g. GL, AP, AR</param>
		/// <param name="filename">The base file name e.g. GLGE, APVE, APIN, etc.</param>
		/// <param name="keyNumber">The key number in question.</param>
		bool IsKeyActive(string fileType, string filename, int keyNumber);
	}//public interface IDataBridgeKeys
	#endregion IDataBridgeKeys

	//-- IDataBridge
	#region IDataBridge
	public enum LockAction {
		NONE	= 0,
		LOCK	= 1,
		UNLOCK	= 2,
		NoLock = NONE, ReadCurrentPassive = NONE, LockOnScan = LOCK, UnlockAll = UNLOCK,
	}//public enum LockActions

	/// <summary>
	/// Flags combine bitwise, e.g. RLS_ON | CAN_WRITE = 0x0005. NO_OPTIONS is 0 and cannot be
	/// tested with a bitwise AND.
	/// </summary>
	[Flags]
	public enum OpenOptions {
		/// <summary>No options</summary>
		NO_OPTIONS						= 0,
		/// <summary>Turn on Record Locking Security</summary>
		RLS_ON							= 0x0001,
		/// <summary>Opens incompatible and ignores the database's check for users.</summary>
		OPEN_COMPATIBLE					= 0x0002,
		/// <summary>Returns a writable cursor to the table being opened</summary>		
		CAN_WRITE						= 0x0004,
		/// <summary>Turns off the cursor manager's cache coherency control for cursors opened via the Connection.</summary>
		DISABLE_CACHE_COHERENCY_MANAGER	= 0x0008,
		NONE = NO_OPTIONS, Security = RLS_ON, CompatibilityCheck = OPEN_COMPATIBLE, WriteCapability = CAN_WRITE,
		DisableCacheCoherencyManager = DISABLE_CACHE_COHERENCY_MANAGER, NOT_CONNECTION_CACHE_ENABLED = DISABLE_CACHE_COHERENCY_MANAGER,
	}	//public enum OpenOptions

	/// <summary>
	/// The IDataBridge provides base-line 'generic' access to the <b>Accounting</b> Document Store.
	/// </summary>
	public interface IDataBridge {
		//-- Connection Management
		void OpenConnection(string datafolder , string connectiontype, string username , 
			string password , OpenOptions options );
		void CloseConnection();
		IDataBridge GetSystemConnection();
		string DataFolder { get; }

		/// <summary>
		/// Lets callers check a table name before calling the scan or query methods that take one.
		/// </summary>
		bool ValidTableName(string tableName);

		DataTable GetRecordCount(string tableName);
		void GetFieldDefSchema(DataTable table);
		string[] GetTableNames();
		ITSFieldInfo GetFieldObject(string tableName, string fieldName);
		System.Collections.ArrayList GetFields(string tablename);
		string GetTableName(string path, string recordType);

		//-- Methods to actually do work.
		DataTable ExecuteScan(string tablename , string filters,
			System.Collections.Hashtable parameterHash,
			System.Collections.Hashtable tableAliases, 
			System.Collections.Specialized.StringCollection selectFields, 
			System.Collections.Hashtable fieldAliases,
			LockAction action );
		/// <summary>
		/// recordsAffected is an out parameter, so every implementation must assign it on every
		/// return path.
		/// </summary>
		void ExecuteNonQuery(string tablename, string filters, System.Collections.Hashtable parameterHash, System.Collections.Hashtable fields, QueryType queryType, out int recordsAffected);
		void CreateFile(string filename, string dictionaryname, int fileCode);

		ITSTransaction GetTransaction();		
	}//public interface IDataBridge
	#endregion IDataBridge

	//-- IDataBridgeEx
	#region IDataBridgeEx

	public enum QueryType {
		INSERT = 0,
		UPDATE = 1,
		DELETE = 2,
		Insert = INSERT, Update = UPDATE, Delete = DELETE,
	}//public enum QueryType

	#endregion IDataBridgeEx

	#region ITransactional
	/// <summary>
	/// ITransactional exposes the transactional connection of the data bridge.
	/// </summary>
	public interface ITransactional {
		Transactional.IDataConnection Transactional { get; }
	}//public interface ITransactional
	#endregion ITransactional

	#region ITSFieldInfo
	public interface ITSFieldInfo {
		string	Name	{ get; }
		int		FieldNumber { get; }
		Type	DataType { get; }
		string	Description { get; }

		string GetXml();
		void SetXml(string xml);
	}//public interface ITSFieldInfo
	#endregion ITSFieldInfo

	//-- IKeyActivation
	#region IKeyActivation
	public interface IKeyActivation {
		/// <summary>
		/// Activates or deactivates an alternate key within the specified file.
		/// </summary>
		/// <param name="abbr">The four char abbreviation for the source module.</param>
		/// <param name="filename">The filename.</param>
		/// <param name="keyNumber">The key number to activate.</param>
		/// <param name="activate">Boolean indicating whether to activate or deactivate the key.</param>
		void ActivateKey(string abbr, string filename, int keyNumber, bool activate);

		/// <summary>
		/// Returns true of the key specified is active.
		/// </summary>
		/// <param name="abbr">The four char abbreviation for the source module.</param>
		/// <param name="filename">The filename.</param>
		/// <param name="keyNumber">The key in question.</param>
		bool IsKeyActive(string abbr, string filename, int keyNumber);

	}//public interface IKeyActivation
	#endregion IKeyActivation

	#region ITSTransaction
	public interface ITSTransaction {
		bool BeginTransaction();
		bool CommitTransaction();
		bool RollbackTransaction();
	}//public interface ITSTransaction
	#endregion ITSTransaction

	#region ISetConnectionInfo
	/// <summary>
	/// The Guid is the COM identity of this interface. Changing it, or reordering its members,
	/// breaks COM clients already bound to it.
	/// </summary>
	[
	System.Runtime.InteropServices.ComVisible(true), 
	System.Runtime.InteropServices.Guid("3F5AE0CE-C309-4927-9252-547C2C169ED7"), 
	System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), 
	System.Runtime.InteropServices.AutomationProxy(true)
	]
	public interface ISetConnectionInfo {
		/// <summary>
		/// When passwordEncoded is true, the password is already encoded rather than plain text.
		/// </summary>
		void SetAccountingInfo(string dataFolderPath, string userId, string password, bool passwordEncoded);
		void SetSystemInfo(string userId, string password, bool passwordEncoded);
		void SetEstimatingEstimateInfo(string estimatePath, string password, bool passwordEncoded);
		void SetEstimatingDatabaseInfo(string dataPath, string password, bool passwordEncoded);
		void SetSMConnectionInfo(string dataFolderPath);
	}
	#endregion ISetConnectionInfo
}//namespace Sage.Data.CRE
