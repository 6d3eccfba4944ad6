// Stand-in for Pervasive.Data.SqlClient.PsqlCommandBuilder (Pervasive PSQL ADO.NET provider):
// builds a PsqlDataAdapter's insert, update and delete commands from the select command's key
// information, with parameters @p1, @p2, ...
using System;
using System.Data;
using System.Data.Common;

namespace Pervasive.Data.SqlClient
{
	public sealed class PsqlCommandBuilder : DbCommandBuilder
	{
		public PsqlCommandBuilder(PsqlDataAdapter adapter)
		{
			DataAdapter = adapter;
		}

		/// <summary>
		/// The parameter's type is the column's type as SQLite reports it in the schema table.
		/// </summary>
		protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause)
		{
			object providerType = row[SchemaTableColumn.ProviderType];
			if (providerType is int)
			{
				parameter.DbType = (DbType)(int)providerType;
			}
		}

		protected override string GetParameterName(int parameterOrdinal) { return "@p" + parameterOrdinal; }
		protected override string GetParameterName(string parameterName) { return "@" + parameterName; }
		protected override string GetParameterPlaceholder(int parameterOrdinal) { return "@p" + parameterOrdinal; }

		protected override void SetRowUpdatingHandler(DbDataAdapter adapter)
		{
			// Called with the old adapter (which is still DataAdapter) to unhook and with the new
			// one to hook.
			if (adapter == DataAdapter)
			{
				((PsqlDataAdapter)adapter).RowUpdating -= OnRowUpdating;
			}
			else
			{
				((PsqlDataAdapter)adapter).RowUpdating += OnRowUpdating;
			}
		}

		private void OnRowUpdating(object sender, PsqlRowUpdatingEventArgs e)
		{
			RowUpdatingHandler(e);
		}
	}
}
