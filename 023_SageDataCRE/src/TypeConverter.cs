/*
 * Translates between DbType names and .NET type names using two string tables filled in the
 * constructor. Both sides are plain strings such as "DbType.Int32" and "System.Int32", not enum or
 * Type values. Lookups are exact and case-sensitive, and an unknown name returns null.
 */
using System;
using System.Data;
using System.Collections;

namespace Sage.Data.CRE
{
	public class TypeConverter
	{
		/// <summary>
		/// Several DbTypes share one .NET type; for example, AnsiString, String and
		/// StringFixedLength all give System.String.
		/// </summary>
		System.Collections.Hashtable DbTypeToType = new Hashtable();
		/// <summary>
		/// Each .NET type maps back to one DbType, so a round trip can change the name:
		/// DbType.AnsiString goes to System.String and then to DbType.String. System.Byte[] has no
		/// entry here, so ToDbType returns null for it.
		/// </summary>
		System.Collections.Hashtable TypeToDbType = new Hashtable();

		public TypeConverter()
		{
			DbTypeToType.Add("DbType.AnsiString", "System.String");
			DbTypeToType.Add("DbType.AnsiStringFixedLength", "System.String");
			DbTypeToType.Add("DbType.Binary", "System.Byte[]");
			DbTypeToType.Add("DbType.Boolean", "System.Boolean");
			DbTypeToType.Add("DbType.Byte", "System.Byte");
			DbTypeToType.Add("DbType.Currency", "System.Decimal");
			DbTypeToType.Add("DbType.Date", "System.DateTime");
			DbTypeToType.Add("DbType.DateTime", "System.DateTime");
			DbTypeToType.Add("DbType.Decimal", "System.Decimal");
			DbTypeToType.Add("DbType.Double", "System.Double");
			DbTypeToType.Add("DbType.Guid", "System.Guid");
			DbTypeToType.Add("DbType.Int16", "System.Int16");
			DbTypeToType.Add("DbType.Int32", "System.Int32");
			DbTypeToType.Add("DbType.Int64", "System.Int64");
			DbTypeToType.Add("DbType.Object", "System.Object");
			DbTypeToType.Add("DbType.SByte", "System.SByte");
			DbTypeToType.Add("DbType.Single", "System.Single");
			DbTypeToType.Add("DbType.String", "System.String");
			DbTypeToType.Add("DbType.StringFixedLength", "System.String");
			DbTypeToType.Add("DbType.Time", "System.DateTime");
			DbTypeToType.Add("DbType.UInt16", "System.UInt16");
			DbTypeToType.Add("DbType.UInt32", "System.UInt32");
			DbTypeToType.Add("DbType.UInt64", "System.UInt64");
			DbTypeToType.Add("DbType.VarNumeric", "System.Decimal");

            TypeToDbType.Add("System.String", "DbType.String");
			TypeToDbType.Add("System.Int16", "DbType.Int16");
			TypeToDbType.Add("System.Int32", "DbType.Int32");
			TypeToDbType.Add("System.Int64", "DbType.Int64");
			TypeToDbType.Add("System.UInt16", "DbType.UInt16");
			TypeToDbType.Add("System.UInt32", "DbType.UInt32");
			TypeToDbType.Add("System.UInt64", "DbType.UInt64");
			TypeToDbType.Add("System.Object", "DbType.Object");
			TypeToDbType.Add("System.SByte", "DbType.SByte");
			TypeToDbType.Add("System.Byte", "DbType.Byte");
			TypeToDbType.Add("System.Decimal", "DbType.Decimal");
			TypeToDbType.Add("System.Single", "DbType.Single");
			TypeToDbType.Add("System.DateTime", "DbType.DateTime");
			TypeToDbType.Add("System.Guid", "DbType.Guid");
			TypeToDbType.Add("System.Double", "DbType.Double");
			TypeToDbType.Add("System.Boolean", "DbType.Boolean");
		}

		/// <summary>
		/// Keys match Type.ToString for the listed types; for example, typeof(int).ToString() gives
		/// System.Int32.
		/// </summary>
		public string ToDbType(string t)
		{
			return TypeToDbType[t] as string;
		}

		public string ToType(string t)
		{
			return DbTypeToType[t] as string;
		}

	}
}
