using System;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;

namespace Sage.Data.CRE.Transactional {
	#region Data Virtual Data Folder, File, and Dictionary
	//-- IVirtualDataFolder
	#region IVirtualDataFolder
	public interface IVirtualDataFolder {
		/// <summary>
		/// Gets the Folder handle for this IDataBridge instance.
		/// </summary>
		IntPtr Handle { get; }

		/// <summary>
		/// Refresh, key activation and the description helpers all act through the folder Handle.
		/// </summary>
		void Refresh();
		void Close();

		string StandardDescription(string desc);
		string CustomDescription	(string desc);

		/// <summary>
		/// Activates or deactivates an alternate key within the specified file.
		/// </summary>
		/// <param name="abbr">The four character abbreviation for the application containing the file e.g. GL, AP, AR</param>
		/// <param name="filename">The base file name e.g. GLGE, APVE, APIN, etc.</param>
		/// <param name="keyNumber">The key number to activate.</param>
		/// <param name="activate">Boolean indicating whether to activate or deactivate the key.</param>
		void ActivateKey(string abbr , string filename , int keyNumber, bool activate );
		/// <summary>
		/// Returns true if the key given is active.
		/// </summary>
		/// <param name="abbr">The four character abbreviation for the application containing the file e.g. GL, AP, AR</param>
		/// <param name="filename">The base file name e.g. GLGE, APVE, APIN, etc.</param>
		/// <param name="keyNumber">The key number in question.</param>
		bool IsKeyActive(string abbr, string filename, int keyNumber);

	}//public interface IVirtualDataFolder
	#endregion IVirtualDataFolder

	//-- IVirtualDictionaryFile
	#region IVirtualDictionaryFile
	public interface IVirtualDictionaryFile {
		string FileName { get; }
		CursorMode Mode { get; }
		int FileNum { get; }
		IVirtualDictionary Dictionary { get; }

		void Open(string filename,CursorMode mode);
		void Close();
	}//public interface IVirtualDictionaryFile
	#endregion IVirtualDictionaryFile

	//-- IVirtualData
	#region IVirtualData
	public interface IVirtualData {
		IVirtualHeader GetHeader(int num);
		IVirtualRecord GetRecord(int num);
	}//public interface IVirtualData
	#endregion IVirtualData

	//-- IVirtualDataFile
	#region IVirtualDataFile
	public interface IVirtualDataFile : IVirtualDictionaryFile {
		int				TransactionGroup {get;}
		IVirtualData	Data			 {get;}

		void Create(string filename,
			string dictname,
			int languageID,
			int fileCode,
			int transactionGroup,
			CursorMode mode);
		void Open(string filename,
			int tranGroup,
			CursorMode mode,
			bool open_incompatible);

		/// <summary>
		/// The int return is a status code from the store, not a boolean. The answer to IsKeyActive
		/// comes back through result.
		/// </summary>
		int ActivateKey(int keyNumber, bool activate);
		int IsKeyActive(int keynumber, out bool result);
	}//public interface IVirtualDataFile
	#endregion IVirtualDataFile

	//-- IVirtualDictionary
	#region IVirtualDictionary
	public interface IVirtualDictionary {
		FileDef		GetFileDef();
		HeadDef		GetHeadDef	(int num);
		RecordDef	GetRecordDef(int num);
		KeyDef		GetKeyDef	(int num);
		FieldDef	GetFieldDef (int num);
		ItemAlpha	GetItemAlpha(int fieldNum , int num);
		SecureDef	GetSecureDef(int num);
		AuthDef		GetAuthDef	(int num);

		bool IsValidFieldName(string name);
		int GetFieldNum(string name);
		string GetFieldName(int num);
		Type GetFieldType(int num);
	}//public interface IVirtualDictionary
	#endregion IVirtualDictionary

	#endregion Virtual Data Folder, File, and Dictionary

	#region Data Cursor and Record Buffer
	//-- IDataCursor - Contravent IDisposable so that we can close the cursor automatically.
	#region IDataCursor
	public interface IDataCursor : IDisposable	{
		IDataConnection			Connection  { get; }
		IDataRecordBuffer		RecordBuffer{ get; }
		IDataIndexSchema		IndexSchema { get; }

		/// <summary>
		/// Setting Index selects which index (see StandardConsts.Indexes) is used for the fetch
		/// operations.
		/// </summary>
		int						Index { get; set; }
		CursorState				State { get; }
		int						RecordCount { get; }
		void Close();//Close the cursor...
		event EventHandler		Closed;

