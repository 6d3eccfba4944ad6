/*
 * Carries the metadata of one database field, loaded from one schema row returned by the stored
 * procedures MetaDataTable calls. The constructor fills it by reflection: each column name is
 * matched to a public property of the same name, and the row's value is written through that
 * property's setter. Before that, it checks that the column count equals the property count less
 * the indexer. The string indexer treats ListData as a pick list, searching its first table by
 * abbreviation and wrapping the first hit in a new AlphaListItem. Callers read it through
 * IDataField, which exposes getters only.
 */
using System;
using System.Data;
using System.Reflection;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Derives from MarshalByRefObject, so a caller in another application domain gets a proxy to
	/// this instance rather than a copy.
	/// </summary>
	internal class DataField : MarshalByRefObject, Sage.Data.CRE.IDataField
	{
		#region Constructor

		/// <summary>
		/// Throws DataException before setting anything when the counts differ; when the counts
		/// match, a property whose name matches no column keeps its default (false, 0 or null).
		/// </summary>
		public DataField(DataRow row)
		{
			int numProperties=this.GetType().GetProperties().Length;

			numProperties--;//remove the indexer for Abbreviation.
		
			// Adding or removing a public property here, or a column in the schema procedures,
			// breaks every load until both sides match again; e.g. a row with one extra column
			// throws even if every other name matches.
			if(numProperties!=row.Table.Columns.Count)
			{
				throw new DataException(String.Format("Column Count Mismatch.  Expected {0}, but there are {1} columns.", numProperties, row.Table.Columns.Count));
			}

			// Columns are processed in table order, and since DataTable column names are unique,
			// each property is written at most once.
			foreach (DataColumn column in row.Table.Columns)
			{
				// GetProperty matches the name case-sensitively and returns null for an unmatched
				// column, which is then skipped without any error.
				PropertyInfo pi=this.GetType().GetProperty(column.ColumnName);

				if(pi!=null)
				{
					// A DbType property needs the value unboxed as DbType first; a DBNull in that
					// column makes the cast throw InvalidCastException.
					if(pi.PropertyType==typeof(DbType))
					{
						pi.SetValue(this, (System.Data.DbType)row[column], null);
					}
					else
					{
						// SetValue throws ArgumentException when the stored object does not fit
						// the property type, for example DBNull in a bool or int column.
						pi.SetValue(this, row[column], null);
					}
				}
			}
		}

		#endregion

		#region Properties

		/// <summary>
		/// Returns a new AlphaListItem on each call, so changes to the result do not reach
		/// ListData; null means there is no table or no matching row.
		/// </summary>
		public AlphaListItem this[string Abbr]
		{
			get
			{
				AlphaListItem listItem=null;

				// An empty DataSet yields null rather than an error; only Tables[0] is ever
				// searched.
				if(ListData.Tables.Count>0)
				{
					// Single quotes are doubled so the value stays one string literal in the
					// filter expression, e.g. A'B becomes Abbreviation='A''B'; a null Abbr
					// searches for an empty abbreviation.
					string escaped=(Abbr==null ? "" : Abbr.Replace("'", "''"));
					DataRow[] rows=ListData.Tables[0].Select(String.Format("Abbreviation='{0}'", escaped));

					// With duplicate abbreviations, only the first row returned by Select is used.
					if(rows.Length>0)
					{
						// AlphaListItem reads Id, Abbreviation and Description from the row, so a
						// list table lacking any of them throws here.
						listItem=new AlphaListItem(rows[0]);
					}
				}

				return listItem;
			}
		}

		#endregion

		#region IDataField Members

		/// <summary>
		/// Each property from here on is a plain get/set over its protected field, and each name
		/// doubles as the schema column the constructor looks for. Renaming one without renaming
		/// the column leaves it at its default with no error.
		/// </summary>
		public bool AllowDBNull
		{
			get
			{
				return _AllowDBNull;
			}
			set
			{
				_AllowDBNull=value;
			}
		}

		public bool AlphaCapitals
		{
			get
			{
				return _AlphaCapitals;
			}
			set
			{
				_AlphaCapitals=value;
			}
		}

		public bool AlphaChoice
		{
			get
			{
				return _AlphaChoice;
			}
			set
			{
				_AlphaChoice=value;
			}
		}

		public bool AlphaOperatorStamp
		{
			get
			{
				return _AlphaOperatorStamp;
			}
			set
			{
				_AlphaOperatorStamp=value;
			}
		}

		public bool AlphaRightJustify
		{
			get
			{
				return _AlphaRightJustify;
			}
			set
			{
				_AlphaRightJustify=value;
			}
		}

		public bool AlphaSwitchName
		{
			get
			{
				return _AlphaSwitchName;
			}
			set
			{
				_AlphaSwitchName=value;
			}
		}

		public int AlphaTextType
		{
			get
			{
				return _AlphaTextType;
			}
			set
			{
				_AlphaTextType=value;
			}
		}

		public bool AuditRequired
		{
			get
			{
				return _AuditRequired;
			}
			set
			{
				_AuditRequired=value;
			}
		}

		public string BaseCatalogName
		{
			get
			{
				return _BaseCatalogName;
			}
			set
			{
				_BaseCatalogName=value;
			}
		}

		public string BaseColumnName
		{
			get
			{
				return _BaseColumnName;
			}
			set
			{
				_BaseColumnName=value;
			}
		}

		public string BaseSchemaName
		{
			get
			{
				return _BaseSchemaName;
			}
			set
			{
				_BaseSchemaName=value;
			}
		}

		public string BaseTableName
		{
			get
			{
				return _BaseTableName;
			}
			set
			{
				_BaseTableName=value;
			}
		}

		public int Bytes
		{
			get
			{
				return _Bytes;
			}
			set
			{
				_Bytes=value;
			}
		}

		public int ClassType
		{
			get
			{
				return _ClassType;
			}
			set
			{
				_ClassType=value;
			}
		}

		public int ClassNum
		{
			get
			{
				return _ClassNum;
			}
			set
			{
				_ClassNum=value;
			}
		}

		public string ColumnName
		{
			get
			{
				return _ColumnName;
			}
			set
			{
				_ColumnName=value;
			}
		}

		public string ColumnDescription
		{
			get
			{
				return _ColumnDescription;
			}
			set
			{
				_ColumnDescription=value;
			}
		}

		public int ColumnOrdinal
		{
			get
			{
				return _ColumnOrdinal;
			}
			set
			{
				_ColumnOrdinal=value;
			}
		}

		public int ColumnSize
		{
			get
			{
				return _ColumnSize;
			}
			set
			{
				_ColumnSize=value;
			}
		}

		public int CorrespondenceCode
		{
			get
			{
				return _CorrespondenceCode;
			}
			set
			{
				_CorrespondenceCode=value;
			}
		}

		public int CountryCode
		{
			get
			{
				return _CountryCode;
			}
			set
			{
				_CountryCode=value;
			}
		}

		public bool CustomField
		{
			get
			{
				return _CustomField;
			}
			set
			{
				_CustomField=value;
			}
		}

		/// <summary>
		/// Loaded from a column that must hold a System.Type object; any other value makes the
		/// constructor's SetValue throw.
		/// </summary>
		public Type DataType
		{
			get
			{
				return _DataType;
			}
			set
			{
				_DataType=value;
			}
		}

		public bool DateMonthYear
		{
			get
			{
				return _DateMonthYear;
			}
			set
			{
				_DateMonthYear=value;
			}
		}

		public bool DateStamp
		{
			get
			{
				return _DateStamp;
			}
			set
			{
				_DateStamp=value;
			}
		}

		public int DefaultWidth
		{
			get
			{
				return _DefaultWidth;
			}
			set
			{
				_DefaultWidth=value;
			}
		}

		public int DescriptionBreak
		{
			get
			{
				return _DescriptionBreak;
			}
			set
			{
				_DescriptionBreak=value;
			}
		}

		public bool Encrypted
		{
			get
			{
				return _Encrypted;
			}
			set
			{
				_Encrypted=value;
			}
		}

		public bool ExtendedEditionOnly
		{
			get
			{
				return _ExtendedEditionOnly;
			}
			set
			{
				_ExtendedEditionOnly=value;
			}
		}

		public string FieldName
		{
			get
			{
				return _FieldName;
			}
			set
			{
				_FieldName=value;
			}
		}

		public string FieldDescription
		{
			get
			{
				return _FieldDescription;
			}
			set
			{
				_FieldDescription=value;
			}
		}

		public int FieldLength
		{
			get
			{
				return _FieldLength;
			}
			set
			{
				_FieldLength=value;
			}
		}

		public bool PrimaryKeyField
		{
			get
			{
				return _PrimaryKeyField;
			}
			set
			{
				_PrimaryKeyField=value;
			}
		}

		public bool Formatted
		{
			get
			{
				return _Formatted;
			}
			set
			{
				_Formatted=value;
			}
		}

		public int InitialValue
		{
			get
			{
				return _InitialValue;
			}
			set
			{
				_InitialValue=value;
			}
		}

		public bool IsAutoIncrement
		{
			get
			{
				return _IsAutoIncrement;
			}
			set
			{
				_IsAutoIncrement=value;
			}
		}

		public bool IsKeyColumn
		{
			get
			{
				return _IsKeyColumn;
			}
			set
			{
				_IsKeyColumn=value;
			}
		}

		public bool IsLong
		{
			get
			{
				return _IsLong;
			}
			set
			{
				_IsLong=value;
			}
		}

		public bool IsReadOnly
		{
			get
			{
				return _IsReadOnly;
			}
			set
			{
				_IsReadOnly=value;
			}
		}

		public bool IsRowVersion
		{
			get
			{
				return _IsRowVersion;
			}
			set
			{
				_IsRowVersion=value;
			}
		}

		public bool IsUnique
		{
			get
			{
				return _IsUnique;
			}
			set
			{
				_IsUnique=value;
			}
		}

		/// <summary>
		/// Filled from a column named ListData like any other property; the indexer above reads
		/// only its first table.
		/// </summary>
		public DataSet ListData
		{
			get
			{
				return _ListData;
			}
			set
			{
				_ListData=value;
			}
		}

		public int MinHeadWidth
		{
			get
			{
				return _MinHeadWidth;
			}
			set
			{
				_MinHeadWidth=value;
			}
		}

		public bool Miscellaneous
		{
			get
			{
				return _Miscellaneous;
			}
			set
			{
				_Miscellaneous=value;
			}
		}

		public string FieldType
		{
			get
			{
				return _FieldType;
			}
			set
			{
				_FieldType=value;
			}
		}

		public bool NoDelete
		{
			get
			{
				return _NoDelete;
			}
			set
			{
				_NoDelete=value;
			}
		}

		public bool NoReport
		{
			get
			{
				return _NoReport;
			}
			set
			{
				_NoReport=value;
			}
		}

		public bool NumericCommas
		{
			get
			{
				return _NumericCommas;
			}
			set
			{
				_NumericCommas=value;
			}
		}

		public int NumericDecimalPlaces
		{
			get
			{
				return _NumericDecimalPlaces;
			}
			set
			{
				_NumericDecimalPlaces=value;
			}
		}

		public bool NumericNonZero
		{
			get
			{
				return _NumericNonZero;
			}
			set
			{
				_NumericNonZero=value;
			}
		}

		public bool NumericPercent
		{
			get
			{
				return _NumericPercent;
			}
			set
			{
				_NumericPercent=value;
			}
		}

		public int NumericPrecision
		{
			get
			{
				return _NumericPrecision;
			}
			set
			{
				_NumericPrecision=value;
			}
		}

		public bool NumericPrintZero
		{
			get
			{
				return _NumericPrintZero;
			}
			set
			{
				_NumericPrintZero=value;
			}
		}

		public int NumericScale
		{
			get
			{
				return _NumericScale;
			}
			set
			{
				_NumericScale=value;
			}
		}

		public bool NumericSigned
		{
			get
			{
				return _NumericSigned;
			}
			set
			{
				_NumericSigned=value;
			}
		}

		public int NumericSuppressPlaces
		{
			get
			{
				return _NumericSuppressPlaces;
			}
			set
			{
				_NumericSuppressPlaces=value;
			}
		}

		public bool NumericTotal
		{
			get
			{
				return _NumericTotal;
			}
			set
			{
				_NumericTotal=value;
			}
		}

		public int NumItems
		{
			get
			{
				return _NumItems;
			}
			set
			{
				_NumItems=value;
			}
		}

		public bool PluralDescription
		{
			get
			{
				return _PluralDescription;
			}
			set
			{
				_PluralDescription=value;
			}
		}

		public int OdbcOptions
		{
			get
			{
				return _OdbcOptions;
			}
			set
			{
				_OdbcOptions=value;
			}
		}

		/// <summary>
		/// This is the only property type the constructor special-cases, unboxing the column value
		/// as DbType before setting it.
		/// </summary>
		public DbType ProviderType
		{
			get
			{
				return _ProviderType;
			}
			set
			{
				_ProviderType=value;
			}
		}

		public bool Required
		{
			get
			{
				return _Required;
			}
			set
			{
				_Required=value;
			}
		}

		public int SectionNumber
		{
			get
			{
				return _SectionNumber;
			}
			set
			{
				_SectionNumber=value;
			}
		}

		public int SortFlag
		{
			get
			{
				return _SortFlag;
			}
			set
			{
				_SortFlag=value;
			}
		}

		public int FieldId
		{
			get
			{
				return _FieldId;
			}
			set
			{
				_FieldId=value;
			}
		}

		public int FileId
		{
			get
			{
				return _FileId;
			}
			set
			{
				_FileId=value;
			}
		}

		public bool TimeElapsed
		{
			get
			{
				return _TimeElapsed;
			}
			set
			{
				_TimeElapsed=value;
			}
		}

		public bool TimeStamp
		{
			get
			{
				return _TimeStamp;
			}
			set
			{
				_TimeStamp=value;
			}
		}
		
		public bool Verify
		{
			get
			{
				return _Verify;
			}
			set
			{
				_Verify=value;
			}
		}
		#endregion

		/// <summary>
		/// Backing fields are protected and assigned only through the properties, so the
		/// constructor's reflection never touches them directly.
		/// </summary>
		protected bool _AllowDBNull;
		protected bool _AlphaCapitals;
		protected bool _AlphaChoice;
		protected bool _AlphaOperatorStamp;
		protected bool _AlphaRightJustify;
		protected bool _AlphaSwitchName;
		protected int _AlphaTextType;
		protected bool _AuditRequired;
		protected string _BaseCatalogName;
		protected string _BaseColumnName;
		protected string _BaseSchemaName;
		protected string _BaseTableName;
		protected int _Bytes;
		protected string _ColumnName;
		protected string _ColumnDescription;
		protected int _ColumnOrdinal;
		protected int _ColumnSize;
		protected int _CorrespondenceCode;
		protected int _CountryCode;
		protected bool _CustomField;
		protected Type _DataType;
		protected bool _DateMonthYear;
		protected bool _DateStamp;
		protected int _DefaultWidth;
		protected int _DescriptionBreak;
		protected bool _Encrypted;
		protected bool _ExtendedEditionOnly;
		protected string _FieldName;
		protected string _FieldDescription;
		protected int _FieldLength;
		protected bool _Formatted;
		protected int _OdbcOptions;
		protected int _ClassType;
		protected int _ClassNum;
		protected bool _PrimaryKeyField;
		protected int _InitialValue;
		protected bool _IsAutoIncrement;
		protected bool _IsKeyColumn;
		protected bool _IsLong;
		protected bool _IsReadOnly;
		protected bool _IsRowVersion;
		protected bool _IsUnique;
		/// <summary>
		/// Holds the pick-list DataSet for this field; it stays null until the constructor or the
		/// setter assigns it.
		/// </summary>
		protected DataSet _ListData;
		protected int _MinHeadWidth;
		protected bool _Miscellaneous;
		protected string _FieldType;
		protected bool _NoDelete;
		protected bool _NoReport;
		protected bool _NumericCommas;
		protected int _NumericDecimalPlaces;
		protected bool _NumericNonZero;
		protected bool _NumericPercent;
		protected int _NumericPrecision;
		protected bool _NumericPrintZero;
		protected int _NumericScale;
		protected bool _NumericSigned;
		protected int _NumericSuppressPlaces;
		protected bool _NumericTotal;
		protected int _NumItems;
		protected bool _PluralDescription;
		protected DbType _ProviderType;
		protected bool _Required;
		protected int _SectionNumber;
		protected int _SortFlag;
		protected int _FieldId;
		protected int _FileId;
		protected bool _TimeElapsed;
		protected bool _TimeStamp;
		protected bool _Verify;
	}
}
