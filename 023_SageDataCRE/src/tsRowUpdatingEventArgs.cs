using System.Data;
using System.Data.Common;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Summary description for tsRowUpdatingEventArgs.
	/// </summary>
	public class tsRowUpdatingEventArgs : System.Data.Common.RowUpdatingEventArgs
	{
		#region public functions

		/// <summary>
		/// Constructor/Destructor
		/// </summary>
		/// <param name="row"></param>
		/// <param name="command"></param>
		/// <param name="type"></param>
		/// <param name="tableMapping"></param>
		public tsRowUpdatingEventArgs(DataRow row, IDbCommand command, StatementType type, DataTableMapping tableMapping)
							    : base(row, command, type, tableMapping)
		{
		}

		#endregion
	}
}