		bool FetchNext();
		bool FetchPrevious();
		bool FetchCurrent();
		bool FetchFirst();
		bool FetchLast();
		/// <summary>
		/// The Fetch methods return false when no record qualifies, rather than throwing.
		/// </summary>
		bool FetchEQ();
	}//public interface IDataCursor
	#endregion IDataCursor

	//-- IDataCursorEx
	#region IDataCursorEx
	/// <summary>
	/// IDataCursorEx provides additional fetch operations and record counting
	/// for a given table through a cursor pre-selected view of the table.
	/// </summary>
	public interface IDataCursorEx {
		bool FetchGE();
		bool FetchGT();
		bool FetchDefaults();
		int  FetchCount();
	}	//public interface IDataCursorEx
	#endregion IDataCursorEx

	//-- IDataRecordBuffer
	#region IDataRecordBuffer
	public interface IDataRecordBuffer {
		IDataFieldSchema FieldSchema {get;}

		/// <summary>
		/// Fields can be addressed by number or by name. The name must be valid in FieldSchema.
		/// </summary>
		object this[int num]  { get; set;}
		object this[string name] { get; set;}

		void Clear();
		/// <summary>
		/// Returns the number of values copied, which may be fewer than the length of the array.
		/// </summary>
		int GetValues(object[] values);
		int PutValues(object[] values);

		bool	GetBoolean(int num);
		void	PutBoolean(int num, bool b);

		byte	GetByte(int num);
		void    PutByte(int num, byte by);

		//not CLS compliant...
		sbyte	GetSByte(int num);
		void    PutSByte(int num, sbyte by);


		/// <summary>
		/// Same chunked-read pattern as IDataRecord.GetBytes: the return value is the count of
		/// bytes transferred, starting at fieldOffset within the field.
		/// </summary>
		long GetBytes(int num, 
			long fieldOffset, 
			byte[] buffer, 
			int bufferOffset, 
			int length);

		long PutBytes(int num, 
			long fieldOffset, 
			byte[] buffer, 
			int bufferOffset, 
			int length);

		char	GetChar(int num);
		void	PutChar(int num, char ch);

		long GetChars(int num, 
			long fieldOffset, 
			char[] buffer, 
			int bufferOffset, 
			int length);    
		
		long PutChars(int num, 
			long fieldOffset, 
			char[] buffer, 
			int bufferOffset, 
			int length);    

		DateTime	GetDateTime(int num);
		void		PutDateTime(int num, DateTime dt);

		decimal		GetDecimal(int num);
		void		PutDecimal(int num, decimal dec);

		double		GetDouble(int num);
		void		PutDouble(int num, double dbl);

		float		GetFloat(int num);
		void		PutFloat(int num, float fl);

		Guid		GetGuid(int num);
		void		PutGuid(int num, Guid guid);

		//-- not CLS compliant
		UInt16		GetUInt16(int num);
		void		PutUInt16(int num, UInt16 by);
		
		//-- not CLS compliant
		UInt32		GetUInt32(int num);
		void		PutUInt32(int num, UInt32 by);

		Int16		GetInt16(int num);
		void		PutInt16(int num, Int16 n);

		Int32		GetInt32(int num);
		void		PutInt32(int num, Int32 n);

		Int64		GetInt64(int num);
		void		PutInt64(int num, Int64 n);

		String		GetString(int num);
		void		PutString(int num, String s);
	}//public interface IDataRecordBuffer
	#endregion IDataRecordBuffer

	#region IDataRecordSecurity
	public interface IDataRecordSecurity {
		/// <summary>
		/// The list holds file and authorization numbers, in the sense of the AuthDef FileID and
		/// AuthID fields.
		/// </summary>
		void EnableRLS(ArrayList listOfFileAndAuthNumbers );
		void DisableRLS(ArrayList listOfFileAndAuthNumbers );
	}
	#endregion IDataRecordSecurity
	#endregion Data Cursor and Record Buffer

	#region Data Connection
	//-- IDataConnection
	#region IDataConnection
	public interface IDataConnection : IDisposable {
		event ConnectionRefreshedHandler ConnectionRefreshed;

		//-- Connection Management
		string		DatabaseQualifier	{set;get;}
		NameMode	NamingMode			{set;get;}
		string		UserID				{set;get;}
		string		Password			{set;get;}
		ConnectState State				{get;}
		IDataSchema Schema				{get;}

		void Open();
		void Close();

		int				TransactionGroup { get; }
		IDataTransaction CurrentTransaction { get; }

