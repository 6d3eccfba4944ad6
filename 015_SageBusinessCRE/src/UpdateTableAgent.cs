/*
 * Agent that writes a DataTable back through a DataAccessor. Activation reads the accessor,
 * command group, command name and table from its working set, then passes the last three to
 * UpdateFromDataTable.
 */
using System;

using Sage.AOF;
using Sage.Data.AOF;

namespace Sage.Business.CRE
{
	/// <summary>
	/// The attribute pairs the four working-set keys, in order, with the type name each value must
	/// have.
	/// </summary>
	[AgentInput(TableConstants.CommandDataAccessor + "," + TableConstants.CommandGroup + "," + TableConstants.CommandName + "," + TableConstants.CommandDataTable, 
		"Sage.Data.AOF.DataAccessor" + "," + "System.String" + "," + "System.String" + "," + "System.Data.DataTable")]
	public class UpdateTableAgent : Agent
	{
		public UpdateTableAgent() 
		{
		}

		protected override void OnActivate() 
		{
			DataAccessor dataAccessor = (DataAccessor)workingSet.GetValue(TableConstants.CommandDataAccessor) ;
			string commandGroup = (string)workingSet.GetValue(TableConstants.CommandGroup);
			string commandName = (string)workingSet.GetValue(TableConstants.CommandName) ;
			System.Data.DataTable dataTable = (System.Data.DataTable)workingSet.GetValue(TableConstants.CommandDataTable) ;

			//call the Data component to update
			dataAccessor.UpdateFromDataTable(commandGroup, commandName, dataTable) ;
		}
	}
}
