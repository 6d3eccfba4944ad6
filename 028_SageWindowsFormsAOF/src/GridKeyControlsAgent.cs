/*
 * Makes arrow and Tab keys wrap the current cell between the end of one row and the start of the
 * next, in a grid read from the working set. OnActivate looks the grid up by name and attaches the
 * key handlers. Arrow wrapping happens on KeyDown and Tab wrapping on KeyUp. Both treat column 1
 * as the first column and Model.ColCount as the last.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;

using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;

using Sage.AOF;
using Sage.Messaging;

namespace Sage.Windows.Forms.AOF
{
    [AgentInput("Grid", "Syncfusion.Windows.Forms.Grid.GridControlBase"),
	Description("Sets current cell to other side of grid when user tabs or arrows past edge of grid."),
	Category("Grid")]
	public class GridKeyControlsAgent : Agent
	{
		private string _gridName = "Grid";
		private GridControlBase _grid = null;

		#region Agent Commands
		protected override void OnActivate()
		{
			try
			{
				_grid = (GridControlBase)this.workingSet.GetValue(_gridName);
				AddEventHandlers();
			}
			catch(Exception ex)
			{
				throw new ArgumentException(string.Format("KeyWrapperCaps: Error attempting to retrieve or connect to grid component: {0}", ex.Message));
			}
		}
		#endregion

        [CategoryAttribute("Agent Properties"),
        Description("The name of the grid that will be found in the workingset")]
		public string Grid
		{
			get{return this._gridName;}
			set{_gridName = value;}
		}

		#region Local Methods
		private void grid_KeyDown(object sender, KeyEventArgs e)
		{
			if(_grid.CurrentCell.ColIndex == 1 && e.KeyCode == Keys.Left)
			{
				_grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex - 1, _grid.Model.ColCount+1);
				_grid.CurrentCell.ScrollInView();
			}
			else if(_grid.CurrentCell.ColIndex == _grid.Model.ColCount && e.KeyCode == Keys.Right && _grid.CurrentCell.RowIndex < _grid.Model.RowCount - 1)
			{
				// Right wraps only while the current row is below RowCount - 1, so the final row
				// does not wrap.
				_grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex + 1, 1);
				_grid.CurrentCell.ScrollInView();
				// After column 1 has been scrolled into view, the current cell is moved to column
				// 0 of that same row.
				_grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex, 0);
			}
		}
		
		private void grid_KeyUp(object sender, KeyEventArgs e)
		{
            if (_grid.CurrentCell.ColIndex == _grid.Model.ColCount && e.KeyCode == Keys.Tab && e.Shift == false)
            {
                // Tab from the last column of the row at RowCount - 1 stays put; earlier rows wrap
                // to column 1 of the next row.
                if (_grid.CurrentCell.RowIndex < _grid.Model.RowCount - 1)
                {
                    _grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex + 1, 1);
                    _grid.CurrentCell.ScrollInView();
                }
            }
            else if (_grid.CurrentCell.ColIndex == 1 && e.KeyCode == Keys.Tab && e.Shift == true)
            {
                // Shift+Tab at column 1 goes back to the last column of the previous row.
                _grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex - 1, _grid.Model.ColCount);
                _grid.CurrentCell.ScrollInView();
            }
		}

		private void AddEventHandlers()
		{
			_grid.KeyDown+=new KeyEventHandler(grid_KeyDown);
            _grid.KeyUp+=new KeyEventHandler(grid_KeyUp);
		}
		#endregion
	}
}
