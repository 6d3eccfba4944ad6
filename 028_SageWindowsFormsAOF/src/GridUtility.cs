namespace Sage.Windows.Forms.AOF
{
	using System;
	using System.Collections.Specialized;
	using System.Windows.Forms;
	using System.Collections;
	using Sage.AOF;
	using Syncfusion.Windows.Forms.Grid;

	// disable the warning 1591 that says public classes and members don't have XML comments
#pragma warning disable 1591
	public class GridUtility
	{
        private const int UndefinedRowCol = -1;

		private GridDataBoundGrid _grid = null;
		public GridDataBoundGrid Grid
		{
			get { return this._grid; }
			set { this._grid = value; }
		}
		
		public void RebuildColumnNameHash()
		{
			this._columnNameToIndexHash.Clear();

			if (this._grid != null)
			{
				// Column names are read from header row 0 for columns 1 through ColCount.
				for (int i = 1; i < this._grid.Model.ColCount + 1; i++)
				{
					string colName = this._grid.Model[0, i].Text;
					if (colName != null && colName.Length > 0)
						this._columnNameToIndexHash.Add(colName, i);
				}
			}
		}

		public int GetColumnIndex(string name)
		{
			// Unboxing throws when the name is missing, because the Hashtable lookup returns null;
			// call RebuildColumnNameHash after headers change.
			return (int)this._columnNameToIndexHash[name];
		}

		public int GetSelectedColumn()
		{
			return _selectedColumn;
		}

		public int GetSelectedRow()
		{
			return _selectedRow;
		}

		public ArrayList GetSelectedColumns()
		{
			if(this._grid==null)
			{ 
				throw new ArgumentException(StringTable.GetString("NeedGrid"));
			}
			ArrayList columns = new ArrayList();
			foreach (GridRangeInfo info in this._grid.Selections)
			{
				if (info.IsCols || info.IsTable)
				{
					int begin = info.Left;
					int end = info.Right;

					if (info.IsTable)
					{
						// A whole-table selection starts at column 0, so the row header column is
						// included.
						begin = 0;
						end = this._grid.Model.ColCount;
					}

					for (int i = begin; i < end + 1; i++)
					{
						if (!columns.Contains(i))
							columns.Add(i);
					}
				}
				else
				{
					// Any range that is neither whole columns nor the table makes the result null
					// rather than a partial list.
					columns = null;
					break;
				}
			}
			return columns;
		}

		public ArrayList GetSelectedRows()
		{
			if(this._grid==null)
			{ 
				throw new ArgumentException(StringTable.GetString("NeedGrid"));
			}
			ArrayList rows = new ArrayList();
			foreach (GridRangeInfo info in this._grid.Selections)
			{
				if (info.IsRows || info.IsTable)
				{
					int begin = info.Top;
					int end = info.Bottom;

					if (info.IsTable)
					{
						begin = 0;
						end = this._grid.Model.RowCount;
					}

                    for (int i = begin ; i <= end ; i++)
					{
						if (!rows.Contains(i))
							rows.Add(i);
					}
				}
				else
				{
					// Any range that is neither whole rows nor the table makes the result null.
					rows = null;
					break;
				}
			}
			return rows;
		}

		public GridSelectionState CheckState()
		{
			if (this._grid == null)
			{
				throw new ArgumentException(StringTable.GetString("GridRequired"));
			}

			GridSelectionState state = GridSelectionState.Nothing;
			
			// Transitioning between rows or columns as a cursor moves through a grid with some already selected
			// is giving a wrong state as result of being between things. Just return editing.
			if (_grid.CurrentCell.IsEditing && _grid.Selections.Ranges.Count == 0)
			{
				return GridSelectionState.Editing;
			}

			ArrayList ranges = new ArrayList();
			ArrayList rangeType = new ArrayList();

			GridModelSelections modelSelections = this._grid.Selections;

			foreach (GridRangeInfo range in modelSelections.Ranges)
			{
				if (range.IsTable)
				{
					return GridSelectionState.EntireTable;
				}
			}

			int singleColumnIndex = UndefinedRowCol;

			foreach (GridRangeInfo range in modelSelections.Ranges)
			{
				GridSelectionState selectionState = GridSelectionState.Nothing;
				
				// Duplicate ranges are skipped, so the same range selected twice still counts as
				// one row or one column.
				if (!InList(range,ranges))
				{
					ranges.Add(range);
					if (range.IsRows)
					{
						selectionState = GridSelectionState.MultipleRows;
						if (range.Top == range.Bottom)
						{
							selectionState = GridSelectionState.OneRow;
							_selectedRow = range.Top;
						}
					}
					else if (range.IsCols)
					{
						selectionState = GridSelectionState.MultipleColumns;
						if (range.Left == range.Right)
						{
							selectionState = GridSelectionState.OneColumn;
							_selectedColumn = range.Left;
						}
					}
					else if (range.IsCells)
					{
						selectionState = GridSelectionState.GridSection;
						// Only the first one-cell range becomes SingleCell; a later one-cell range
						// falls through to CellsInColumn, and becomes GridSection if it lies in a
						// different column.
						if (range.Left == range.Right && range.Top == range.Bottom && singleColumnIndex == UndefinedRowCol)
						{
							selectionState = GridSelectionState.SingleCell;
							singleColumnIndex = range.Left;
						}
						else if (range.Left == range.Right)
						{
							selectionState = GridSelectionState.CellsInColumn;
							if (singleColumnIndex == UndefinedRowCol)
							{
								singleColumnIndex = range.Left;
							}
							else if (range.Left != singleColumnIndex)
							{
								selectionState = GridSelectionState.GridSection;
							}
						}
					}
					rangeType.Add(selectionState);
				}
			}

			// special cases. at this point the types of ranges are
			// MultipleRows, OneRow, MultipleColumns, OneColumn, SingleCell, CellsInColumn and GridSection.
			// We have to analyze the degenerate cases of OneRow and OneColumn to see if the could in fact
			// really be a MultipleXXXX

			if (ranges.Count == 0)
			{
				// then there are no ranges selected and the field must have focus
				state = GridSelectionState.SingleCell;
			}
			else
			{
			#region determine ranges

				// Folding starts from the first distinct range and merges each later range into
				// it; any mix other than columns with columns, rows with rows, or cells confined
				// to one column ends as GridSection.
				GridSelectionState ranState = (GridSelectionState) rangeType[0];
				

				bool probablyNotGridSection = true;

				for (int i = 1; i < rangeType.Count; i++)
				{
					bool firstIsRow = ranState == GridSelectionState.OneRow || ranState == GridSelectionState.MultipleRows;
					bool secondIsRow = ((GridSelectionState) rangeType[i]) == GridSelectionState.OneRow || ((GridSelectionState) rangeType[i]) == GridSelectionState.MultipleRows;
					
					bool firstIsColumn = ranState == GridSelectionState.OneColumn || ranState == GridSelectionState.MultipleColumns;
					bool secondIsColumn = ((GridSelectionState) rangeType[i]) == GridSelectionState.OneColumn || ((GridSelectionState) rangeType[i]) == GridSelectionState.MultipleColumns;

					// if both are columns, the state is multi columns
					if (firstIsColumn && secondIsColumn)
					{
						ranState = GridSelectionState.MultipleColumns;
					}
					// if both are rows, the state is multi rows
					else if (firstIsRow && secondIsRow)
					{
						ranState = GridSelectionState.MultipleRows;
					}
					// if the first is a single cell or cells in a column and the next is cells in a column then state is cells in column
					else
					{
						if( (ranState == GridSelectionState.SingleCell || ranState == GridSelectionState.CellsInColumn) && ((GridSelectionState)rangeType[i] == GridSelectionState.CellsInColumn) )
						{
							ranState = GridSelectionState.CellsInColumn;
						}
						else
						{
							// if not MultipleColumns, MultipleRows or CellsInColumn then its a grid section
							// because we don't support multiple selections other than the allowed ones
							probablyNotGridSection = false;
							break;
						}
					}
				}

				if (!probablyNotGridSection)
				{
					state = GridSelectionState.GridSection;
				}
				else
				{
					state = ranState;
				}
			#endregion
			}

			// The cached row and column indexes stay valid only when the final state is OneRow or
			// OneColumn, so any other result resets them to -1.
			if (state != GridSelectionState.OneColumn)
			{
				_selectedColumn = UndefinedRowCol;
			}
			if (state != GridSelectionState.OneRow)
			{
				_selectedRow = UndefinedRowCol;
			}

			return state;
		}

		private static bool InList(GridRangeInfo range, ArrayList list)
		{
			bool result = false;
			foreach (GridRangeInfo info in list)
			{
				if (info.Top == range.Top && info.Bottom == range.Bottom && info.Left == range.Left && info.Right == range.Right)
				{
					result = true;
					break;
				}
			}
			return result;
		}
		
		public ArrayList GetHiddenColumnIndexes()
		{
			if (this._grid == null)
			{
				throw new ArgumentException(StringTable.GetString("GridRequired"));
			}

			ArrayList indexes = new ArrayList();
			// The bools start at column 1, so element i maps to column i+1; ColCount+1 entries
			// give one index past ColCount.
			bool[] hidden = this._grid.Model.HideCols.GetRange(1, this._grid.Model.ColCount + 1);
			for (int i = 0; i < hidden.Length; i++)
			{
				if (hidden[i])
				{
					indexes.Add(i+1);
				}
			}
			return indexes;
		}

		public ArrayList GetVisibleColumnIndexes()
		{
			if (this._grid == null)
			{
				throw new ArgumentException(StringTable.GetString("GridRequired"));
			}

			ArrayList indexes = new ArrayList();
			bool[] hidden = this._grid.Model.HideCols.GetRange(1, this._grid.Model.ColCount);
			for (int i = 0; i < hidden.Length; i++)
			{
				if (!hidden[i])
				{
					indexes.Add(i+1);
				}
			}
			return indexes;
		}

		public bool IsInCollection(int index, StringCollection collection)
		{
			if (collection == null)
			{
				return false;
			}

			if (this._grid == null)
			{
				throw new ArgumentException(StringTable.GetString("NeedGrid"));
			}
			
			foreach (string colName in collection)
			{
				int i = this._grid.DataBoundGridModel.NameToColIndex(colName);
				if (index==i)
				{
					return true;
				}
			}

			return false;
		}

		public ArrayList TranslateNamesToIds(StringCollection names)
		{
			if (names == null)
			{
				return new ArrayList();//return empty.
			}

			if (this._grid == null)
			{
				throw new ArgumentException(StringTable.GetString("NeedGridForTranslations"));
			}
			
			ArrayList indexes = new ArrayList();
			foreach (string colName in names)
			{
				int i = this._grid.DataBoundGridModel.NameToColIndex(colName);
				indexes.Add(i);
			}//closing foreach
			return indexes;
		}

		public string GetNameForId(int id, StringCollection names)
		{
			if (names == null)
			{
				return "";//return empty.
			}

			if (this._grid == null)
			{
				throw new ArgumentException(StringTable.GetString("NeedGridForTranslations"));
			}
			
			foreach (string colName in names)
			{
				int i = this._grid.DataBoundGridModel.NameToColIndex(colName);
				if (i == id)
				{
					return colName;
				}
			}//closing foreach
			return "";
		}
		
		/// <summary>Determines whether the given control is the grid or a child of the grid.</summary>
		/// <param name="control">The control to test.</param>
		/// <returns>True if control is the grid or a child of the grid.</returns>
		public bool IsRelatedControl(Control control)
		{
			if (this._grid == null)
				return false;

			if (!this._grid.Visible)
				return false;

			// Contains also matches nested child controls such as an active cell editor.
			if (control == this._grid || this._grid.Contains(control))
				return true;

			return false;  // Control not 'part' of grid.
		}

		private Hashtable _columnNameToIndexHash = new Hashtable();
		private int _selectedColumn = UndefinedRowCol;
		private int _selectedRow = UndefinedRowCol;
	}
}
