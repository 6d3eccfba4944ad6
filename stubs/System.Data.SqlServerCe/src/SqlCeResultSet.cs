// Stand-in for SQL Server Compact's updatable result set (SqlCeResultSet, SqlCeUpdatableRecord,
// ResultSetOptions) as used to append rows to a table opened with TableDirect. Each Insert is an
// INSERT into that table; the rows share one transaction that the connection commits on Close.
using System.Text;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    [Flags]
    public enum ResultSetOptions
    {
        Updatable = 1,
        Scrollable = 2
    }

    public class SqlCeResultSet : IDisposable
    {
        readonly SqliteCommand insert;
        readonly int fieldCount;

        internal SqlCeResultSet(SqlCeConnection connection, string table)
        {
            using (var probe = new SqliteCommand("SELECT * FROM \"" + table + "\" LIMIT 0", connection.Inner))
            using (var reader = probe.ExecuteReader())
                fieldCount = reader.FieldCount;

            var values = new StringBuilder();
            insert = new SqliteCommand(connection.Inner) { Transaction = connection.BeginPending() };
            for (int i = 0; i < fieldCount; i++)
            {
                values.Append(i == 0 ? "@p0" : ", @p" + i);
                insert.Parameters.Add(new SqliteParameter("@p" + i));
            }
            insert.CommandText = "INSERT INTO \"" + table + "\" VALUES (" + values + ")";
        }

        public SqlCeUpdatableRecord CreateRecord() => new SqlCeUpdatableRecord(fieldCount);

        public void Insert(SqlCeUpdatableRecord record)
        {
            for (int i = 0; i < fieldCount; i++) insert.Parameters[i].Value = record.Values[i] ?? DBNull.Value;
            insert.ExecuteNonQuery();
        }

        public void Dispose() => insert.Dispose();
    }

    public class SqlCeUpdatableRecord
    {
        internal readonly object[] Values;

        internal SqlCeUpdatableRecord(int fieldCount)
        {
            Values = new object[fieldCount];
        }

        public void SetValue(int ordinal, object value) => Values[ordinal] = value;
    }
}
