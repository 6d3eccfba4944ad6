using System;
using System.Data;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The metadata describing a single database field.
	/// </summary>
	public interface IDataField
	{
		/// <summary>
		/// Allow DB Null for the field.
		/// </summary>
		bool AllowDBNull
		{
			// Members here are read-only. DataField sets them by reflection from columns with the
			// same names, so renaming a member breaks loading unless the schema procedure's column
			// is renamed too.
			get;
		}

		/// <summary>
		/// For text fields, check if the Alpha Field Switch Set to Capitals.
		/// </summary>
		bool AlphaCapitals
		{
			get;
		}

		/// <summary>
		/// For text fields, check if the Alpha Field Allows Pick List.
		/// </summary>
		bool AlphaChoice
		{
			get;
		}

		/// <summary>
		/// For text fields, check if the Alpha Field Switch Set to Operator stamp.
		/// </summary>
		bool AlphaOperatorStamp
		{
			get;
		}

		/// <summary>
		/// For text fields, Right Justify the field.
		/// </summary>
		bool AlphaRightJustify
		{
			get;
		}

		/// <summary>
		/// For text fields, the Alpha Field Switch to switch to the name of the field.
		/// </summary>
		bool AlphaSwitchName
		{
			get;
		}

		/// <summary>
		/// For text fields, the Alpha Field Text Type eg. hash field name
		/// </summary>
		int AlphaTextType
		{
			get;
		}
		
		/// <summary>
		/// Mark the field as Audit Enabled, place field into the unlock audit table when modified, etc
		/// </summary>
		bool AuditRequired
		{
			get;
		}

		/// <summary>
		/// Database or Catalog name that the field is part of.
		/// </summary>
		string BaseCatalogName
		{
			get;
		}

		/// <summary>
		/// Column name in the database connection
		/// </summary>
		string BaseColumnName
		{
			get;
		}

		/// <summary>
		/// The Schema or Owner that the field is part of.
		/// </summary>
		string BaseSchemaName
		{
			get;
		}

		/// <summary>
		/// The table name that the field is part of.
		/// </summary>
		string BaseTableName
		{
			get;
		}

		/// <summary>
		/// Length of the byte data that makes up the field
		/// </summary>
		int Bytes
		{
			get;
		}

		/// <summary>
		/// Field Size in ASP
		/// </summary>
		int ClassType
		{
			get;
		}

		/// <summary>
		/// pwrStart.FldSize
		/// </summary>
		int ClassNum
		{
			get;
		}

		/// <summary>
		/// The column name of the field
		/// </summary>
		string ColumnName
		{
			get;
		}

		/// <summary>
		/// Label header, field name in English
		/// </summary>
		string ColumnDescription
		{
			get;
		}

		/// <summary>
		/// Used to sort the table fields when using SELECT * FROM (SQL statement)
		/// </summary>
		int ColumnOrdinal
		{
			get;
		}

		/// <summary>
		/// The number of characters in the field
		/// </summary>
		int ColumnSize
		{
			get;
		}

		/// <summary>
		/// The correspondence code that used by the correspondance fields.
		/// </summary>
		int CorrespondenceCode
		{
			get;
		}

		/// <summary>
		/// Country Number
		/// </summary>
		int CountryCode
		{
			get;
		}

		/// <summary>
		/// 0 = base product, 1 = user-added custom field.
		/// </summary>
		bool CustomField
		{
			get;
		}

		/// <summary>
		/// The data type that .net world understands
		/// </summary>
		Type DataType
		{
			get;
		}

		/// <summary>
		/// For Date fields. pwrStart.DMY2
		/// </summary>
		bool DateMonthYear
		{
			get;
		}
		
		/// <summary>
		/// For Date fields.  pwrStart.DateStamp
		/// </summary>
		bool DateStamp
		{
			get;
		}

		/// <summary>
		/// Default Width of Data Card for ASP.  Possibly affects Sweep.Wdth as well. 
		/// </summary>
		int DefaultWidth
		{
			get;
		}

		/// <summary>
		/// Used to determine Wrap Length in the original cards.
		/// </summary>
		int DescriptionBreak
		{
			get;
		}
		
		/// <summary>
		/// Field is a hash/encrypted field
		/// </summary>
		bool Encrypted
		{
			get;
		}

		/// <summary>
		/// Premium use only
		/// </summary>
		bool ExtendedEditionOnly
		{
			get;
		}

		/// <summary>
		/// Name of the field in the database
		/// </summary>
		string FieldName
		{
			get;
		}

		/// <summary>
		/// General Description of what the field is.
		/// </summary>
		string FieldDescription
		{
			get;
		}

		/// <summary>
		/// Not used in the code.
		/// </summary>
		int FieldLength
		{
			get;
		}

		/// <summary>
		/// Mark some fields as a primary key in the database.
		/// </summary>
		bool PrimaryKeyField
		{
			get;
		}

		/// <summary>
		/// Formatted. -> FormatR.Frmatted
		/// </summary>
		bool Formatted
		{
			get;
		}

		/// <summary>
		/// Not used in the application code.
		/// </summary>
		int InitialValue
		{
			get;
		}
	
		/// <summary>
		/// Not a value with any meaning in the application.
		/// </summary>
		bool IsAutoIncrement
		{
			get;
		}

		/// <summary>
		/// Not used by application.
		/// </summary>
		bool IsKeyColumn
		{
			get;
		}

		/// <summary>
		/// 8Alpha.  -> Field is Memo type
		/// </summary>
		bool IsLong
		{
			get;
		}

		/// <summary>
		/// pwrStart.SwitNoData -> field is read only.
		/// </summary>
		bool IsReadOnly
		{
			get;
		}

		/// <summary>
		/// Special column in the database for memo type fields.
		/// </summary>
		bool IsRowVersion
		{
			get;
		}

		/// <summary>
		/// Determine the uniqueness of the field in the database.
		/// </summary>
		bool IsUnique
		{
			get;
		}

		/// <summary>
		/// The field's pick-list values. The indexer reads only Tables[0], and that table needs Id,
		/// Abbreviation and Description columns.
		/// </summary>
		DataSet ListData
		{
			get;
		}

		/// <summary>
		/// Filled from the schema column of the same name.
		/// </summary>
		int MinHeadWidth
		{
			get;
		}

		/// <summary>
		/// Filled from the schema column of the same name.
		/// </summary>
		bool Miscellaneous
		{
			get;
		}

		/// <summary>
		/// Text type name from the schema, unlike the .NET DataType and the DbType ProviderType.
		/// </summary>
		string FieldType
		{
			get;
		}

		/// <summary>
		/// Filled from the schema column of the same name.
		/// </summary>
		bool NoDelete
		{
			get;
		}

		/// <summary>
		/// Required.
		/// </summary>
		bool Required
		{
			get;
		}
	
		/// <summary>
		/// Query support for Premium users.
		/// </summary>
		bool NoReport
		{
			get;
		}

		/// <summary>
		/// Filled from the schema column of the same name.
		/// </summary>
		bool NumericCommas
		{
			get;
		}

		/// <summary>
		/// The length of the field starting after the decimal point.  (2 for 1.50)
		/// </summary>
		int NumericDecimalPlaces
		{
			get;
		}

		/// <summary>
		/// NumeStart.NumericLimits is not zero
		/// </summary>
		bool NumericNonZero
		{
			get;
		}

		/// <summary>
		/// NumeStart.NumericLimits = 3
		/// </summary>
		bool NumericPercent
		{
			get;
		}

		/// <summary>
		/// The length of the field including the decimal point. 4 for 1.00
		/// </summary>
		int NumericPrecision
		{
			get;
		}

		/// <summary>
		/// NumeFormt.Zero = 1
		/// </summary>
		bool NumericPrintZero
		{
			get;
		}

		/// <summary>
		/// The amount of places a number can be rounded to.
		/// </summary>
		int NumericScale
		{
			get;
		}

		/// <summary>
		/// NumeFormt.Signed = 1
		/// </summary>
		bool NumericSigned
		{
			get;
		}

		/// <summary>
		/// Used for formatted value but left onot used.  Sage.Data.AOF handles it.
		/// </summary>
		int NumericSuppressPlaces
		{
			get;
		}

		/// <summary>
		/// True if the user hasn't unlock the calculation portion of the product.
		/// </summary>
		bool NumericTotal
		{
			get;
		}

		/// <summary>
		/// SuppFormt.NumItems
		/// </summary>
		int NumItems
		{
			get;
		}
	
		/// <summary>
		/// The description is preceded by a as.  The premium uses ass.
		/// </summary>
		bool PluralDescription
		{
			get;
		}

		/// <summary>
		/// Not used
		/// </summary>
		int OdbcOptions
		{
			get;
		}

		/// <summary>
		/// The DBMS proviser database type in .net world.
		/// </summary>
		DbType ProviderType
		{
			// DataField converts the stored value to DbType directly, so the column must hold the
			// enum's numeric value.
			get;
		}

		/// <summary>
		/// Section Number of the section this field is associated with.
		/// Onepoint had values for the QuikStrt.EditDataCard and QuikStrt.Datacard
		/// </summary>
		int SectionNumber
		{
			get;
		}

		/// <summary>
		/// Defaults.SortFir
		/// </summary>
		int SortFlag
		{
			get;
		}

		/// <summary>
		/// The field id retrieved from the database.
		/// </summary>
		int FieldId
		{
			get;
		}

		/// <summary>
		/// The file id from the database.
		/// </summary>
		int FileId
		{
			get;
		}

		/// <summary>
		/// It uses the file format 5, if blank 4.
		/// </summary>
		bool TimeElapsed
		{
			get;
		}

		/// <summary>
		/// pwrStart.DateTime
		/// </summary>
		bool TimeStamp
		{
			get;
		}

		/// <summary>
		/// Verify pwrStart.DateSlash
		/// </summary>
		bool Verify
		{
			get;
		}
		
		/// <summary>
		/// AlphaLst - Returns an item for the abbreviation in this fields available list of values.
		/// </summary>
		AlphaListItem this[ string Abbr ]
		{
			// Returns null when the abbreviation is not in the list or the list has no tables.
			get;
		}		
	}
}
