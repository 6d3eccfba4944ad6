// Stand-in for Pervasive.Data.SqlClient.PsqlCommand (Pervasive PSQL ADO.NET provider): each run
// builds a SQLite command from its text, transaction and parameters. Only CommandType.Text runs.
using System;
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace Pervasive.Data.SqlClient
{
	public sealed class PsqlCommand : DbCommand
	{
		private PsqlConnection _connection;
		private PsqlTransaction _transaction;
		private readonly PsqlParameterCollection _parameters = new PsqlParameterCollection();
		private SqliteCommand _running;

		public override string CommandText { get; set; }
		public override int CommandTimeout { get; set; } = 30;
		public override CommandType CommandType { get; set; } = CommandType.Text;
		public override bool DesignTimeVisible { get; set; }
		public override UpdateRowSource UpdatedRowSource { get; set; }

		public new PsqlParameterCollection Parameters { get { return _parameters; } }

		protected override DbConnection DbConnection
		{
			get { return _connection; }
			set { _connection = (PsqlConnection)value; }
		}

		protected override DbParameterCollection DbParameterCollection { get { return _parameters; } }

		protected override DbTransaction DbTransaction
		{
			get { return _transaction; }
			set { _transaction = (PsqlTransaction)value; }
		}

		protected override DbParameter CreateDbParameter() { return new PsqlParameter(); }

		public override void Cancel()
		{
			SqliteCommand running = _running;
			if (running != null)
			{
				running.Cancel();
			}
		}

		/// <summary>
		/// SQLite prepares a statement when it runs, so there is nothing to do ahead.
		/// </summary>
		public override void Prepare() {}

		protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
		{
			return CreateSqliteCommand().ExecuteReader(behavior);
		}

		public override int ExecuteNonQuery()
		{
			using (SqliteCommand command = CreateSqliteCommand())
			{
				return command.ExecuteNonQuery();
			}
		}

		public override object ExecuteScalar()
		{
			using (SqliteCommand command = CreateSqliteCommand())
			{
				return command.ExecuteScalar();
			}
		}

		private SqliteCommand CreateSqliteCommand()
		{
			if (CommandType != CommandType.Text)
			{
				throw new NotSupportedException("The SQLite stand-in for Pervasive.Data.SqlClient runs text commands only, not " + CommandType + ".");
			}
			if (_connection == null)
			{
				throw new InvalidOperationException("The command has no connection.");
			}

			SqliteCommand command = _connection.Inner.CreateCommand();
			command.CommandText = CommandText;
			command.CommandTimeout = CommandTimeout;
			if (_transaction != null)
			{
				command.Transaction = _transaction.Inner;
			}
			// Only each parameter's name, DbType and value reach SQLite. Direction and Size are
			// not passed on, so output and return-value parameters come back unchanged here,
			// whereas an ADO.NET provider fills them in after the run.
			foreach (PsqlParameter parameter in _parameters)
			{
				SqliteParameter inner = new SqliteParameter(parameter.ParameterName, parameter.DbType);
				inner.Value = parameter.Value != null ? parameter.Value : DBNull.Value;
				command.Parameters.Add(inner);
			}
			_running = command;
			return command;
		}
	}
}
