/*
 * Dictionary definition structs, the transaction enums and the record interface of the
 * transactional data layer. Each struct field carries a [Field] attribute giving its column name
 * and position. DictionaryBase fills a struct from a dictionary-table row by those column names
 * and turns a struct back into a row. XioDictionaryFile.Create derives the table from the struct's
 * type name (RecordDef goes to RECORD_DEFS). Renaming a struct or a column name therefore changes
 * which table or column it maps to.
 */
using System;
using System.Collections;

namespace Sage.Data.CRE.Transactional {
	#region RecordDef
	/// <summary>
	/// ReadControl reads a record type's fields as the NumFields consecutive field numbers starting
	/// at StartField, so StartField 10 with NumFields 4 gives fields 10 to 13; the first
	/// NumKeyFields of them become the DataTable's primary key.
	/// </summary>
	public struct RecordDef {
		[Field("FILE_ID"			,1, Key=true )]
		public int FileID;
		[Field("RECORD_ID"			,2, Key=true )]
		public int RecordID;
		[Field("RECORD_DESCRIPTION"	,3 )]
		public string RecordDescription;
		[Field("START_FIELD"		,4 )]
		public int StartField;
		[Field("NUM_FIELDS"			,5 )]
		public int NumFields;
		/// <summary>
		/// The leading NumKeyFields fields of the record make its primary key.
		/// </summary>
		[Field("NUM_KEY_FIELDS"		,6 )]
		public int NumKeyFields;
	}//public struct RecordDef
	#endregion RecordDef

	#region KeyDef
	/// <summary>
	/// Row writes all fifteen FieldNum slots into the dictionary row, so slots a key does not use
	/// go in as 0.
	/// </summary>
	public struct KeyDef {
		[Field("FILE_ID"		,1, Key=true )]
		public int FileID;
		[Field("KEY_ID"			,2, Key=true )]
		public int KeyID;
		[Field("KEY_DESCRIPTION",3 )]
		public string KeyDescription;
		[Field("RECORD_NUM"		,4 )]
		public int RecordNum;
		[Field("NUM_FIELDS"		,5 )]
		public int NumFields;
		[Field("FIELD_NUM_1" ,6 )] public int FieldNum1;
		[Field("FIELD_NUM_2" ,7 )] public int FieldNum2;
		[Field("FIELD_NUM_3" ,8 )] public int FieldNum3;
		[Field("FIELD_NUM_4" ,9 )] public int FieldNum4;
		[Field("FIELD_NUM_5" ,10)] public int FieldNum5;
		[Field("FIELD_NUM_6" ,11)] public int FieldNum6;
		[Field("FIELD_NUM_7" ,12)] public int FieldNum7;
		[Field("FIELD_NUM_8" ,13)] public int FieldNum8;
		[Field("FIELD_NUM_9" ,14)] public int FieldNum9;
		[Field("FIELD_NUM_10",15)] public int FieldNum10;
		[Field("FIELD_NUM_11",16)] public int FieldNum11;
		[Field("FIELD_NUM_12",17)] public int FieldNum12;
		[Field("FIELD_NUM_13",18)] public int FieldNum13;
		[Field("FIELD_NUM_14",19)] public int FieldNum14;
		[Field("FIELD_NUM_15",20)] public int FieldNum15;
	}//public struct KeyDef
	#endregion KeyDef

	#region ItemAlpha, SecureDef
	/// <summary>
	/// One pick-list entry of a field. DataSchemaBuilder copies these rows by position, so the
	/// order FileId, FieldId, Id, Abbreviation, Description is fixed.
	/// </summary>
	public struct ItemAlpha {
		[Field("FILE_ID"		,1, Key=true )]
		public int FileID;
		[Field("FIELD_ID"		,2, Key=true )]
		public int FieldID;
		[Field("ID"				,3, Key=true )]
		public int ID;
		[Field("ABBREVIATION"	,4 )]
		public string Abbreviation;
		[Field("DESCRIPTION"	,5 )]
		public string Description;
	}//public struct ItemAlpha

	public struct SecureDef {
		[Field("FILE_ID"		,1, Key=true )]
		public int FileID;
		[Field("SECURE_ID"		,2, Key=true )]
		public int SecureID;
	}//public struct SecureDef
	#endregion ItemAlpha, SecureDef

	#region Enums
	/// <summary>
	/// Explicit has the same value as tmOpen, so a comparison with either name matches the same
	/// mode.
	/// </summary>
	public enum TransactionMode { tmUninitialized, tmClosed, tmOpen, tmCommitted, tmRolledBack, Explicit = tmOpen }
	public enum NameMode { Consecutive }
	public enum StringCompareOperator { CASE_SENSITIVE, CASE_INSENSITIVE }
	#endregion Enums

	#region IVirtualRecord
	public interface IVirtualRecord : IVirtualBaseRecord {
		IVirtualDictionary Dictionary { get; }
		int RecordNum { get; }
		int NumRecords { get; }

		/// <summary>
		/// ReadControl passes dictionary field numbers here (StartField + i), not positions within
		/// the record.
		/// </summary>
		object GetField(int fieldNum);
		void PutField(int fieldNum, object val);
		void Clear();

		/// <summary>
		/// ReadControl walks every row of a record type with FetchFirst and then FetchNext on key
		/// 0, without locking, and stops at the first false.
		/// </summary>
		bool FetchNext(int keyNum, bool doLock);
		bool FetchPrevious(int keyNum, bool doLock);
		bool FetchCurrent(int keyNum, bool doLock);
		bool FetchFirst(int keyNum, bool doLock);
		bool FetchLast(int keyNum, bool doLock);
		bool FetchEQ(int keyNum, bool doLock);
		bool FetchGE(int keyNum, bool doLock);
		bool FetchGT(int keyNum, bool doLock);
		bool FetchDefaults();

		void Insert();
		void Update();
		void Delete();
		bool LockRecord();
		bool UnlockAllRecords();
		void EnableRLS(ArrayList listOfFileAndAuthNumbers);
		void DisableRLS(ArrayList listOfFileAndAuthNumbers);
	}//public interface IVirtualRecord
	#endregion IVirtualRecord
}//namespace Sage.Data.CRE.Transactional
