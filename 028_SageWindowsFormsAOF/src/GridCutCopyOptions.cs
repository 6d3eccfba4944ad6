/*
 * Cut and copy options that run the base enable-mode check first. They also mark the event handled
 * when the current cell has the "Currency" cell type while editing or singly selected.
 */
using System;
using System.ComponentModel;

using Syncfusion.ComponentModel;
using Syncfusion.Windows.Forms.Grid;

using Sage.AOF;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	///	This class provides properties for configuring the cut/copy operations.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class GridCutCopyOptions : GridClipboardOptions
	{

		#region Public Methods

		internal override void EnableClipboardOperation(GridDataBoundGrid grid, GridSelectionState state, GridCutPasteEventArgs e)
		{
			// Call the base class first
			base.EnableClipboardOperation(grid, state, e);

			// The current cell must exist before its row and column index the grid.
			if ((state == GridSelectionState.Editing ||
				state == GridSelectionState.SingleCell) &&
			   (grid.CurrentCell != null && grid.CurrentCell.HasCurrentCell) &&
				(grid[grid.CurrentCell.RowIndex, grid.CurrentCell.ColIndex].CellType.Equals("Currency")))
			{
				// Result is not touched here, so it stays as the base check or the event left it.
				e.Handled = true;
			}
		}
		#endregion
	}
}
