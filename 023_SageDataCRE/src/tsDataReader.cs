/*
 * Presents a DataSet that a command has already produced as a forward-only IDataReader over its
 * first table. tsDbCommand.ExecuteReader calls Fill and then sets RowSetSize. Fill puts the cursor
 * before the first row, Read advances it, and every field accessor reads the row at the cursor.
 * Typed getters share one pattern: reject a missing result set, range-check the column index, then
 * convert with Convert.ChangeType. Schema data is fetched lazily through the connection's data
 * bridge and cached until the next Fill.
 */
namespace Sage.Data.CRE
{
	using System;
	using System.Data;

	public class tsDataReader : IDataReader
	{
		/// <summary>
		/// Must run before Read or any getter; the cursor starts at -1 so the first Read lands on
		/// row 0. With a null DataSet the row count keeps its old value, but NextResult returns
		/// false before using it. A non-null DataSet needs at least one table, since Tables[0] is
		/// read here.
		/// </summary>
		public void Fill(DataSet results, int recordsAffected, tsDbConnection connection)
		{
			_connection = connection;
			_schemaTable = null;
			_results = results;
			_currentRow = -1;
			_recordsAffected = recordsAffected;

			if (_results != null)
			{
				_rowSetSize = _results.Tables[0].Rows.Count;
			}
		}

		/// <summary>
		/// Caps how many rows Read visits, counted from row 0. The setter ignores -1, the command's
		/// default, so the count taken in Fill survives; any other value replaces it, e.g. 2 on a
		/// 5-row table stops Read after rows 0 and 1.
		/// </summary>
		public int RowSetSize
		{
			get { return _rowSetSize; }
			set 
			{ 
				if (value != -1)
				{
					_rowSetSize = value; 
				}
			}
		}

		private int _recordsAffected = 0;
		public int RecordsAffected
		{
			get {return _recordsAffected;}
		}

		public bool IsClosed
		{
			get {return false;}
		}

		/// <summary>
		/// Moves to the next row, not to another result set. With 3 rows, three calls return true
		/// as the cursor goes -1→0→1→2; the fourth sees 2 &lt; 2 fail, returns false and leaves the
		/// cursor on row 2.
		/// </summary>
		public bool NextResult()
		{
			if (_results == null)
			{
				return false;
			}
			
			bool result = (_currentRow < _rowSetSize - 1);
			if (result)
			{
				_currentRow++;
			}
							 
			return result;
		}

		public void Close()
		{}

		/// <summary>
		/// advances to the next row of the result set
		/// </summary>
		/// <returns>false when no more rows are available</returns>
		public bool Read()
		{
			// Read and NextResult share one cursor, so calling both advances it twice.
			return this.NextResult();
		}

		public int Depth
		{
			get {return 0;}
		}
		
		private DataSet _results = null;
		/// <summary>
		/// Fill sets this to -1, meaning before the first row, so field reads need a successful
		/// Read first.
		/// </summary>
		int _currentRow = 0;

		private System.Data.DataTable _schemaTable = null;
		private tsDbConnection _connection = null;

		private int _rowSetSize = -1;

		/// <summary>
		/// Requests schema data for the first table's name with the query tag "DATA" over the
		/// connection given to Fill and keeps the first returned table; Fill clears this cache so a
		/// new result set gets fresh schema.
		/// </summary>
		public DataTable GetSchemaTable()
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (_schemaTable != null)
			{
				return _schemaTable;
			}

			string tableName = _results.Tables[0].TableName;
			
			string activeQuery = "DATA";

			int schemaRecordsAffected = 0;
			DataSet result = SystemStoredProcedures.sp_getSchemaData(tableName, activeQuery, _connection.DataBridge, out schemaRecordsAffected);
			_schemaTable= result.Tables[0];
			return _schemaTable;
		}

		public void Dispose()
		{
			// Disposes the DataSet passed to Fill, so the caller should not keep using that
			// DataSet afterwards.
			if (_results != null)
			{
				_results.Dispose();
			}
		}

		public int GetInt32(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			int result;
			try
			{
				// ChangeType parses text and converts between numeric types, so the string "42"
				// yields 42; only InvalidCastException, which DBNull values also raise, becomes a
				// reader exception, while FormatException or OverflowException pass through
				// unchanged.
				result = (int)Convert.ChangeType(_results.Tables[0].Rows[_currentRow][i], typeof(int));
			}
			catch (InvalidCastException)
			{
				throw new tsDataReaderException("invalid data type.");
			}

			return result;
		}
	
		/// <summary>
		/// Unlike the typed getters there is no column check; an unknown name surfaces as the
		/// DataRow indexer's own exception.
		/// </summary>
		public object this[string name]
		{
			get {
				if (_results == null)
				{
					throw new tsDataReaderException("empty result set.");
				}
				return _results.Tables[0].Rows[_currentRow][name];
			}
		}

		object IDataRecord.this[int i]
		{
			get {
				if (_results == null)
				{
					throw new tsDataReaderException("empty result set.");
				}
				return _results.Tables[0].Rows[_currentRow][i];
			}
		}
		