		//-- Creating Cursors
		IDataCursor CreateCursor (string name);
		IDataFormat CreateFormatter();

		IDataCursor CreateCursor	 (string name, 
			CursorMode mode, 
			bool open_incompatible);

		void CreateFile( string fileName ,string dictionaryName , int fileCode );
		//-- Transactions
		IDataTransaction BeginTransaction();		
	}//public interface IDataConnection
	#endregion IDataConnection

	#region IDataFilter
	public interface IDataFilter {
		/// <summary>
		/// pushDown decides whether the filter list is handed down to the store or applied above
		/// it.
		/// </summary>
		void SetFilter(ArrayList filterList, bool pushDown);
		void ClearFilter();
	}//public interface IDataFilter
	#endregion IDataFilter

	#region IDataFormat
	public interface IDataFormat	{
		String FormatField(int fieldcode, int sectionnumber, string data);
		String UnformatField(int fieldcode, int sectionnumber, string data);
		String GetSection(int fieldcode, int sectionnumber, int section, string data);
		/// <summary>
		/// Returns Int16, where IDataBridgeFormatting.GetSectionCount returns int, so the value is
		/// widened when passed up.
		/// </summary>
		Int16 GetNumSections(int fieldcode);
	}
	#endregion IDataFormat

	#region IDataRecordLock
	public interface IDataRecordLock {
		void LockRecord();
		void UnlockAllRecords();

		event EventHandler Locked;
		event EventHandler Unlocked;
	}//public interface IDataRecordLock
	#endregion IDataRecordLock

	#region IDataSchema
	public interface IDataSchema {
		IDataConnection Connection {get;}

		void Refresh();
		IDataCursor Tables();
	}//public interface IDataSchema
	#endregion IDataSchema

	//-- IDataTransaction
	#region IDataTransaction
	public interface IDataTransaction {
		IDataConnection	Connection { get; }
		TransactionMode Mode	   { get; }

		void	Commit();
		void	Rollback();
	}//public interface IDataTransaction
	#endregion IDataTransaction

	#endregion Data Connection

	#region IDataChange
	public interface IDataChange {
		/// <summary>
		/// Begin an insert operation.
		/// </summary>
		void Insert();

		/// <summary>
		/// Begin an update operation.  Fetch the current value from the database
		/// </summary>
		void Update();

		/// <summary>
		/// Prepare to delete the current record.  Fetch the most recent copy from disk.
		/// </summary>
		void Delete();
	}//public interface IDataChange
	#endregion IDataChange

	#region IDataFieldSchema, IDataFieldSchemaEx, IDataIndexSchema
	public interface IDataFieldSchema {
		int   FieldCount { get; }
		string GetFieldName(int num);
		string GetFieldDescription(int num);
		int   GetFieldNum(string name);
		/// <summary>
		/// Ordinal means position in the schema, not field number. The two differ, as
		/// FieldAttribute numbers show.
		/// </summary>
		int   GetFieldNumByOrdinal(int ord);
		Type  GetFieldType(int num);
		bool  IsValidFieldName(string name);
	}//public interface IDataFieldSchema

	public interface IDataFieldSchemaEx {
		FieldDef GetFieldDef(int num);
	}//public interface IDataFieldSchemaEx

	public interface IDataIndexSchema {
		int    IndexCount { get; }
		int    GetIndexNumByOrdinal(int ord);
		string GetIndexName(int num);
		int    GetIndexNum(string name);
		string[] GetIndexFieldNames(int num);
		int[]    GetIndexFieldNumbers(int num);
	}//public interface IDataIndexSchema

	#endregion IDataFieldSchema, IDataFieldSchemaEx, IDataIndexSchema

	#region IVirtualBaseRecord, IVirtualHeader
	public interface IVirtualBaseRecord {
		void SetFilter(ArrayList filters, bool pushDown);
		void ClearFilter();
	}//public inteface IVirtualBaseRecord

	public interface IVirtualHeader : IVirtualBaseRecord	{
		int             HeaderNum		{ get; }
		IVirtualDictionary Dictionary	{ get; }

		/// <summary>
		/// doLock asks for the record to be locked. ReleaseCurrent is the matching call that
		/// releases it.
		/// </summary>
		bool FetchCurrent(bool doLock);
		void ReleaseCurrent();

		void Update();
		
		object GetField(int fieldNum);
		void   PutField(int fieldNum, object val);
	}//public interface IVirtualHeader
	#endregion IVirtualBaseRecord, IVirtualHeader
}//namespace Sage.Data.CRE.Transactional
