using System;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Base for record buffers: derived classes supply the schema and the two indexers, and every
	/// typed getter and setter here goes through the number indexer. Getters use a plain unboxing
	/// cast, so the boxed value must be exactly the requested type; an int field read with GetInt64
	/// throws InvalidCastException.
	/// </summary>
	internal abstract class DataRecordBufferBase : IDataRecordBuffer
	{
		/// <summary>
		/// When implemented in a derived class, gets an IDataFieldSchema interface
		/// for the buffer.
		/// </summary>
		public abstract IDataFieldSchema FieldSchema { get; }

		/// <summary>
		/// When implemented in a derived class, gets or sets a field's value using its
		/// number.
		/// </summary>
		public abstract object this[int num] { get; set; }

		/// <summary>
		/// When implemented in a derived class, gets or sets a field's value using its
		/// name.
		/// </summary>
		public abstract object this[string name] { get; set; }

		/// <summary>
		/// When implemented in a derived class, resets all field values to their defaults.
		/// </summary>
		public abstract void Clear();

		/// <summary>
		/// Copys all fields to an array of objects. The array must be dimensioned to hold all the
		/// fields. Only the first fields (at most values.Length) are returned. The order is determined
		/// by the field schema.
		/// </summary>
		/// <returns>The number of fields copied.</returns>
		public int GetValues(object[] values)
		{
			// Ordinals run 0..FieldCount-1 in schema order and are mapped to field numbers, which
			// need not equal the ordinal. With 6 fields and a 4-slot array, fields at ordinals
			// 0..3 are copied and 4 is returned.
			IDataFieldSchema schema = this.FieldSchema;
			int count = schema.FieldCount;
			// A short array truncates the copy instead of overflowing it; a null array throws
			// NullReferenceException.
			if (count > values.Length) count = values.Length;
			for (int ord=0; ord<count; ord++)
			{
				int num = schema.GetFieldNumByOrdinal(ord);
				values[ord] = this[num];
			}
			return count;
		}

		/// <summary>
		/// Sets the field values in the buffer using an array as the source of the field values.
		/// The array must be dimensioned at least as large as the number of fields in the record
		/// buffer. If the array has more fields, the extra fields are ignored. The order is
		/// determined by the field schema.
		/// </summary>
		/// <returns>The number of fields copied.</returns>
		public int PutValues(object[] values)
		{
			// Same ordinal-to-number mapping as GetValues, so an array filled by GetValues can be
			// written straight back.
			IDataFieldSchema schema = this.FieldSchema;
			int count = schema.FieldCount;
			// A shorter array sets only the leading fields; the rest keep their current values.
			if (count > values.Length) count = values.Length;
			for (int ord=0; ord<count; ord++)
			{
				int num = schema.GetFieldNumByOrdinal(ord);
				this[num] = values[ord];
			}
			return count;
		}

		/// <summary>
		/// Returns the bool (boolean) value of field "num".
		/// </summary>
		/// <param name="num">The field #.</param>
		public bool GetBoolean(int num)
		{
			return ((bool)this[num]);
		}

		/// <summary>
		/// Sets the bool (boolean) value of field "num."
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="b">The bool (boolean) to set the field with.</param>
		public void PutBoolean(int num, bool b)
		{
			this[num] = b;
		}

		/// <summary>
		/// Returns the byte value of field "num".
		/// </summary>
		/// <param name="num">The field #.</param>
		public byte GetByte(int num)
		{
			return ((byte)this[num]);
		}

		/// <summary>
		/// Sets the byte value of field "num."
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="by">The byte to set the field with.</param>
		public void PutByte(int num, byte by)
		{
			this[num] = by;
		}

		/// <summary>
		/// Returns the signed byte value of field "num".
		/// </summary>
		/// <param name="num">The field #.</param>
		public sbyte GetSByte(int num)
		{
			return ((sbyte)this[num]);
		}

		/// <summary>
		/// Sets the signed byte value of field "num."
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="by">The signed byte to set the field with.</param>
		public void PutSByte(int num, sbyte by)
		{
			this[num] = by;
		}

		/// <summary>
		/// Not supported.
		/// </summary>
		public long GetBytes(int num, long fieldOffset, byte[] buffer, int bufferOffset, int length)
		{
			// Always reports zero bytes read and touches neither the field nor the buffer.
			return 0;
		}

		/// <summary>
		/// Not supported.
		/// </summary>
		public long PutBytes(int num, long fieldOffset, byte[] buffer, int bufferOffset, int length)
		{
			// Always reports zero bytes written and leaves the field unchanged.
			return 0;
		}

		/// <summary>
		/// Returns the character value of field "num" .
		/// </summary>
		/// <param name="num">The field #.</param>
		public char GetChar(int num)
		{
			return ((char)this[num]);
		}

		/// <summary>
		/// Sets the character value of field "num."
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="ch">The char to set the field with.</param>
		public void PutChar(int num, char ch)
		{
			this[num] = ch;
		}

		/// <summary>
		/// Not supported.
		/// </summary>
		public long GetChars(int num, long fieldOffset, char[] buffer, int bufferOffset, int length)
		{
			// Always reports zero characters read and touches neither the field nor the buffer.
			return 0;
		}

		/// <summary>
		/// Not supported.
		/// </summary>
		public long PutChars(int num, long fieldOffset, char[] buffer, int bufferOffset, int length)
		{
			// Always reports zero characters written and leaves the field unchanged.
			return 0;
		}

		/// <summary>
		/// Returns the unsigned 16-bit integer (UInt16) value of field "num".
		/// </summary>
		/// <param name="num">The field #. </param>
		public ushort GetUInt16(int num)
		{
			return ((ushort)this[num]);
		}

		/// <summary>
		/// Sets the unsigned 16-bit integer (UInt16) value of field "num".
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="n">The ushort to set the field with.</param>
		public void PutUInt16(int num, ushort n)
		{
			this[num] = n;
		}

		/// <summary>
		/// Returns the unsigned 32-bit integer (UInt32) value of field "num".
		/// </summary>
		/// <param name="num">The field #.</param>
		public uint GetUInt32(int num)
		{
			return ((uint)this[num]);
		}

		/// <summary>
		/// Sets the unsigned 32-bit integer (UInt32) value of field "num".
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="n">The uint to set the field with.</param>
		public void PutUInt32(int num, uint n)
		{
			this[num] = n;
		}

		/// <summary>
		/// Returns the 16-bit integer (Int16) value of field "num".
		/// </summary>
		/// <param name="num">The field #. </param>
		public short GetInt16(int num)
		{
			return ((short)this[num]);
		}

		/// <summary>
		/// Sets the 16-bit integer (Int16) value of field "num". 
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="n">The short to set the field with.</param>
		public void PutInt16(int num, short n)
		{
			this[num] = n;
		}

		/// <summary>
		/// Returns the 32-bit integer (Int32) value of field "num".
		/// </summary>
		/// <param name="num">The field #. </param>
		public int GetInt32(int num)
		{
			return ((int)this[num]);
		}

		/// <summary>
		/// Sets the 32-bit integer (Int32) value of field "num". 
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="n">The int to set the field with.</param>
		public void PutInt32(int num, int n)
		{
			this[num] = n;
		}

		/// <summary>
		/// Returns the 64-bit integer (Int64) value of field "num".
		/// </summary>
		/// <param name="num">The field #. </param>
		public long GetInt64(int num)
		{
			return ((long)this[num]);
		}

		/// <summary>
		/// Sets the 64-bit integer (Int64) value of field "num". 
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="n">The long to set the field with.</param>
		public void PutInt64(int num, long n)
		{
			this[num] = n;
		}

		/// <summary>
		/// Returns the DateTime value of field "num". A value stored as a string
		/// is parsed into a DateTime.
		/// </summary>
		public DateTime GetDateTime(int num)
		{
			// A string value is parsed with the current culture's date rules; any other value must
			// already be a boxed DateTime, and null throws.
			object val = this[num];
			string text = val as string;
			if (text != null) return DateTime.Parse(text);
			return (DateTime)val;
		}

		/// <summary>
		/// Sets the DateTime value of field "num".
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="dt">The DateTime to set the field with.</param>
		public void PutDateTime(int num, DateTime dt)
		{
			this[num] = dt;
		}

		/// <summary>
		/// Returns the decimal value of field "num".
		/// </summary>
		/// <param name="num">The field #. </param>
		public decimal GetDecimal(int num)
		{
			return ((decimal)this[num]);
		}

		/// <summary>
		/// Sets the decimal value of field "num". 
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="dec">The decimal to set the field with.</param>
		public void PutDecimal(int num, decimal dec)
		{
			this[num] = dec;
		}

		/// <summary>
		/// Returns the Guid value of field "num".
		/// </summary>
		/// <param name="num">The field #. </param>
		public Guid GetGuid(int num)
		{
			return ((Guid)this[num]);
		}

		/// <summary>
		/// Sets the Guid value of field "num". 
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="guid">The Guid to set the field with.</param>
		public void PutGuid(int num, Guid guid)
		{
			this[num] = guid;
		}

		/// <summary>
		/// Returns the double value of field "num".
		/// </summary>
		/// <param name="num">The field #. </param>
		public double GetDouble(int num)
		{
			return ((double)this[num]);
		}

		/// <summary>
		/// Sets the double value of field "num". 
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="dbl">The double to set the field with.</param>
		public void PutDouble(int num, double dbl)
		{
			this[num] = dbl;
		}

		/// <summary>
		/// Returns the float value of field "num".
		/// </summary>
		/// <param name="num">The field #. </param>
		public float GetFloat(int num)
		{
			return ((float)this[num]);
		}

		/// <summary>
		/// Sets the float value of field "num". 
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="fl">The float to set the field with.</param>
		public void PutFloat(int num, float fl)
		{
			this[num] = fl;
		}

		/// <summary>
		/// Returns the string value of field "num".
		/// </summary>
		/// <param name="num">The field #. </param>
		public string GetString(int num)
		{
			// A null field value comes back as null; a non-string value throws
			// InvalidCastException.
			return ((string)this[num]);
		}

		/// <summary>
		/// Sets the string value of field "num". 
		/// </summary>
		/// <param name="num">The field #.</param>
		/// <param name="s">The string to set the field with.</param>
		public void PutString(int num, string s)
		{
			this[num] = s;
		}
	}
}
