// Stand-in for Pervasive.Data.SqlClient.PsqlTransaction (Pervasive PSQL ADO.NET provider): a
// SQLite transaction that reports its PsqlConnection until it is committed or rolled back.
using System;
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace Pervasive.Data.SqlClient
{
	public sealed class PsqlTransaction : DbTransaction
	{
		private PsqlConnection _connection;
		internal readonly SqliteTransaction Inner;

		internal PsqlTransaction(PsqlConnection connection, SqliteTransaction inner)
		{
			_connection = connection;
			Inner = inner;
		}

		protected override DbConnection DbConnection { get { return _connection; } }

		public override IsolationLevel IsolationLevel { get { return Inner.IsolationLevel; } }

		public override void Commit()
		{
			Inner.Commit();
			_connection = null;
		}

		public override void Rollback()
		{
			Inner.Rollback();
			_connection = null;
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
