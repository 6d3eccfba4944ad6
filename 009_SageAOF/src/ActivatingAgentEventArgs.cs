/*
 * Carries the working set of an agent about to activate to Activating subscribers, and lets any of
 * them stop activation by setting CancelActivate, which Agent.OnBeforeActivate reads back after
 * raising the event.
 */
using System;
using Sage.Diagnostics;

namespace Sage.AOF
{
	public sealed class ActivatingAgentEventArgs : EventArgs
	{
		private bool _cancelActivate;
		readonly WorkingSet _workingSet;

		/// <param name="workingSet">
		///  the working set of the agent being activated
		/// </param>
		public ActivatingAgentEventArgs( WorkingSet workingSet )
		{
			ArgumentValidator.ValidateNonNullReference( workingSet, "workingSet", "BeforeActivateAgentEventArgs" );

			_workingSet = workingSet;
		}
		public bool CancelActivate
		{
			get { return _cancelActivate; }
			set { _cancelActivate = value; }
		}

		public WorkingSet WorkingSet
		{
			get { return _workingSet; }
		}
	}
}
