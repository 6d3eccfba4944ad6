using System;
using System.Collections.Generic;
using System.Reflection;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The dictionary of an open file, read from the engine's dictionary tables: each definition
	/// struct is filled from the row's columns of the same names as its [Field] attributes.
	/// </summary>
	public abstract class DictionaryBase : IVirtualDictionary
	{
		protected abstract int FileNumber { get; }

		public FileDef GetFileDef() { return Def<FileDef>("FILE_DEFS"); }
		public HeadDef GetHeadDef(int num) { return Def<HeadDef>("HEAD_DEFS", "HEADER_ID", num); }
		public RecordDef GetRecordDef(int num) { return Def<RecordDef>("RECORD_DEFS", "RECORD_ID", num); }
		public KeyDef GetKeyDef(int num) { return Def<KeyDef>("KEY_DEFS", "KEY_ID", num); }
		public FieldDef GetFieldDef(int num) { return Def<FieldDef>("FIELD_DEFS", "FIELD_ID", num); }
		public ItemAlpha GetItemAlpha(int fieldNum, int num) { return Def<ItemAlpha>("ITEM_ALPHAS", "FIELD_ID", fieldNum, "ID", num); }
		public SecureDef GetSecureDef(int num) { return Def<SecureDef>("SECURE_DEFS", "SECURE_ID", num); }
		public AuthDef GetAuthDef(int num) { return Def<AuthDef>("AUTH_DEFS", "AUTH_ID", num); }

		public bool IsValidFieldName(string name)
		{
			return GetFieldNum(name.ToUpper()) != -1;
		}

		/// <summary>
		/// -1 when no field has the name.
		/// </summary>
		public int GetFieldNum(string name)
		{
			IDictionary<string, object> row = Module.xio_get_def((short)FileNumber, "FIELD_DEFS", "FIELD_NAME", name);
			return row == null ? -1 : Convert.ToInt32(row["FIELD_ID"]);
		}

		public string GetFieldName(int num)
		{
			return GetFieldDef(num).FieldName;
		}

		public Type GetFieldType(int num)
		{
			return Module.xio_field_type((short)FileNumber, num);
		}

		/// <summary>
		/// A missing row, or a value of the wrong type, gives a new struct.
		/// </summary>
		private T Def<T>(string table, params object[] where) where T : struct
		{
			IDictionary<string, object> row = Module.xio_get_def((short)FileNumber, table, where);
			object def = new T();
			if (row == null)
				return (T)def;
			try
			{
				foreach (FieldInfo fi in typeof(T).GetFields())
				{
					FieldAttribute fa = (FieldAttribute)Attribute.GetCustomAttribute(fi, typeof(FieldAttribute));
					object val;
					if (fa != null && !fa.Internal && row.TryGetValue(fa.Name, out val) && !(val is DBNull))
						fi.SetValue(def, Convert.ChangeType(val, fi.FieldType));
				}
			}
			catch (InvalidCastException)
			{
				return new T();
			}
			return (T)def;
		}

		/// <summary>
		/// A definition struct as a row of the dictionary tables.
		/// </summary>
		internal static IDictionary<string, object> Row(object def)
		{
			Dictionary<string, object> row = new Dictionary<string, object>();
			foreach (FieldInfo fi in def.GetType().GetFields())
			{
				FieldAttribute fa = (FieldAttribute)Attribute.GetCustomAttribute(fi, typeof(FieldAttribute));
				object val = fi.GetValue(def);
				if (fa != null && !fa.Internal)
					row[fa.Name] = val is char ? (object)(int)(char)val : val;
			}
			return row;
		}
	}

	public sealed partial class XioDictionary : DictionaryBase
	{
		protected override int FileNumber
		{
			get { return this.m_fileNum; }
		}
	}

	public sealed partial class TsioDictionary : DictionaryBase
	{
		protected override int FileNumber
		{
			get { return this.m_fileNum; }
		}
	}
}
