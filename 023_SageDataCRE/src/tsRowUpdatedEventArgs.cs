using System.Data;
using System.Data.Common;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Used to determine the update for a specific row.
	/// </summary>
	public class tsRowUpdatedEventArgs : System.Data.Common.RowUpdatedEventArgs
	{
		#region public functions

		/// <summary>
		/// Constructor/Destructor
		/// </summary>
		/// <param name="row"></param>
		/// <param name="command"></param>
		/// <param name="type"></param>
		/// <param name="tableMapping"></param>
		public tsRowUpdatedEventArgs(DataRow row, IDbCommand command, StatementType type, DataTableMapping tableMapping)
			: base(row, command, type, tableMapping)
		{
		}

		#endregion
	}
}
