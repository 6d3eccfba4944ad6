/*
 * Connects a GridDataBoundGrid to a best fit agent. OnActivate reads the grid, and the control
 * extender if one is named, from the working set and hooks KeyPress. Each printable key raises
 * BestFit with the grid as the sender. The adapter methods translate between record positions and
 * grid row indexes through the grid's Binder. None of them use their object argument, and all of
 * them depend on OnActivate having set _grid first.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Sage.AOF;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// The best fit adapter of a GridDataBoundGrid: the keys typed in the grid go to the best fit
	/// agent, which looks among the values the grid shows in its sorted column (else the current
	/// cell's column) and makes the row found current.
	/// </summary>
	[Category("Grid"), Description("Lets a best fit agent find rows of a grid by the keys typed.")]
	public class GridBestFitAdapterAgent : Agent, IBestFitAdapter
	{
		private string _gridName = "Grid";
		private string _controlExtender = "";
		private GridDataBoundGrid _grid;
		private AgentControlExtender _extender;

		public event BestFitHandler BestFit;

		protected override void OnActivate()
		{
			_grid = (GridDataBoundGrid)workingSet.GetValue(_gridName);
			// The extender is optional. An empty name, or a name not found in the working set,
			// leaves _extender null, and then GetSourceTableName returns "".
			if (_controlExtender != null && _controlExtender.Length > 0 && workingSet.Contains(_controlExtender))
			{
				_extender = (AgentControlExtender)workingSet.GetValue(_controlExtender);
			}
			_grid.KeyPress += new KeyPressEventHandler(Grid_KeyPress);
		}

		[Category("Agent Properties"), Description("The name of the grid that will be found in the workingset")]
		public string GridName
		{
			get { return _gridName; }
			set { _gridName = value; }
		}

		[Category("Agent Properties"), Description("The name of the control extender as it appears in the working set")]
		public string ControlExtender
		{
			get { return _controlExtender; }
			set { _controlExtender = value; }
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && _grid != null)
			{
				// A new delegate for the same target and method compares equal, so this removes
				// the handler added in OnActivate.
				_grid.KeyPress -= new KeyPressEventHandler(Grid_KeyPress);
			}
		}

		#region IBestFitAdapter Members
		public int GetCurrentRowIndex(object o)
		{
			return _grid.Binder.RowIndexToPosition(_grid.CurrentCell.RowIndex);
		}

		public void SetCurrentRowIndex(object o, int index)
		{
			int row = _grid.Binder.PositionToRowIndex(index);
			// Column 0 is the row header, so when no data column is current the cursor moves to
			// column 1.
			int col = _grid.CurrentCell.ColIndex > 0 ? _grid.CurrentCell.ColIndex : 1;
			_grid.CurrentCell.MoveTo(row, col);
			// The old selection is replaced by the whole row that was found.
			_grid.Selections.Clear();
			_grid.Selections.Add(GridRangeInfo.Row(row));
			_grid.CurrentCell.ScrollInView();
		}

		public int GetRowCount(object o)
		{
			return _grid.Binder.RecordCount;
		}

		public string GetRowValue(object o, int rowIndex)
		{
			int col = _grid.DataBoundGridModel.NameToColIndex(GetCurrentFieldName(o));
			// A value of zero or less means the field name matched no grid column, for example
			// because GetCurrentFieldName returned "". The empty string returned then matches no
			// typed key.
			if (col <= 0)
			{
				return "";
			}
			return _grid.Model[_grid.Binder.PositionToRowIndex(rowIndex), col].FormattedText;
		}

		public string GetSourceTableName(object o)
		{
			return _extender == null ? "" : _extender.GetSourceTableName(_grid);
		}

		/// <summary>
		/// The mapping name of the sorted column, else of the current cell's column, else of the
		/// first column.
		/// </summary>
		public string GetCurrentFieldName(object o)
		{
			int col = -1;
			// A header cell in row 0 whose Tag is a ListSortDirection marks the sorted column, and
			// the loop stops at the first one found. For example, with ColCount 5 and column 3
			// tagged, col becomes 3.
			for (int i = 1; i <= _grid.Model.ColCount && col == -1; i++)
			{
				if (_grid.Model[0, i].Tag is ListSortDirection)
				{
					col = i;
				}
			}
			if (col == -1)
			{
				col = _grid.CurrentCell.ColIndex > 0 ? _grid.CurrentCell.ColIndex : 1;
			}
			int field = _grid.Binder.ColIndexToField(col);
			// A column that maps to no bound column gives "".
			return field >= 0 && field < _grid.GridBoundColumns.Count ? _grid.GridBoundColumns[field].MappingName : "";
		}
		#endregion

		private void Grid_KeyPress(object sender, KeyPressEventArgs e)
		{
			// Control characters such as Backspace or Enter are not passed to the agent.
			if (BestFit != null && !char.IsControl(e.KeyChar))
			{
				BestFit(_grid, new BestFitEventArgs(e));
			}
		}
	}
}
