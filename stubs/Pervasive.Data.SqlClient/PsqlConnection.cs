// Stand-in for Pervasive.Data.SqlClient.PsqlConnection (Pervasive PSQL ADO.NET provider, which
// can't be had). It hands on to SQLite through Mono.Data.Sqlite: the connection string is
// SQLite's, e.g. "Data Source=/path/file.db".
using System;
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace Pervasive.Data.SqlClient
{
	public sealed class PsqlConnection : DbConnection
	{
		internal readonly SqliteConnection Inner;

		public PsqlConnection(string connectionString)
		{
			Inner = new SqliteConnection(connectionString);
		}

		public override string ConnectionString
		{
			get { return Inner.ConnectionString; }
			set { Inner.ConnectionString = value; }
		}

		public override string Database { get { return Inner.Database; } }
		/// <summary>
		/// DataSource and ServerVersion come from the SQLite connection, so they give SQLite's file
		/// and version rather than a PSQL server's.
		/// </summary>
		public override string DataSource { get { return Inner.DataSource; } }
		public override string ServerVersion { get { return Inner.ServerVersion; } }
		public override ConnectionState State { get { return Inner.State; } }

		public override void ChangeDatabase(string databaseName) { Inner.ChangeDatabase(databaseName); }
		public override void Open() { Inner.Open(); }
		public override void Close() { Inner.Close(); }

		protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
		{
			return new PsqlTransaction(this, Inner.BeginTransaction(isolationLevel));
		}

		protected override DbCommand CreateDbCommand()
		{
			PsqlCommand command = new PsqlCommand();
			command.Connection = this;
			return command;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				Inner.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
