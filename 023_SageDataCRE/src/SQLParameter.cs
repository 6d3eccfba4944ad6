/*
 * Parses a raw parameter declaration of the form "@name type" into a renamed parameter name, the
 * original type text and a resolved System.Type. Initialize does the work: a regex splits the name
 * from the type, and GetType then resolves the type text. GetType first passes that text through
 * ConvertDbTypeToSystemType, which uses GetEnumValueForString to check whether it names a
 * System.Data.DbType member before mapping it to a System type name. The Constants class only
 * holds fixed string keys.
 */
namespace Sage.Data.CRE
{
	#region Using Statements

	using System;
	using System.Data;
	using System.Reflection;
	using System.Text.RegularExpressions;

	#endregion

	public sealed class SQLParameter
	{
		#region Internal Methods

		/// <summary>
		/// Initialize instance from a raw string.
		/// </summary>
		public bool Initialize( string rawParameter )
		{
			bool result = true;

			rawParameter = rawParameter.Trim();

			// The name group is greedy and backtracks to the last run of spaces, so "@id int"
			// gives name "@id" and type "int". The match is not anchored, so any text before the @
			// is ignored.
			Regex regex = new Regex( @"(?'paramName'@.*)[ ]+(?'paramType'.*)" );
			Match match = regex.Match( rawParameter );

			if ( match.Success )
			{
				_name = match.Groups[ "paramName" ].Value.Trim();
				// For example "@id" becomes "__paramid".
				_name = _name.Replace( "@", "__param" );

				_originalType = match.Groups[ "paramType" ].Value.Trim();
				_type = GetType( _originalType );

				// An unresolved type is an error here; Initialize returns false when the pattern
				// fails to match.
				if ( _type == null )
					throw new xSQLParserException( string.Format( "Unknown or unsupported type: {0} for parameter: {1}.", _originalType, _name ) );
			}
			else
				result = false;

			return result;
		}

		/// <summary>
		/// The name of this variable.
		/// </summary>
		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}

		/// <summary>
		/// The name of the variable when presented to the client.
		/// </summary>
		public string SplatName
		{
			get
			{
				// Computed from the current name on each read, so it follows any later change made
				// through Name.
				return StoredProcedure.TranslateParamsForDisplay( _name );
			}
		}

		/// <summary>
		/// The original type of this variable.
		/// </summary>
		public string OriginalType
		{
			get
			{
				return _originalType;
			}
			set
			{
				_originalType = value;
			}
		}

		/// <summary>
		/// The type of this variable.
		/// </summary>
		public Type DataType
		{
			get
			{
				return _type;
			}
			set
			{
				_type = value;
			}
		}
		#endregion

		#region Private Methods
		private Type GetType( string typestring )
		{
			typestring = ConvertDbTypeToSystemType( typestring );
			Type type = Type.GetType( typestring );

			// Names that are already qualified, such as "System.Int32", are used as they are, and
			// others get the prefix, so "Int32" resolves to System.Int32. Type.GetType returns
			// null rather than throwing when nothing matches, and Initialize reports that as an
			// unknown type.
			if ( typestring.Length > "System.".Length && typestring.Substring( 0, "System.".Length ) == "System." )
				type = Type.GetType( typestring );
			else
				type = Type.GetType( "System." + typestring );

			return type;
		}

		private int GetEnumValueForString( string name, Type enumeratedType )
		{
			// -1 means no matching member: either none matched or an exception was swallowed.
			int result = -1;

			try
			{
				FieldInfo[] fields = enumeratedType.GetFields();

				if ( fields == null )
					return result;

				foreach ( FieldInfo fieldInfo in fields )
				{
					string fieldName = fieldInfo.Name.ToUpper();
					string testName = name.ToUpper();

					// Only constant (literal) fields are enum members; upper-casing both names
					// makes the comparison ignore case.
					if ( fieldInfo.IsLiteral && fieldName == testName )
					{
						result = Convert.ToInt32( fieldInfo.GetValue( fieldInfo ) );
						break;
					}
				}
			}
			catch
			{
			}

			return result;
		}

		/// <summary>
		/// Turn these DBTypes into System type equivalents.
		/// </summary>
		private string ConvertDbTypeToSystemType( string type )
		{
			string result = type;

			// Text that is not a DbType member skips the mapping and is returned unchanged.
			int dbType = GetEnumValueForString( type, typeof( System.Data.DbType ) );

			if ( dbType != -1 )
			{
				// The lookup ignores case and throws on failure, so "int32" becomes
				// "System.Int32".
				try
				{
					// Walk through the database types to translate.
					result = System.Type.GetType( "System." + type.ToString(), true, true ).ToString();
				}
				catch ( Exception )
				{
					// DbType names with no System type of the same name land here; for example
					// "AnsiString" maps to "System.String" and "Currency" to "System.Double". A
					// member not listed keeps its original text.
					type = type.ToUpper();

					switch ( type )
					{
						case "ANSISTRING":
						case "ANSISTRINGFIXEDLENGTH":
						case "STRINGFIXEDLENGTH":
							result = "System.String";
							break;
						case "DATE":
						case "TIME":
							result = "System.DateTime";
							break;
						case "BINARY":
							result = "System.Byte[]";
							break;
						case "VARNUMERIC":
							result = "System.Int32";
							break;
						case "CURRENCY":
							result = "System.Double";
							break;
					}
				}
			}

			return result;
		}
		#endregion

		#region Private Variables
		private string _name = null;
		/// <summary>
		/// Until Initialize resolves a type, DataType reports object.
		/// </summary>
		private Type _type = typeof( object );
		private string _originalType = "";
		#endregion
	}

	/// <summary>
	/// String keys exposed as compile-time constants.
	/// </summary>
	public class Constants
	{
		public const string FileName = "FILENAME";
		public const string FileId = "FILE_ID";
		public const string Extension = "EXTENSION";
		public const string SectionPunctuation = "CNPUNCT";
		public const string Section = "SECTION";
		public const string SectionLength = "CSLEN";
		public const string FieldCode = "FLDCODE";
		public const string CorrespondenceCode = "CorrespondenceCode";
		public const string Formatted = "Formatted";
		public const string SectionNumber = "SectionNumber";
		public const string Description = "DESCRIPTION";
		public const string AlphaChoice = "AlphaChoice";
	}
}
