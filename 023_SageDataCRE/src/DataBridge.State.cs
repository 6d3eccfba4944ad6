using System.Collections;
using System.Collections.Specialized;

namespace Sage.Data.CRE
{
	public partial class DataBridge
	{
		public DataBridge()
		{
			_cachedTableCursors = new Hashtable();
			_delayFlushTables = new StringCollection();
			ResetCallState();
		}

		/// <summary>
		/// Clears what one ExecuteScan or ExecuteNonQuery call set up: parameters, lock action,
		/// action, RLS and record-window settings, update mode and filter type.
		/// </summary>
		private void ResetCallState()
		{
			_parameterHash = null;
			_lockAction = LockAction.NONE;
			_action = ActionType.SELECT;
			_rlsSettings = null;
			_rnfSettings = new DictionaryEntry(UNINITIALIZED, UNINITIALIZED);
			_updateMode = RecordUpdateMode.NORMAL;
			_filterType = FilterType.NONE;
		}
	}
}
