/*
 * Writes one value from the working set to the Solvinor log when activated. OnActivate looks up
 * the entry named by LogWorkingSetKey and, if it exists, passes its string form to WriteStringLog,
 * which sends it under TaskName.
 */
using System;
using System.Data;

using Sage.AOF;

using Sage.GoldInterop;

using Sage.Diagnostics;

namespace Sage.Business.CRE
{
	public class SolvinorLogWriterAgent : Agent
	{
		public SolvinorLogWriterAgent()
		{}

		public SolvinorLogWriterAgent(string instanceName)
		{
			InstanceName = instanceName;
		}

		#region Agent Overrides
		protected override void OnActivate()
		{
			// An empty key skips the lookup, so an unconfigured agent writes nothing.
			if (LogWorkingSetKey.Length > 0 && workingSet.Contains(LogWorkingSetKey))
			{
				WriteStringLog(workingSet.GetValue(LogWorkingSetKey).ToString());
			}
		}
		#endregion

		#region Agent Properties
		private string _logName = "";
		public string LogWorkingSetKey
		{
			get { return _logName; }
			set { _logName = value; }
		}

		private string _taskName = "";
		public string TaskName
		{
			get { return _taskName; }
			set { _taskName = value; }
		}
		#endregion

		#region Implementation
		private void WriteStringLog(string strLog)
		{
			tsxCore.WriteToSolvinorLog(TaskName, "\n" + strLog);
		}
		#endregion
	}
}
