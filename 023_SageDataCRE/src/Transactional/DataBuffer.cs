/*
 * Exposes the public fields of one type as a record. The constructor scans fields marked with
 * FieldAttribute into lookups by name, by number and by ordinal. Each typed Get and Put then reads
 * or writes the matching field of a single buffer object through reflection. Key-flagged fields
 * make up the only index, number 0, named PrimaryKey. Subclasses swap the row object in through
 * InternalBufferObject, Clear replaces it with a fresh instance, and CloseBuffer drops all the
 * tables.
 */
using System;
using System.Collections;
using System.Reflection;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// An IDataRecordBuffer buffer that uses reflection to make it easy
	/// to adapt simple classes to the DataCursor interface.
	/// </summary>
	internal class DataBuffer : IDataRecordBuffer, IDataFieldSchema, IDataIndexSchema
	{
		/// <summary>
		/// Pairs a reflected field with its attribute so that one lookup returns both.
		/// </summary>
		private struct Field
		{
			public FieldInfo Info;
			public FieldAttribute Attr;
			public Field(FieldInfo info, FieldAttribute attr)
			{
				Info = info;
				Attr = attr;
			}
		}

		private Type _type;
		private object _buffer;
		/// <summary>
		/// Fields reachable by ordinal, in the order GetFields returns them. Internal fields are
		/// left out, so they count in neither FieldCount nor GetValues and PutValues.
		/// </summary>
		ArrayList _fields;
		/// <summary>
		/// Key-flagged fields, which form index 0.
		/// </summary>
		ArrayList _primaryKey;
		/// <summary>
		/// Creates a DataBuffer instance using the public fields of the supplied 
		/// type to find all fields marked with the FieldAttribute.
		/// </summary>
		/// <param name="type">Type of class over which the buffer will operate</param>
		public DataBuffer( Type type )
		{
			_type = type;

			_fields = new ArrayList();
			_primaryKey = new ArrayList();
			_nameMap = new Hashtable(System.StringComparer.CurrentCultureIgnoreCase);
			_numMap = new Hashtable();

			FieldInfo[] fields = _type.GetFields();

			foreach( FieldInfo info in fields )
			{
				FieldAttribute attr = Attribute.GetCustomAttribute( info, typeof(FieldAttribute) ) as FieldAttribute;
				if (attr != null && !attr.Ignore)
				{
					Field field = new Field(info,attr);
					if (!attr.Internal)
						_fields.Add( field );

					// A second field with the same name, ignoring case, or the same number makes
					// Hashtable.Add throw, so both must be unique within the type.
					_nameMap.Add( attr.Name, field );
					_numMap.Add( attr.Number, field );

					if (attr.Key)
					{
						_primaryKey.Add(field);
					}
				}
			}

			// Starts with a fresh instance so field access works before any row is loaded.
			this.Clear();
		}

		~DataBuffer()
		{
			CloseBuffer();
		}


		/// <summary>
		/// Afterwards, field access and schema lookups throw NullReferenceException because the
		/// tables are null.
		/// </summary>
		public void CloseBuffer()
		{
			_type = null;
			_fields = null;
			_primaryKey = null;
			_buffer = null;
			_nameMap = null;
			_numMap = null;
		}

		/// <summary>
		/// The buffer as managed by the DataBuffer instance
		/// </summary>
		/// <remarks>Subclasses may adapt this value as necessary</remarks>
		public object InternalBufferObject
		{
			get { return _buffer; }
			// Requires exactly the buffer's type; a derived type gets InvalidCastException, and
			// null throws from GetType.
			set 
			{ 
				if (value.GetType() != _type)
					throw new InvalidCastException();

				_buffer = value; 
			}
		}

		/// <summary>
		/// Gets a Field struct by field name (case insensitive)
		/// </summary>
		/// <param name="name">Field name</param>
		/// <returns>Field struct instance</returns>
		private Field GetField( string name )
		{
			// A missing key yields null and becomes IndexOutOfRangeException; lookup ignores case,
			// so file_id finds FILE_ID.
			object info = _nameMap[name];
			if (info == null)
				throw new IndexOutOfRangeException( string.Format("Field name {0} was not found.",name) );
			return (Field)info;
		}

		/// <summary>
		/// Gets a Field struct by field number
		/// </summary>
		/// <param name="num">Field number</param>
		/// <returns>Field struct instance</returns>
		private Field GetField( int num )
		{
			object info = _numMap[num];
			if (info == null)
				throw new IndexOutOfRangeException( string.Format("Field number {0} was not found.",num) );
			return (Field)info;
		}

		/// <summary>
		/// Gets a Field struct by field ordinal position in the set of fields
		/// </summary>
		/// <param name="ord">Field ordinal position</param>
		/// <returns>Field struct instance</returns>
		private Field GetFieldByOrdinal( int ord )
		{
			// Out-of-range ordinals throw ArgumentOutOfRangeException from the ArrayList.
			return (Field)_fields[ord];
		}


		#region IDataRecordBuffer Members

		public int FieldCount
		{
			get { return _fields.Count; }
		}

		public bool IsValidFieldName(string name)
		{
			object info = _nameMap[name];
			if (info == null)
				return false;
			return true;
		}

		public int GetFieldNum(string name)
		{
			return GetField( name ).Attr.Number;
		}

		public int GetFieldNumByOrdinal(int ord)
		{
			return GetFieldByOrdinal( ord ).Attr.Number;
		}

		public string GetFieldName(int num)
		{
			return GetField(num).Attr.Name;
		}

		/// <summary>
		/// The description is the field name.
		/// </summary>
		public string GetFieldDescription(int num)
		{
			return GetField(num).Attr.Name;
		}

		/// <summary>
		/// Gets the Type of a field in the buffer
		/// </summary>
		/// <param name="num">Field number</param>
		/// <returns>.NET type of field</returns>
		public Type GetFieldType(int num)
		{
			return GetField(num).Info.FieldType;
		}

		public int IndexCount
		{
			get { return 1; }
		}

		// Arbitrary values to support a simple primary key, always ordinal 0 and number 0.
		//	code will break if called with ordinals > 0
		public int GetIndexNum(string name)
		{
			if (name == "PrimaryKey")
				return 0;
			string str = string.Format("No index with name {0} was found.",name);
			throw new ArgumentException(str,"name");
		}

		public string GetIndexName(int num)
		{
			if (num == 0)
				return "PrimaryKey";
			string str = string.Format("No index number {0} was found.",num);
			throw new ArgumentException(str,"num");
		}

		/// <summary>
		/// Ordinal 0 maps to index number 0; any other ordinal throws.
		/// </summary>
		public int GetIndexNumByOrdinal(int ord)
		{
			if (ord == 0)
				return 0;
			throw new IndexOutOfRangeException();
		}

		/// <summary>
		/// Lists key fields in the order the constructor found them.
		/// </summary>
		public string[] GetIndexFieldNames(int num)
		{
			if (num != 0)
			{
				string str = string.Format("No index number {0} was found.",num);
				throw new ArgumentException(str,"num");
			}

			string[] ret = new string[_primaryKey.Count];
			for (int i = 0; i < _primaryKey.Count; i++)
			{
				Field field = (Field)_primaryKey[i];
				ret[i] = field.Attr.Name;
			}
			return ret;
		}

		public int[] GetIndexFieldNumbers(int num)
		{
			if (num != 0)
			{
				string str = string.Format("No index number {0} was found.",num);
				throw new ArgumentException(str,"num");
			}

			int[] ret = new int[_primaryKey.Count];
			for (int i = 0; i < _primaryKey.Count; i++)
			{
				Field field = (Field)_primaryKey[i];
				ret[i] = field.Attr.Number;
			}
			return ret;
		}

		public IDataFieldSchema FieldSchema
		{
			get { return (IDataFieldSchema)this; }
		}

		/// <summary>
		/// Acts on the current buffer object through reflection; SetValue rejects a value not
		/// assignable to the field's type.
		/// </summary>
		public object this[ int num ]
		{
			get
			{
				return GetField(num).Info.GetValue(_buffer);
			}
			set
			{
				GetField(num).Info.SetValue(_buffer,value);
			}
		}

		public object this[ string name ]
		{
			get
			{
				return GetField(name).Info.GetValue(_buffer);
			}
			set
			{
				GetField(name).Info.SetValue(_buffer,value);
			}
		}

		public void Clear()
		{
			// Activator needs a public parameterless constructor on the type.
			_buffer = Activator.CreateInstance(_type);
		}

		/// <summary>
		/// Copies as many ordinal fields as both sides hold and returns that count. For example, 5
		/// fields into a 3-slot array copies the first 3 and returns 3.
		/// </summary>
		public int GetValues(object[] values)
		{
			int len = _fields.Count;
			if (len > values.Length)
				len = values.Length;
			for (int i=0;i<len;i++)
				values[i] = GetFieldByOrdinal(i).Info.GetValue(_buffer);
			return len;
		}

		/// <summary>
		/// Clips like GetValues: extra array entries are ignored, and fields beyond the array keep
		/// their values.
		/// </summary>
		public int PutValues(object[] values)
		{
			int len = _fields.Count;
			if (len > values.Length)
				len = values.Length;
			for (int i=0;i<len;i++)
				GetFieldByOrdinal(i).Info.SetValue(_buffer,values[i]);
			return len;
		}

		/// <summary>
		/// The typed getters unbox, so the field's type must match exactly; GetInt32 on a short
		/// field throws InvalidCastException.
		/// </summary>
		public bool GetBoolean(int num)
		{
			return (bool)this[num];
		}

		public void PutBoolean(int num, bool b)
		{
			this[num] = b;
		}

		public byte GetByte(int num)
		{
			return (byte)this[num];
		}

		public void PutByte(int num, byte by)
		{
			this[num] = by;
		}

		public sbyte GetSByte(int num)
		{
			return (sbyte)this[num];
		}

		public void PutSByte(int num, sbyte by)
		{
			this[num] = by;
		}

		/// <summary>
		/// The chunked byte and char accessors throw NotImplementedException.
		/// </summary>
		public long GetBytes(int num, long fieldOffset, byte[] buffer, int bufferOffset, int length)
		{
			throw new NotImplementedException();
		}

		public long PutBytes(int num, long fieldOffset, byte[] buffer, int bufferOffset, int length)
		{
			throw new NotImplementedException();
		}

		public char GetChar(int num)
		{
			return (char)this[num];
		}

		public void PutChar(int num, char ch)
		{
			this[num] = ch;
		}	

		public long GetChars(int num, long fieldOffset, char[] buffer, int bufferOffset, int length)
		{
			throw new NotImplementedException();
		}

		public long PutChars(int num, long fieldOffset, char[] buffer, int bufferOffset, int length)
		{
			throw new NotImplementedException();
		}

		public ushort GetUInt16(int num)
		{
			return (ushort)this[num];
		}

		public void PutUInt16(int num, ushort n)
		{
			this[num] = n;
		}

		public uint GetUInt32(int num)
		{
			return (uint)this[num];
		}

		public void PutUInt32(int num, uint n)
		{
			this[num] = n;
		}

		public short GetInt16(int num)
		{
			return (short)this[num];
		}

		public void PutInt16(int num, short n)
		{
			this[num] = n;
		}

		public int GetInt32(int num)
		{
			return (int)this[num];
		}

		public void PutInt32(int num, int n)
		{
			this[num] = n;
		}

		public long GetInt64(int num)
		{
			return (long)this[num];
		}

		public void PutInt64(int num, long n)
		{
			this[num] = n;
		}

		/// <summary>
		/// Also accepts a string field, which is parsed with DateTime.Parse under the current
		/// culture.
		/// </summary>
		public DateTime GetDateTime(int num)
		{
			object val = this[num];
			string str = val as string;
			if (str != null)
				return DateTime.Parse( str );
			return (DateTime)val;
		}

		public void PutDateTime(int num, DateTime dt)
		{
			this[num] = dt;
		}

		public decimal GetDecimal(int num)
		{
			return (decimal)this[num];
		}

		public void PutDecimal(int num, decimal dec)
		{
			this[num] = dec;
		}

		public Guid GetGuid(int num)
		{
			return (Guid)this[num];
		}

		public void PutGuid(int num, Guid guid)
		{
			this[num] = guid;
		}

		public double GetDouble(int num)
		{
			return (double)this[num];
		}

		public void PutDouble(int num, double dbl)
		{
			this[num] = dbl;
		}

		public float GetFloat(int num)
		{
			return (float)this[num];
		}

		public void PutFloat(int num, float fl)
		{
			this[num] = fl;
		}

		public string GetString(int num)
		{
			return (string)this[num];
		}

		public void PutString(int num, string s)
		{
			this[num] = s;
		}

		#endregion

		private Hashtable _nameMap;
		private Hashtable _numMap;
	}
}
