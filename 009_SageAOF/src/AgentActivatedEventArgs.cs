using System;
using Sage.Diagnostics;

namespace Sage.AOF
{
	public sealed class AgentActivatedEventArgs : EventArgs
	{
		readonly WorkingSet _workingSet;

		/// <param name="workingSet">
		///  the working set of the activated agent
		/// </param>
		public AgentActivatedEventArgs( WorkingSet workingSet )
		{
			// Rejects a null working set when the args are created.
			ArgumentValidator.ValidateNonNullReference( workingSet, "workingSet", "AfterActivateAgentHandler" );
			
			_workingSet = workingSet;
		}
		public WorkingSet WorkingSet
		{
			get { return _workingSet; }
		}
	}
}
