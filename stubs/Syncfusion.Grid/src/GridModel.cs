// Stand-in for the parts of Syncfusion.Windows.Forms.Grid.GridDataBoundGrid (Syncfusion.Grid)
// that 008_HMDARAW and 041_weldeVik reach through its properties: Model (ColWidths, RowHeights,
// Options, hidden rows, RowCount), Binder, CurrentCell, Selections, Properties and ViewLayout.
// Indexes are grid rows and columns (row 0 the column header row, column 0 the row header).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridModel
    {
        private readonly GridDataBoundGrid _grid;

        internal GridModel(GridDataBoundGrid grid)
        {
            _grid = grid;
            ColWidths = new GridColWidths(grid);
            RowHeights = new GridRowHeights(grid);
            Rows = new GridModelRowColOperations(grid);
        }

        public GridColWidths ColWidths { get; }

        public GridRowHeights RowHeights { get; }

        public GridModelOptions Options { get; } = new GridModelOptions();

        public GridModelRowColOperations Rows { get; }

        // The last grid row: one per item of the bound list, hidden ones included.
        public int RowCount => _grid.Rows.Count;
    }

    // Kept only: see GridWrapCellBehavior.
    public class GridModelOptions
    {
        public bool WrapCell { get; set; }

        public GridWrapCellBehavior WrapCellBehavior { get; set; }
    }

    public class GridModelRowColOperations
    {
        internal GridModelRowColOperations(GridDataBoundGrid grid)
        {
            Hidden = new GridModelHideRowColsIndexer(grid);
        }

        public GridModelHideRowColsIndexer Hidden { get; }
    }

    // Whether a grid row is hidden; row 0 is the column header row.
    public class GridModelHideRowColsIndexer
    {
        private readonly GridDataBoundGrid _grid;

        internal GridModelHideRowColsIndexer(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        public bool this[int rowIndex]
        {
            get { return rowIndex == 0 ? !_grid.ColumnHeadersVisible : !_grid.Rows[rowIndex - 1].Visible; }
            set
            {
                if (rowIndex == 0)
                    _grid.ColumnHeadersVisible = !value;
                else
                    _grid.Rows[rowIndex - 1].Visible = !value;
            }
        }
    }

    public class GridViewLayout
    {
        private readonly GridDataBoundGrid _grid;

        internal GridViewLayout(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        // The cell's rectangle in the grid's client coordinates, as far as it is shown; the
        // flag is kept only.
        public Rectangle RangeInfoToRectangle(GridRangeInfo range, bool margins, GridCellSizeKind sizeKind)
        {
            return _grid.GetCellDisplayRectangle(range.Left - 1, range.Top - 1, false);
        }
    }

    public class GridColWidths
    {
        private readonly GridDataBoundGrid _grid;

        internal GridColWidths(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        // Width of the bound column with this MappingName. A name that no column maps is passed
        // over (frmLarSearch sets "minority_population", which no column has) and reads as 0.
        public int this[string mappingName]
        {
            get { return _grid.GridBoundColumns.Find(mappingName)?.Column.Width ?? 0; }
            set
            {
                GridBoundColumn column = _grid.GridBoundColumns.Find(mappingName);
                if (column != null)
                    column.Column.Width = value;
            }
        }

        // Fits every shown column to its header and all its cells; only the whole table
        // (GridRangeInfo.Table) is taken.
        public void ResizeToFit(GridRangeInfo range)
        {
            if (!range.IsTable)
                throw new NotSupportedException("ResizeToFit takes GridRangeInfo.Table only.");
            _grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
        }
    }

    public class GridRowHeights
    {
        private readonly GridDataBoundGrid _grid;

        internal GridRowHeights(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        // Row 0 is the column header row.
        public int this[int rowIndex]
        {
            get { return rowIndex == 0 ? _grid.ColumnHeadersHeight : _grid.Rows[rowIndex - 1].Height; }
            set
            {
                if (rowIndex == 0)
                    _grid.ColumnHeadersHeight = value;
                else
                    _grid.Rows[rowIndex - 1].Height = value;
            }
        }
    }

    // Passes on the change events of the list the grid is bound to, after the grid has taken
    // them in.
    public class GridBinder
    {
        private CurrencyManager _currencyManager;

        public event ListChangedEventHandler BindingListChanged;

        internal void Attach(CurrencyManager currencyManager)
        {
            if (_currencyManager != null)
                _currencyManager.ListChanged -= OnListChanged;
            _currencyManager = currencyManager;
            if (_currencyManager != null)
                _currencyManager.ListChanged += OnListChanged;
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            BindingListChanged?.Invoke(this, e);
        }
    }

    public class GridCurrentCell
    {
        private readonly GridDataBoundGrid _grid;

        internal GridCurrentCell(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        // Grid row of the current cell; -1 when there is none.
        public int RowIndex => _grid.CurrentCellAddress.Y >= 0 ? _grid.CurrentCellAddress.Y + 1 : -1;

        // Makes the cell current, raising CurrentCellMoving; false when it did not move.
        public bool MoveTo(int rowIndex, int colIndex)
        {
            return _grid.MoveCurrentCellTo(rowIndex, colIndex, false);
        }

        // Makes the cell current, raising CurrentCellActivating.
        public void Activate(int rowIndex, int colIndex)
        {
            _grid.MoveCurrentCellTo(rowIndex, colIndex, true);
        }

        // Makes the cell current without raising the current-cell events.
        public void SetPositionNoActivate(int rowIndex, int colIndex)
        {
            _grid.SetCurrentCellNoEvents(rowIndex, colIndex);
        }

        public void ScrollInView()
        {
            int row = _grid.CurrentCellAddress.Y;
            if (row >= 0 && !_grid.Rows[row].Displayed)
                _grid.FirstDisplayedScrollingRowIndex = row;
        }

        public void BeginEdit()
        {
            _grid.BeginEdit(true);
        }

        // Commits the edit of the current cell; false when the value was not taken.
        public bool EndEdit()
        {
            return _grid.EndEdit();
        }
    }

    // The selected rows of the grid, as blocks of whole rows.
    public class GridSelections
    {
        private readonly GridDataBoundGrid _grid;

        internal GridSelections(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        public GridRangeInfoList Ranges
        {
            get
            {
                var rows = new List<int>();
                foreach (DataGridViewRow row in _grid.SelectedRows)
                    rows.Add(row.Index + 1);
                rows.Sort();
                var ranges = new List<GridRangeInfo>();
                for (int i = 0; i < rows.Count; i++)
                {
                    int top = rows[i];
                    while (i + 1 < rows.Count && rows[i + 1] == rows[i] + 1)
                        i++;
                    ranges.Add(GridRangeInfo.Rows(top, rows[i]));
                }
                return new GridRangeInfoList(ranges);
            }
        }

        public void Add(GridRangeInfo range)
        {
            Select(range, true);
        }

        public void Remove(GridRangeInfo range)
        {
            Select(range, false);
        }

        private void Select(GridRangeInfo range, bool selected)
        {
            int last = Math.Min(range.Bottom, _grid.Rows.Count);
            for (int row = Math.Max(range.Top, 1); row <= last; row++)
                _grid.Rows[row - 1].Selected = selected;
        }
    }

    public class GridRangeInfoList
    {
        private readonly List<GridRangeInfo> _ranges;

        internal GridRangeInfoList(List<GridRangeInfo> ranges)
        {
            _ranges = ranges;
        }

        public int Count => _ranges.Count;

        public GridRangeInfo this[int index] => _ranges[index];
    }

    public class GridProperties
    {
        private readonly GridDataBoundGrid _grid;

        internal GridProperties(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        // The area below and right of the cells.
        public Color BackgroundColor
        {
            get { return _grid.BackgroundColor; }
            set { _grid.BackgroundColor = value; }
        }

        public bool RowHeaders
        {
            get { return _grid.RowHeadersVisible; }
            set { _grid.RowHeadersVisible = value; }
        }

        // Kept only: the stand-in neither prints nor marks headers.
        public bool PrintRowHeader { get; set; } = true;

        public bool MarkRowHeader { get; set; } = true;

        public bool MarkColHeader { get; set; } = true;
    }
}
