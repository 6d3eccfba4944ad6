// Stand-in for SQL Server Compact's SqlCeConnection: the .sdf file named by "Data Source" is
// opened as a SQLite database through Mono.Data.Sqlite.
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public class SqlCeConnection : DbConnection
    {
        static SqlCeConnection()
        {
            SqlCeFunctions.Register();
        }

        string connectionString = "";
        string dataSource = "";

        internal SqliteConnection Inner { get; } = new SqliteConnection();

        // Open transaction of an updatable result set; committed when the connection closes.
        internal SqliteTransaction Pending { get; private set; }

        // Reads "Data Source = <path>;Max Database Size = 4090;". Other keys are for the engine's
        // sizing and have no meaning here. Backslashes become '/' on Unix, as MONO_IOMAP does for files.
        public override string ConnectionString
        {
            get { return connectionString; }
            set
            {
                connectionString = value ?? "";
                var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
                object source;
                dataSource = builder.TryGetValue("Data Source", out source) ? Convert.ToString(source).Trim() : "";
                if (Path.DirectorySeparatorChar == '/') dataSource = dataSource.Replace('\\', '/');
                // Like the real engine, a missing file is an error rather than a new empty database.
                Inner.ConnectionString = new SqliteConnectionStringBuilder { DataSource = dataSource, FailIfMissing = true }.ConnectionString;
            }
        }

        public override string Database => dataSource;
        public override string DataSource => dataSource;
        public override string ServerVersion => Inner.ServerVersion;
        public override ConnectionState State => Inner.State;

        public override void Open()
        {
            Inner.Open();
            scales = null;
        }

        Dictionary<string, int> scales;

        // Declared scale of each numeric(p,s)/decimal(p,s) column of the database, by column name.
        internal Dictionary<string, int> Scales
        {
            get
            {
                if (scales != null) return scales;
                scales = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
                using (var columns = new SqliteCommand("SELECT c.name, c.type FROM sqlite_master t, pragma_table_info(t.name) c WHERE t.type = 'table'", Inner))
                using (var reader = columns.ExecuteReader())
                    while (reader.Read())
                    {
                        int scale = SqlCeDialect.Scale(reader.GetString(1));
                        if (scale >= 0) scales[reader.GetString(0)] = scale;
                    }
                return scales;
            }
        }

        public override void Close()
        {
            if (Pending != null)
            {
                Pending.Commit();
                Pending = null;
            }
            // Commands and readers the program leaves to the garbage collector finalize their
            // native statements on the finalizer thread; doing that before the native close keeps
            // it from running at the same time (seen to abort the process in free()).
            GC.Collect();
            GC.WaitForPendingFinalizers();
            Inner.Close();
        }

        public override void ChangeDatabase(string databaseName) => Inner.ChangeDatabase(databaseName);
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => Inner.BeginTransaction(isolationLevel);
        protected override DbCommand CreateDbCommand() => new SqlCeCommand { Connection = this };

        internal SqliteTransaction BeginPending()
        {
            if (Pending == null) Pending = Inner.BeginTransaction();
            return Pending;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Close();
                Inner.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
