using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// GridDataBoundGridRemovePastedRowCommand.
	/// </summary>
	internal class GridDataBoundGridRemovePastedRowCommand : GridModelCommand
	{
		private int row;
		private GridModelDataBinder binder;

		/// <summary>
		/// The grid row index is converted once, at construction, to a binder list position, so
		/// Execute removes the record that was at that position when the command was made.
		/// </summary>
		public GridDataBoundGridRemovePastedRowCommand(GridDataBoundGrid grid, int row) : base(grid.Model)
		{
			base.SetDescription(string.Format("RemovePastedRow {0}", row));
			binder = grid.Binder;

			// convert to handle record position in binder
			this.row = binder.RowIndexToListManagerPosition(row);
		}

		public override void Execute()
		{
			int index = this.row;
			// If the user is removing the current row, back up the binding manager first
			// so that the recovery works properly
			if (binder.CurrentPosition == index)
			{
				// Step back one record when possible; when removing the first record, move forward
				// to the second instead, and with only one record leave the position alone.
				if (binder.CurrentPosition > 0)
					binder.CurrentPosition--;
				else if (binder.RecordCount > 1)
					binder.CurrentPosition = 1;
			}

			binder.RemoveRecords(index, index);
		}
	}
}
