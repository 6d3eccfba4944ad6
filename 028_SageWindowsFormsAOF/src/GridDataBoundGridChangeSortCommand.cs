namespace Sage.Windows.Forms.AOF
{
	using System;
	using System.ComponentModel;
	using Syncfusion.Windows.Forms.Grid;

	/// <summary>
	///  This command is used to reapply the sorting of a GridDataBoundGrid, either a user sort
	///  on a column or a programmatic sort applied to the bound list.
	/// </summary>
	internal class GridDataBoundGridChangeSortCommand : GridModelCommand
	{
		/// <summary>
		/// Sort state is captured at construction, so the command reapplies the order that existed
		/// when it was created.
		/// </summary>
		public GridDataBoundGridChangeSortCommand(GridDataBoundGrid grid) : base(grid.Model)
		{
			this._grid = grid;
			this.SaveSortInfo();
			this.SetDescription(String.Format("ChangeSortToColumn {0}", _sortCol));
		}

		private void SaveSortInfo()
		{
			// get the current sort column if any (user sort). 
			int sortColumn = -1;

			for (int index = this._grid.Model.Cols.HeaderCount; index < this._grid.Model.ColCount && sortColumn == -1; index++)
			{
				if (this._grid.Model[0, index].Tag is ListSortDirection)
					sortColumn = index;
			}

			// A column index at or below the header count counts as no user sort, as does -1 when
			// no header cell carries a ListSortDirection tag.
			if( sortColumn <= this._grid.Model.Cols.HeaderCount )
			{
				// there was no sort column found. This could mean that there is a programmatice sort applied
				// or that there is no sorting applied at all.
				GridBoundRecordState rs = this._grid.Binder.GetRecordStateAtRowIndex( _grid.Model.Rows.HeaderCount + 1 );

				if (rs.Table is IBindingList)
				{
					// this is a programmatic sort, so save the sort prop and dir
					this._sort = ((IBindingList)rs.Table).SortProperty;
					this._sortDirection = ((IBindingList)rs.Table).SortDirection;
				}
				else
				{
					// no sort at all, so just sort on the first col and be done
					this._sortCol = this._grid.Model.Rows.HeaderCount + 1;
				}
			}
			else
			{
				this._sortCol = sortColumn;
			}
		}

		public override void Execute()
		{
			// The constructor snapshots the sort that is active now, so pushing it before sorting
			// gives undo a command that restores the current order.
			this._grid.Model.CommandStack.Push(new GridDataBoundGridChangeSortCommand(this._grid));

			// if there was a user sort, then just sort the column
			if (this._sortCol > this._grid.Model.Cols.HeaderCount)
			{
				this._grid.SortColumn(this._sortCol);
			}
			else
			{
				GridBoundRecordState rs = this._grid.Binder.GetRecordStateAtRowIndex( _grid.Model.Rows.HeaderCount + 1 );

				if (rs.Table is IBindingList)
				{
					// this was a programmatic sort, so re-apply
					((IBindingList)rs.Table).ApplySort(this._sort, this._sortDirection);
				}
			}
		}

		private GridDataBoundGrid	_grid;
		private int					_sortCol = -1;
		private PropertyDescriptor	_sort;
		private ListSortDirection	_sortDirection;
	}
}