		public object GetValue(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			return _results.Tables[0].Rows[_currentRow][i];
		}

		/// <summary>
		/// Always false; numeric getters meet DBNull as "invalid data type." and GetString returns
		/// an empty string for it.
		/// </summary>
		public bool IsDBNull(int i)
		{
			return false;
		}

		public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
		{
			throw new tsDataReaderException("function not supported.");
		}

		public byte GetByte(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			byte result;
			try
			{
				result = (byte)Convert.ChangeType(_results.Tables[0].Rows[_currentRow][i], typeof(byte));
			}
			catch (InvalidCastException)
			{
				throw new tsDataReaderException("invalid data type.");
			}

			return result;
		}

		public Type GetFieldType(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			return _results.Tables[0].Columns[i].DataType;
		}

		public decimal GetDecimal(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			decimal result;
			try
			{
				result = (decimal)Convert.ChangeType(_results.Tables[0].Rows[_currentRow][i], typeof(decimal));
			}
			catch (InvalidCastException)
			{
				throw new tsDataReaderException("invalid data type.");
			}

			return result;
		}

		/// <summary>
		/// Copies as many values as both the array and the row can hold and returns that count; a
		/// 3-slot array against a 5-column row gets columns 0–2 and the result 3.
		/// </summary>
		public int GetValues(object[] values)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}

			int count = values.Length;

			object [] inValues = _results.Tables[0].Rows[_currentRow].ItemArray;
			count = (count < inValues.Length) ? count : inValues.Length;
			for (int i = 0; i < count; i++)
			{
				values[i] = inValues[i];
			}
			return count;
		}

		public string GetName(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			return _results.Tables[0].Columns[i].ColumnName;
		}

		/// <summary>
		/// Returns 0 instead of throwing when no result set is present.
		/// </summary>
		public int FieldCount
		{
			get
			{
				if (_results == null)
				{
					return 0;
				}
				return _results.Tables[0].Columns.Count;
			}
		}

		public long GetInt64(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			long result;
			try
			{
				result = (long)Convert.ChangeType(_results.Tables[0].Rows[_currentRow][i], typeof(long));
			}
			catch (InvalidCastException)
			{
				throw new tsDataReaderException("invalid data type.");
			}

			return result;
		}


		public double GetDouble(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			double result;
			try
			{
				result = (double)Convert.ChangeType(_results.Tables[0].Rows[_currentRow][i], typeof(double));
			}
			catch (InvalidCastException)
			{
				throw new tsDataReaderException("invalid data type.");
			}

			return result;
		}

		public bool GetBoolean(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			bool result;
			try
			{
				result = (bool)Convert.ChangeType(_results.Tables[0].Rows[_currentRow][i], typeof(bool));
			}
			catch (InvalidCastException)
			{
				throw new tsDataReaderException("invalid data type.");
			}

			return result;
		}

		public Guid GetGuid(int i)
		{
			throw new tsDataReaderException("function not supported.");
		}

		public DateTime GetDateTime(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			DateTime result;
			try
			{
				result = (DateTime)Convert.ChangeType(_results.Tables[0].Rows[_currentRow][i], typeof(DateTime));
			}
			catch (InvalidCastException)
			{
				throw new tsDataReaderException("invalid data type.");
			}

			return result;
		}

		public int GetOrdinal(string name)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			// DataColumnCollection matches the name case-sensitively first, then falls back to a
			// case-insensitive match.
			return _results.Tables[0].Columns[name].Ordinal;
		}

		public string GetDataTypeName(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			return _results.Tables[0].Columns[i].DataType.Name;
		}

		public float GetFloat(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			float result;
			try
			{
				result = (float)Convert.ChangeType(_results.Tables[0].Rows[_currentRow][i], typeof(float));
			}
			catch (InvalidCastException)
			{
				throw new tsDataReaderException("invalid data type.");
			}

			return result;
		}

		public IDataReader GetData(int i)
		{
			throw new tsDataReaderException("function not supported.");
		}

		public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
		{
			throw new tsDataReaderException("function not supported.");
		}

		public string GetString(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			// Any column type formats through ToString, so no conversion exception arises here.
			return _results.Tables[0].Rows[_currentRow][i].ToString();
		}

		public char GetChar(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			// Takes the first character of the text form, so "Yes" gives 'Y'; an empty value makes
			// the string indexer throw.
			return _results.Tables[0].Rows[_currentRow][i].ToString()[0];
		}

		public short GetInt16(int i)
		{
			if (_results == null)
			{
				throw new tsDataReaderException("empty result set.");
			}
			if (i < 0 || i >= _results.Tables[0].Columns.Count)
			{
				throw new tsDataReaderException("index out of range.");
			}
			short result;
			try
			{
				// Values outside -32768..32767 raise OverflowException from ChangeType rather than
				// a reader exception.
				result = (Int16)Convert.ChangeType(_results.Tables[0].Rows[_currentRow][i], typeof(Int16));
			}
			catch (InvalidCastException)
			{
				throw new tsDataReaderException("invalid data type.");
			}

			return result;
		}
	}
}
