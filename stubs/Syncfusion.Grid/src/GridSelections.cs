// Stand-in for Syncfusion.Windows.Forms.Grid.GridModelSelections (Syncfusion.Grid): the selected
// ranges of a grid. The ranges and the cells the DataGridView highlights follow one another: a
// range added or removed in code is highlighted (whole rows in a list-box grid, cells otherwise),
// and a selection the user makes is read back as ranges (whole rows from the row headers, whole
// columns from the column headers, blocks of cells from the cells, the table when every cell is
// selected). A single cell that is the current cell counts as no selection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridModelSelections : IEnumerable<GridRangeInfo>
    {
        private readonly GridModel _model;
        private bool _showing;
        private bool _reading;

        internal GridModelSelections(GridModel model)
        {
            _model = model;
            Ranges = new GridRangeInfoList();
            Ranges.Changed += OnRangesChanged;
        }

        public GridRangeInfoList Ranges { get; }

        public void Add(GridRangeInfo range)
        {
            Ranges.Add(range);
        }

        public void Remove(GridRangeInfo range)
        {
            Ranges.Remove(range);
        }

        public void Clear()
        {
            Ranges.Clear();
        }

        /// <summary>
        /// The notifyChanges argument is ignored in this stub. It clears exactly as Clear() does,
        /// so the list's Changed event still fires and the model still raises its selection-changed
        /// event. In Syncfusion, passing false clears the selection without raising those change
        /// notifications.
        /// </summary>
        public void Clear(bool notifyChanges)
        {
            Ranges.Clear();
        }

        public void SelectRange(GridRangeInfo range, bool select)
        {
            if (select)
                Ranges.Add(range);
            else
                Ranges.Remove(range);
        }

        // The selected ranges; with considerCurrentCell and nothing selected, the current cell.
        public bool GetSelectedRanges(out GridRangeInfoList rangeList, bool considerCurrentCell)
        {
            rangeList = Ranges.Clone();
            if (rangeList.Count == 0 && considerCurrentCell && _model.Grid.CurrentCell.HasCurrentCell)
                rangeList.Add(GridRangeInfo.Cell(_model.Grid.CurrentCell.RowIndex, _model.Grid.CurrentCell.ColIndex));
            return rangeList.Count > 0;
        }

        // The selected whole columns (the table as all its columns); with considerCurrentCell
        // and none selected, the current cell's column.
        public GridRangeInfoList GetSelectedCols(bool considerCurrentCell, bool considerCurrentColumn)
        {
            var cols = new GridRangeInfoList();
            foreach (GridRangeInfo range in Ranges)
            {
                if (range.IsCols)
                    cols.Add(range);
                else if (range.IsTable)
                    cols.Add(GridRangeInfo.Cols(1, _model.ColCount));
            }
            if (cols.Count == 0 && (considerCurrentCell || considerCurrentColumn) && _model.Grid.CurrentCell.HasCurrentCell)
                cols.Add(GridRangeInfo.Col(_model.Grid.CurrentCell.ColIndex));
            return cols;
        }

        public IEnumerator<GridRangeInfo> GetEnumerator()
        {
            return Ranges.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        // The DataGridView's highlighted cells changed: read them back unless they are ours.
        internal void OnGridSelectionChanged()
        {
            if (_showing)
                return;
            _reading = true;
            try
            {
                Ranges.Reset(ReadRanges());
            }
            finally
            {
                _reading = false;
            }
        }

        private void OnRangesChanged(object sender, EventArgs e)
        {
            if (!_reading)
                Show();
            _model.RaiseSelectionChanged(new GridSelectionChangedEventArgs(Ranges.ActiveRange, Ranges, _reading ? GridSelectionReason.MouseDown : GridSelectionReason.SelectRange));
        }

        // Highlights the cells of the ranges.
        private void Show()
        {
            GridControlBase grid = _model.Grid;
            _showing = true;
            try
            {
                grid.ClearSelection();
                bool wholeRows = grid.SelectionMode == DataGridViewSelectionMode.FullRowSelect;
                foreach (GridRangeInfo range in Ranges)
                {
                    int top = Math.Max(1, range.EffectiveTop), bottom = Math.Min(grid.Rows.Count, range.EffectiveBottom);
                    if (wholeRows || (range.IsRows && grid.SelectionMode == DataGridViewSelectionMode.RowHeaderSelect))
                    {
                        for (int r = top; r <= bottom; r++)
                            grid.Rows[r - 1].Selected = true;
                        continue;
                    }
                    int left = Math.Max(1, range.EffectiveLeft), right = Math.Min(grid.Columns.Count, range.EffectiveRight);
                    for (int c = left; c <= right; c++)
                    {
                        DataGridViewColumn column = grid.DataGridViewColumnOf(c);
                        if (column == null || !column.Visible)
                            continue;
                        if (range.IsCols && grid.SelectionMode == DataGridViewSelectionMode.ColumnHeaderSelect)
                        {
                            column.Selected = true;
                            continue;
                        }
                        for (int r = top; r <= bottom; r++)
                            if (grid.Rows[r - 1].Visible)
                                grid.Rows[r - 1].Cells[column.Index].Selected = true;
                    }
                }
            }
            finally
            {
                _showing = false;
            }
        }

        // The DataGridView's selection as ranges.
        private List<GridRangeInfo> ReadRanges()
        {
            GridControlBase grid = _model.Grid;
            var ranges = new List<GridRangeInfo>();
            var rows = new HashSet<int>();
            var cols = new HashSet<int>();
            if (grid.SelectionMode == DataGridViewSelectionMode.FullRowSelect || grid.SelectionMode == DataGridViewSelectionMode.RowHeaderSelect)
                foreach (DataGridViewRow row in grid.SelectedRows)
                    rows.Add(row.Index + 1);
            if (grid.SelectionMode == DataGridViewSelectionMode.ColumnHeaderSelect || grid.SelectionMode == DataGridViewSelectionMode.FullColumnSelect)
                foreach (DataGridViewColumn column in grid.SelectedColumns)
                    cols.Add(column.DisplayIndex + 1);
            foreach (int[] block in Blocks(rows))
                ranges.Add(GridRangeInfo.Rows(block[0], block[1]));
            foreach (int[] block in Blocks(cols))
                ranges.Add(GridRangeInfo.Cols(block[0], block[1]));
            if (grid.SelectionMode == DataGridViewSelectionMode.FullRowSelect)
                return ranges;
            var cells = new List<int[]>();
            foreach (DataGridViewCell cell in grid.SelectedCells)
            {
                int r = cell.RowIndex + 1, c = grid.GridColumnOf(cell.ColumnIndex);
                if (!rows.Contains(r) && !cols.Contains(c))
                    cells.Add(new[] { r, c });
            }
            if (cells.Count == 1 && ranges.Count == 0 && cells[0][0] == grid.CurrentCell.RowIndex && cells[0][1] == grid.CurrentCell.ColIndex)
                return ranges;
            int shownCells = 0;
            foreach (DataGridViewRow row in grid.Rows)
                if (row.Visible)
                    shownCells += grid.Columns.GetColumnCount(DataGridViewElementStates.Visible);
            if (cells.Count > 1 && ranges.Count == 0 && cells.Count == shownCells)
            {
                ranges.Add(GridRangeInfo.Table());
                return ranges;
            }
            // Runs of rows in each column, then side by side columns with the same runs merged.
            var runs = new List<int[]>();
            foreach (var column in cells.GroupBy(cell => cell[1]).OrderBy(g => g.Key))
                foreach (int[] block in Blocks(new HashSet<int>(column.Select(cell => cell[0]))))
                    runs.Add(new[] { block[0], column.Key, block[1], column.Key });
            foreach (int[] run in runs.OrderBy(r => r[1]).ThenBy(r => r[0]))
            {
                int[] left = null;
                foreach (int[] range in ranges.Where(g => g.IsCells).Select(g => new[] { g.Top, g.Left, g.Bottom, g.Right }))
                    if (range[0] == run[0] && range[2] == run[2] && range[3] == run[1] - 1)
                        left = range;
                if (left != null)
                {
                    ranges.Remove(GridRangeInfo.Cells(left[0], left[1], left[2], left[3]));
                    ranges.Add(GridRangeInfo.Cells(left[0], left[1], left[2], run[3]));
                }
                else
                    ranges.Add(GridRangeInfo.Cells(run[0], run[1], run[2], run[3]));
            }
            return ranges;
        }

        // Runs of consecutive numbers as [first, last].
        private static IEnumerable<int[]> Blocks(HashSet<int> numbers)
        {
            var sorted = numbers.OrderBy(n => n).ToList();
            for (int i = 0; i < sorted.Count; i++)
            {
                int first = sorted[i];
                while (i + 1 < sorted.Count && sorted[i + 1] == sorted[i] + 1)
                    i++;
                yield return new[] { first, sorted[i] };
            }
        }
    }
}
