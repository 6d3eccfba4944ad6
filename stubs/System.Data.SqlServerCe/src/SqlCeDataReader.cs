// Stand-in for SQL Server Compact's SqlCeDataReader over a Mono.Data.Sqlite reader. SQLite hands
// back Int64/Double/Decimal/String whatever the column was declared as, so GetInt32 and
// GetString convert the value instead of casting it, and a numeric(p,s) column's value is a
// Decimal with the declared s decimals (11.20, not 11.2), as SQL Server Compact gives it.
using System.Collections;
using System.Data.Common;
using System.Globalization;

namespace System.Data.SqlServerCe
{
    public class SqlCeDataReader : DbDataReader
    {
        readonly DbDataReader reader;

        internal SqlCeDataReader(DbDataReader reader)
        {
            this.reader = reader;
        }

        public override int GetInt32(int ordinal) => Convert.ToInt32(reader.GetValue(ordinal), CultureInfo.InvariantCulture);

        public override string GetString(int ordinal)
        {
            if (reader.IsDBNull(ordinal)) throw new InvalidCastException("Column " + ordinal + " is null.");
            return Convert.ToString(GetValue(ordinal), CultureInfo.InvariantCulture);
        }

        public override object this[int ordinal] => GetValue(ordinal);
        public override object this[string name] => GetValue(GetOrdinal(name));
        public override int Depth => reader.Depth;
        public override int FieldCount => reader.FieldCount;
        public override bool HasRows => reader.HasRows;
        public override bool IsClosed => reader.IsClosed;
        public override int RecordsAffected => reader.RecordsAffected;
        public override bool Read() => reader.Read();
        public override bool NextResult() => reader.NextResult();
        public override void Close() => reader.Close();
        public override object GetValue(int ordinal)
        {
            object value = reader.GetValue(ordinal);
            int scale = SqlCeDialect.Scale(reader.GetDataTypeName(ordinal));
            // A value that SQLite kept as text in a numeric(p,s) column comes back as that string,
            // unscaled. SQL Server Compact instead gives a Decimal for every non-null value of a
            // numeric column.
            return scale < 0 || value is DBNull || value is string ? value : SqlCeDialect.ToScale(value, scale);
        }

        public override int GetValues(object[] values)
        {
            int count = Math.Min(values.Length, FieldCount);
            for (int i = 0; i < count; i++) values[i] = GetValue(i);
            return count;
        }

        public override bool IsDBNull(int ordinal) => reader.IsDBNull(ordinal);
        public override string GetName(int ordinal) => reader.GetName(ordinal);
        public override int GetOrdinal(string name) => reader.GetOrdinal(name);
        public override Type GetFieldType(int ordinal) => reader.GetFieldType(ordinal);
        public override string GetDataTypeName(int ordinal) => reader.GetDataTypeName(ordinal);
        public override DataTable GetSchemaTable() => reader.GetSchemaTable();
        public override bool GetBoolean(int ordinal) => reader.GetBoolean(ordinal);
        public override byte GetByte(int ordinal) => reader.GetByte(ordinal);
        public override char GetChar(int ordinal) => reader.GetChar(ordinal);
        public override short GetInt16(int ordinal) => reader.GetInt16(ordinal);
        public override long GetInt64(int ordinal) => reader.GetInt64(ordinal);
        public override float GetFloat(int ordinal) => reader.GetFloat(ordinal);
        public override double GetDouble(int ordinal) => reader.GetDouble(ordinal);
        public override decimal GetDecimal(int ordinal) => Convert.ToDecimal(GetValue(ordinal), CultureInfo.InvariantCulture);
        public override DateTime GetDateTime(int ordinal) => reader.GetDateTime(ordinal);
        public override Guid GetGuid(int ordinal) => reader.GetGuid(ordinal);
        public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length) => reader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length);
        public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length) => reader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length);
        public override IEnumerator GetEnumerator() => new DbEnumerator(this);

        protected override void Dispose(bool disposing)
        {
            if (disposing) reader.Dispose();
            base.Dispose(disposing);
        }
    }
}
