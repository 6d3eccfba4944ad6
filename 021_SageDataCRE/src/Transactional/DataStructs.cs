/*
 * Defines the record layouts of a data dictionary as plain structs: one for a file definition, one
 * for each header, one for each field and one for each authorization entry, which
 * IVirtualDictionary returns through GetFileDef, GetHeadDef, GetFieldDef and GetAuthDef. Every
 * public field carries a FieldAttribute that pairs a column name with a field number. Within each
 * struct the numbers run from 1 in declaration order. Key=true marks the fields that make up a
 * record's key, and fields numbered from 1001 are flagged Internal.
 */
using System;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE.Transactional {
	//-- Basic Structures
	#region FileDef
	public struct FileDef {
		/// <summary>
		/// FileID is the only key field here, so a file definition is identified by its number
		/// alone; the attribute still binds to FileID even though the summary comment sits between
		/// them.
		/// </summary>
		[Field("FILE_ID"			,1, Key=true )]
		/// <summary>The Database Link Table values - these values are read, but never written.  They are used internally.</summary>
		public int	FileID;
		[Field("FILE_DESCRIPTION"	,2 )]
		public string FileDescription;
		[Field("APP_ABBR"			, 3)]
		public string AppAbbr;
		[Field("APP_VERSION"		, 4)]
		public string AppVersion;
		[Field("FILE_TYPE"			, 5)]
		public char FileType;
		[Field("FILE_CODE"			, 6)]
		public int	FileCode;
		[Field("COUNTRY_CODE"		, 7)]
		public int	CountyCode;
		[Field("LANGUAGE_ID"		, 8)]
		public int	LanguageID;

		/// <summary>
		/// IS_DCT_FILE keeps the plain mapping; only the security and password columns below carry
		/// Ignore.
		/// </summary>
		[Field("IS_DCT_FILE"		, 9)]
		public bool DctFile	;

		//-- Security Flags..
		[Field("SECURITY_ID"		, 10,Ignore=true)]
		public string SecurityID; //surpress configuration generation for this flag
		/// <summary>
		/// Ignore=true only raises the attribute's Ignore flag; PASSWORD keeps field number 11, so
		/// FILENAME still follows as 12.
		/// </summary>
		[Field("PASSWORD"			, 11,Ignore=true)]
		public string Password	; //surpress configuration generation for this flag

		[Field("FILENAME"			, 12)]
		public string	FileName;
		[Field("NUM_HEADERS"		, 13)]
		public int		NumHeaders;
		[Field("NUM_RECORDS"		, 14)]
		public int		NumRecords;
		[Field("NUM_ALT_KEYS"		, 15)]
		public int		NumAltKeys;
		[Field("NUM_FIELDS"			, 16)]
		public int		NumFields;
		[Field("NUM_SECURE_DEFS"	, 17)]
		public int		NumSecureDefs;
		[Field("NUM_AUTH_DEFS"		, 18)]
		public int		NumAuthDefs;
		[Field("AUTH_DEVEL_FLAGS"	, 19)]
		public int		AuthDevelFlags;
		[Field("INTERNAL_VERSION"	, 20)]
		public int		InternalVersion;
	}//public struct FileDef
	#endregion FileDef

	#region HeadDef
	public struct HeadDef {
		/// <summary>
		/// Both FILE_ID and HEADER_ID are marked Key, so a header's key is the pair of them rather
		/// than HEADER_ID alone.
		/// </summary>
		[Field("FILE_ID"		,1, Key=true )]
		public int FileID;
		[Field("HEADER_ID"		,2, Key=true )]
		public int HeaderID;
		[Field("HEADER_DESCRIPTION"		  ,3 )]
		public string HeaderDescription;
		[Field("START_FIELD"		,4 )]
		public int StartField;
		[Field("NUM_FIELDS"			,5 )]
		public int NumFields;
		[Field("AUDIT_TRAIL"		,6 )]
		public bool AuditTrail;
		[Field("NO_REPORT"			,7 )]
		public bool NoReport;
		[Field("ODBC_OPTIONS"		,8 )]
		public int OdbcOptions;
		[Field("DP_OPTIONS"			,9 , Ignore=true)]
		public int DpOptions;

		[Field("COUNTRY_CODE"		,10)]
		public int CountryCode;

		/// <summary>
		/// Here EXTENDED_EDITION_ONLY is marked Ignore, while the FieldDef column of the same name
		/// at number 25 is not.
		/// </summary>
		[Field("EXTENDED_EDITION_ONLY",11, Ignore=true)]
		public bool ExtendedEditionOnly;
		[Field("CUSTOM_HEADER"		  ,12)]
		public bool CustomHeader;
		/// <summary>
		/// Internal=true runs the Internal setter, which forces Key to false; with number 1001 this
		/// field sits apart from the dictionary columns numbered 1 to 12.
		/// </summary>
		[Field("INTERNAL_TABLENAME", 1001,Internal=true)]
		public string tableName;
	}//public struct HeadDef
	#endregion HeadDef

	#region FieldDef
	public struct FieldDef {
		/// <summary>
		/// FieldDef is keyed by FILE_ID and FIELD_ID together, the same pattern as HeadDef.
		/// </summary>
		[Field("FILE_ID"		 ,1, Key=true )] public int FileId			;
		[Field("FIELD_ID"		 ,2, Key=true )] public int FieldId			;
		[Field("FIELD_NAME"			  ,3 )] public string FieldName     ;
		[Field("FIELD_DESCRIPTION"	  ,4 )] public string FieldDescription;
		[Field("CLASS_TYPE"			  ,5 )] public int ClassType		;
		[Field("CLASS_NUM"			  ,6 )] public int ClassNum			;
		[Field("FIELD_TYPE"			  ,7 )] public string FieldType		;//{CDINP,CDPNT,CDPSAL,CDPAY,CFITEM,CFSTR,CFSAVE,CFHEAD,CFERR,CFINS,CFALT};
		[Field("FIELD_LENGTH"		  ,8 )] public int FieldLength		;
		[Field("PRIMARY_KEY_FIELD"	  ,9 )] public bool PrimaryKeyField	;
		[Field("CORRESPONDENCE_CODE"  ,10)] public int CorrespondenceCode;//{0-None,1-UserName,2-Later,3-Street,4-City,5=State,6-ZipCode,7=Country}
		[Field("FORMATTED"			  ,11)] public bool Formatted		;
		[Field("SECTION_NUM"		  ,12)] public int SectionNumber	;
		[Field("MISCELLANEOUS"		  ,13)] public bool Miscellaneous	;
		[Field("PLURAL_DESCRIPTION"	  ,14)] public bool PluralDescription;
		[Field("DESCRIPTION_BREAK"	  ,15)] public int DescriptionBreak	;
		[Field("DEFAULT_WIDTH"		  ,16)] public int DefaultWidth		;
		[Field("MIN_HEAD_WIDTH"		  ,17)] public int MinHeadWidth		;

		//-- Enhanced Editions Only Items...
		[Field("COUNTRY_CODE"		  ,18)] public int CountryCode		;
		[Field("NO_REPORT"			  ,19)] public bool NoReport		;
		[Field("ODBC_OPTIONS"		  ,20)] public int OdbcOptions      ;

		[Field("AUDIT_REQUIRED"		  ,21)] public bool AuditRequired	;
		[Field("NO_DELETE"			  ,22)] public bool NoDelete		;

		[Field("VERIFY"				  ,23)] public bool Verify			;
		[Field("REQUIRED"			  ,24)] public bool Required		;

		[Field("EXTENDED_EDITION_ONLY", 25)] public bool ExtendedEditionOnly;
		[Field("ALPHA_TEXT_TYPE"	  ,26)] public int AlphaTextType	;
		[Field("ALPHA_RIGHT_JUSTIFY"  ,27)] public bool AlphaRightJustify;
		[Field("ALPHA_CAPITALS"		  ,28)] public bool AlphaCapitals   ;
		[Field("ALPHA_SWITCH_NAME"	  ,29)] public bool AlphaSwitchName ;
		[Field("ALPHA_CHOICE"		  ,30)] public bool AlphaChoice     ;
		[Field("ALPHA_OPERATOR_STAMP" ,31)] public bool AlphaOperatorStamp;
	
		[Field("NUMERIC_DECIMAL_PLACES",32)] public int NumericDecimalPlaces  ;
		[Field("NUMERIC_SUPPRESS_PLACES",33)] public int NumericSuppressPlaces ;
		[Field("NUMERIC_SIGNED"		   ,34)] public bool NumericSigned       ;
		[Field("NUMERIC_PERCENT"	   ,35)] public bool NumericPercent      ;
		[Field("NUMERIC_TOTAL"		   ,36)] public bool NumericTotal        ;
		[Field("NUMERIC_COMMAS"		   ,37)] public bool NumericCommas       ;
		[Field("NUMERIC_PRINT_ZERO"	   ,38)] public bool NumericPrintZero    ;
		[Field("NUMERIC_NON_ZERO"	   ,39)] public bool NumericNonZero      ;

		[Field("DATE_MONTH_YEAR"	   ,40)] public bool DateMonthYear      ;
		[Field("DATE_STAMP"			   ,41)] public bool DateStamp      ;

		[Field("TIME_ELAPSED"		   ,42)] public bool TimeElapsed        ;
		[Field("TIME_STAMP"			   ,43)] public bool TimeStamp      ;

		[Field("NUM_ITEMS"			   ,44)] public int NumItems      ;
		[Field("INITIAL_VALUE"		   ,45)] public int InitialValue ;
		[Field("BYTES"				   ,46)] public int Bytes      ;

		[Field("CUSTOM_FIELD"		   ,47)] public bool CustomField      ;
		[Field("ENCRYPTED"			   ,48)] public bool Encrypted      ;
		[Field("SORT_FLAG"			   ,49)] public int SortFlag      ;//{0-Ascii, 1-Numeric, 2-Country}


		/// <summary>
		/// Both internal members are numbered from 1001 and, through the Internal setter, can never
		/// be keys; FileManager is typed object, so any value can be stored in it.
		/// </summary>
		[Field("INTERNAL_IFileManager",1001,Internal=true)] public object FileManager;
		[Field("INTERNAL_DataType"	  ,1002,Internal=true)]	public Type DataType;

	}//public struct FieldDef
	#endregion FieldDef

	#region AuthDef
	public struct AuthDef {
		/// <summary>
		/// AUTH_ID is a key only together with FILE_ID.
		/// </summary>
		[Field("FILE_ID"			,1, Key=true )] public int FileID;
		[Field("AUTH_ID"			,2, Key=true )]	public int AuthID;
		[Field("AUTH_DESCRIPTION"	,3)] public string AuthDescription;

		[Field("RECORD_NUM"			,4)] public int RecordNum;
		[Field("FILE_CODE"			,5)] public int FileCode;
		[Field("AUTH_TYPE"			,6)] public int AuthType;
		[Field("SEC_FILE_ABBR"		,7)] public string SecFileAbbr;
		[Field("SEC_NUM"			,8)]	public int SecNum;
		[Field("NUM_FIELDS"			,9)] public int NumFields;
		/// <summary>
		/// Ten fixed FIELD_NUM columns, numbered 10 to 19, sit beside NUM_FIELDS at 9, so the
		/// struct has room for no more than ten field numbers per entry.
		/// </summary>
		[Field("FIELD_NUM_1"		,10)] public int FieldNum1;
		[Field("FIELD_NUM_2"		,11)]	public int FieldNum2;
		[Field("FIELD_NUM_3"		,12)]	public int FieldNum3;
		[Field("FIELD_NUM_4"		,13)]	public int FieldNum4;
		[Field("FIELD_NUM_5"		,14)]	public int FieldNum5;
		[Field("FIELD_NUM_6"		,15)]	public int FieldNum6;
		[Field("FIELD_NUM_7"		,16)]	public int FieldNum7;
		[Field("FIELD_NUM_8"		,17)]	public int FieldNum8;
		[Field("FIELD_NUM_9"		,18)]	public int FieldNum9;
		[Field("FIELD_NUM_10"		,19)]	public int FieldNum10;
		/// <summary>
		/// MULTIPLE_AUTH_ROWS and PASS_AUTH_ALL_ROWS close the layout, with 21 as the highest
		/// number among AuthDef's fields.
		/// </summary>
		[Field("MULTIPLE_AUTH_ROWS"	,20)]	public bool MultipleAuthRows;
		[Field("PASS_AUTH_ALL_ROWS"	,21)]	public bool PassAuthAllRows;
	}//public struct AuthDef
	#endregion AuthDef
}//namespace Sage.Data.CRE.Transactional
