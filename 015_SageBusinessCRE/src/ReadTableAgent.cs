using System.Data;
using Sage.AOF;
using Sage.Data.AOF;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Reads a table through the DataAccessor in the working set: the command CommandName of the
	/// group CommandGroup (the accessor's default group when there is none), with the values of
	/// the WorkingSet "Parameters" when given; the table goes to DataTable.
	/// </summary>
	public class ReadTableAgent : Agent
	{
		protected override void OnActivate()
		{
			DataAccessor dataAccessor = (DataAccessor)workingSet.GetValue(TableConstants.CommandDataAccessor);
			string commandName = (string)workingSet.GetValue(TableConstants.CommandName);
			string commandGroup = workingSet.Contains(TableConstants.CommandGroup) ? (string)workingSet.GetValue(TableConstants.CommandGroup) : dataAccessor.DefaultCommandGroup;
			WorkingSet parameters = workingSet.Contains("Parameters") ? (WorkingSet)workingSet.GetValue("Parameters") : null;

			DataTable table = parameters != null
				? dataAccessor.GetDataTable(commandGroup, commandName, parameters)
				: dataAccessor.GetDataTable(commandGroup, commandName);
			workingSet.SetValue(TableConstants.CommandDataTable, table);
		}
	}
}
