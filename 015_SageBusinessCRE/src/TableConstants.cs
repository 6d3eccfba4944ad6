namespace Sage.Business.CRE
{
	/// <summary>
	/// Working-set keys of the move's agents: the read/update command agents (ReadTableAgent,
	/// UpdateTableAgent, command agents) and the row agents (validate, transform, describe).
	/// </summary>
	public sealed class TableConstants
	{
		private TableConstants() {}

		public const string CommandDataAccessor = "DataAccessor";
		public const string CommandGroup = "CommandGroup";
		public const string CommandName = "CommandName";
		public const string CommandDataTable = "DataTable";

		// The row agents also read "DataRow" and "IMoveData" under these literal names.
		public const string RowDataRow = "DataRow";
		public const string RowIMoveData = "IMoveData";
		public const string RowRowIsValid = "RowIsValid";
		public const string RowFailureMessage = "FailureMessage";
	}
}
