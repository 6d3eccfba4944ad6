// Stand-in for SQL Server Compact's SqlCeCommand: the T-SQL text is rewritten for SQLite
// (SqlCeDialect) and run by a Mono.Data.Sqlite command; TableDirect names a table.
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public class SqlCeCommand : DbCommand
    {
        readonly SqliteCommand inner = new SqliteCommand();

        public new SqlCeConnection Connection { get; set; }
        public override string CommandText { get; set; } = "";
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override int CommandTimeout { get; set; }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }

        protected override DbConnection DbConnection
        {
            get { return Connection; }
            set { Connection = (SqlCeConnection)value; }
        }

        protected override DbTransaction DbTransaction { get; set; }
        protected override DbParameterCollection DbParameterCollection => inner.Parameters;

        public new SqlCeDataReader ExecuteReader() => (SqlCeDataReader)base.ExecuteReader();

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => new SqlCeDataReader(Ready().ExecuteReader(behavior));

        public override object ExecuteScalar() => Ready().ExecuteScalar();

        public override int ExecuteNonQuery() => Ready().ExecuteNonQuery();

        // Only the form the program uses: TableDirect with Updatable, to insert rows into the named table.
        public SqlCeResultSet ExecuteResultSet(ResultSetOptions options)
        {
            if (CommandType != CommandType.TableDirect) throw new NotSupportedException("ExecuteResultSet needs CommandType.TableDirect.");
            return new SqlCeResultSet(Connection, CommandText.Trim());
        }

        SqliteCommand Ready()
        {
            inner.Connection = Connection.Inner;
            inner.Transaction = Connection.Pending;
            inner.CommandText = CommandType == CommandType.TableDirect
                ? "SELECT * FROM \"" + CommandText.Trim() + "\""
                : SqlCeDialect.ToSqlite(CommandText, Connection.Scales);
            return inner;
        }

        public override void Cancel() => inner.Cancel();
        /// <summary>
        /// This stub's Prepare does nothing, while SQL Server Compact's SqlCeCommand.Prepare makes
        /// a prepared (compiled) form of the command on the data source.
        /// </summary>
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() => inner.CreateParameter();

        protected override void Dispose(bool disposing)
        {
            if (disposing) inner.Dispose();
            base.Dispose(disposing);
        }
    }
}
