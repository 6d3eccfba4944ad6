// Stand-in for Pervasive.Data.SqlClient.PsqlDataAdapter and its RowUpdating event (Pervasive PSQL
// ADO.NET provider): fills and updates through PsqlCommands, raising RowUpdating with the
// PsqlCommand about to run for each row.
using System;
using System.Data;
using System.Data.Common;

namespace Pervasive.Data.SqlClient
{
	public delegate void PsqlRowUpdatingEventHandler(object sender, PsqlRowUpdatingEventArgs e);

	public sealed class PsqlRowUpdatingEventArgs : RowUpdatingEventArgs
	{
		public PsqlRowUpdatingEventArgs(DataRow row, IDbCommand command, StatementType statementType, DataTableMapping tableMapping)
			: base(row, command, statementType, tableMapping)
		{
		}

		public new PsqlCommand Command
		{
			get { return (PsqlCommand)base.Command; }
			set { base.Command = value; }
		}
	}

	public sealed class PsqlDataAdapter : DbDataAdapter, IDbDataAdapter
	{
		public event PsqlRowUpdatingEventHandler RowUpdating;

		public PsqlDataAdapter(PsqlCommand selectCommand)
		{
			SelectCommand = selectCommand;
		}

		protected override RowUpdatingEventArgs CreateRowUpdatingEvent(DataRow dataRow, IDbCommand command, StatementType statementType, DataTableMapping tableMapping)
		{
			return new PsqlRowUpdatingEventArgs(dataRow, command, statementType, tableMapping);
		}

		protected override void OnRowUpdating(RowUpdatingEventArgs value)
		{
			PsqlRowUpdatingEventHandler handler = RowUpdating;
			if (handler != null)
			{
				handler(this, (PsqlRowUpdatingEventArgs)value);
			}
		}
	}
}
