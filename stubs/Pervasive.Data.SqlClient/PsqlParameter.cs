// Stand-in for Pervasive.Data.SqlClient.PsqlParameter (Pervasive PSQL ADO.NET provider): the
// values a command hands to SQLite when it runs.
using System;
using System.Data;
using System.Data.Common;

namespace Pervasive.Data.SqlClient
{
	public sealed class PsqlParameter : DbParameter
	{
		public override DbType DbType { get; set; } = DbType.String;
		public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
		public override bool IsNullable { get; set; }
		public override string ParameterName { get; set; } = string.Empty;
		public override int Size { get; set; }
		public override string SourceColumn { get; set; } = string.Empty;
		public override bool SourceColumnNullMapping { get; set; }
		public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
		public override object Value { get; set; }

		public override void ResetDbType() { DbType = DbType.String; }
	}
}
