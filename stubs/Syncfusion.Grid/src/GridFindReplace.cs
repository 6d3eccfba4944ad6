// Stand-in for Syncfusion.Windows.Forms.Grid.GridFindReplaceDialogSink (Syncfusion.Grid): finds
// text in a grid's cells and replaces it. Find moves the current cell to the next cell (along the
// rows, or back with SearchUp) whose text holds the text (WholeCell: is the text; MatchCase:
// with the same case), going round from the end to the start; it looks in the selected ranges
// (SelectionOnly), in the current cell's column (ColumnOnly) or in the whole table. ReplaceAll
// replaces the text in every such cell that may be changed.
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Syncfusion.ComponentModel;

namespace Syncfusion.Windows.Forms.Grid
{
    public interface IGridFindReplaceDialogSink
    {
        bool Find(GridFindReplaceEventArgs e);

        void Replace(GridFindReplaceEventArgs e);

        void ReplaceAll(GridFindReplaceEventArgs e);
    }

    public class GridFindReplaceEventArgs : EventArgs
    {
        public GridFindReplaceEventArgs(string text, string replaceText, GridFindTextOptions options, OperationFeedback feedback)
        {
            Text = text ?? "";
            ReplaceText = replaceText ?? "";
            Options = options;
            Feedback = feedback;
        }

        public string Text { get; }

        public string ReplaceText { get; }

        public GridFindTextOptions Options { get; }

        public OperationFeedback Feedback { get; }
    }

    public class GridFindReplaceDialogSink : IGridFindReplaceDialogSink
    {
        private readonly GridControlBase _grid;

        public GridFindReplaceDialogSink(GridControlBase grid)
        {
            _grid = grid;
        }

        // True when a cell was found (it is then the current cell).
        public bool Find(GridFindReplaceEventArgs e)
        {
            if (e.Text.Length == 0)
                return false;
            List<int[]> cells = Scope(e.Options);
            if (cells.Count == 0)
                return false;
            bool up = (e.Options & GridFindTextOptions.SearchUp) != 0;
            int start = cells.FindIndex(cell => cell[0] == _grid.CurrentCell.RowIndex && cell[1] == _grid.CurrentCell.ColIndex);
            if (start < 0)
                start = up ? cells.Count : -1;
            for (int step = 1; step <= cells.Count; step++)
            {
                int i = ((up ? start - step : start + step) % cells.Count + cells.Count) % cells.Count;
                int[] cell = cells[i];
                if (Matches(_grid.Model[cell[0], cell[1]].Text, e))
                {
                    _grid.CurrentCell.SetCurrentCellNoActivate(cell[0], cell[1]);
                    _grid.CurrentCell.ScrollInView();
                    return true;
                }
            }
            return false;
        }

        // Replaces the text in the current cell when it matches, then finds the next.
        public void Replace(GridFindReplaceEventArgs e)
        {
            if (_grid.CurrentCell.HasCurrentCell)
                ReplaceIn(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex, e);
            Find(e);
        }

        public void ReplaceAll(GridFindReplaceEventArgs e)
        {
            if (e.Text.Length == 0)
                return;
            foreach (int[] cell in Scope(e.Options))
                ReplaceIn(cell[0], cell[1], e);
        }

        private void ReplaceIn(int row, int col, GridFindReplaceEventArgs e)
        {
            GridStyleInfo style = _grid.Model[row, col];
            string text = style.Text;
            if (style.ReadOnly || !style.Enabled || !Matches(text, e))
                return;
            if ((e.Options & GridFindTextOptions.WholeCell) != 0)
                style.Text = e.ReplaceText;
            else
            {
                RegexOptions options = (e.Options & GridFindTextOptions.MatchCase) != 0 ? RegexOptions.None : RegexOptions.IgnoreCase;
                style.Text = Regex.Replace(text, Regex.Escape(e.Text), e.ReplaceText.Replace("$", "$$"), options);
            }
        }

        private static bool Matches(string text, GridFindReplaceEventArgs e)
        {
            StringComparison comparison = (e.Options & GridFindTextOptions.MatchCase) != 0 ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            if ((e.Options & GridFindTextOptions.WholeCell) != 0)
                return string.Equals(text, e.Text, comparison);
            return text.IndexOf(e.Text, comparison) >= 0;
        }

        // The shown data cells to look in, along the rows.
        private List<int[]> Scope(GridFindTextOptions options)
        {
            var cells = new List<int[]>();
            GridModel model = _grid.Model;
            int rows = model.RowCount, cols = model.ColCount;
            int onlyCol = (options & GridFindTextOptions.ColumnOnly) != 0 ? _grid.CurrentCell.ColIndex : -1;
            bool selection = (options & GridFindTextOptions.SelectionOnly) != 0 && model.Selections.Ranges.Count > 0;
            for (int r = 1; r <= rows; r++)
            {
                if (model.IsAppendRow(r) || model.HideRows[r])
                    continue;
                for (int c = 1; c <= cols; c++)
                {
                    if (model.HideCols[c] || (onlyCol > 0 && c != onlyCol))
                        continue;
                    if (selection && !InSelection(r, c))
                        continue;
                    cells.Add(new[] { r, c });
                }
            }
            return cells;
        }

        private bool InSelection(int row, int col)
        {
            GridRangeInfo cell = GridRangeInfo.Cell(row, col);
            foreach (GridRangeInfo range in _grid.Model.Selections.Ranges)
                if (range.Contains(cell))
                    return true;
            return false;
        }
    }
}
