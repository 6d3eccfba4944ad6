// Stand-in for Syncfusion.Windows.Forms.Grid.GridModelCutPaste and GridModelTextDataExchange
// (Syncfusion.Grid): copying, cutting and pasting the selected cells as tab-separated text
// through the Windows Forms clipboard. Each operation first asks its ClipboardCan*/Clipboard*
// event, whose handler may refuse it or do it itself (Handled); pasted text goes cell by cell
// through PasteCellText and the cell model of the cell.
using System;
using System.Collections;
using System.Text;
using System.Windows.Forms;
using Syncfusion.ComponentModel;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridModelCutPaste
    {
        private const int TextFlag = 8;
        private readonly GridModel _model;

        internal GridModelCutPaste(GridModel model)
        {
            _model = model;
        }

        public bool CanCopy()
        {
            GridRangeInfoList ranges;
            var e = new GridCutPasteEventArgs(false, _model.Selections.GetSelectedRanges(out ranges, true), TextFlag, ranges);
            _model.RaiseClipboard("CanCopy", e);
            return e.Result;
        }

        public bool CanCut()
        {
            GridRangeInfoList ranges;
            bool any = _model.Selections.GetSelectedRanges(out ranges, true);
            var e = new GridCutPasteEventArgs(false, any && !_model.ReadOnly, TextFlag, ranges);
            _model.RaiseClipboard("CanCut", e);
            return e.Result;
        }

        public bool CanPaste()
        {
            GridRangeInfoList ranges;
            bool any = _model.Selections.GetSelectedRanges(out ranges, true);
            var e = new GridCutPasteEventArgs(false, any && !_model.ReadOnly && ClipboardHasText(), TextFlag, ranges);
            _model.RaiseClipboard("CanPaste", e);
            return e.Result;
        }

        // Copies the selected cells (else the current cell) as rows of tab-separated text.
        public bool Copy()
        {
            GridRangeInfoList ranges;
            _model.Selections.GetSelectedRanges(out ranges, true);
            var e = new GridCutPasteEventArgs(false, true, TextFlag, ranges);
            _model.RaiseClipboard("Copy", e);
            if (e.Handled)
                return e.Result;
            return CopyRanges(e.RangeList);
        }

        // Copies, then empties the cells that may be changed.
        public bool Cut()
        {
            GridRangeInfoList ranges;
            _model.Selections.GetSelectedRanges(out ranges, true);
            var e = new GridCutPasteEventArgs(false, true, TextFlag, ranges);
            if (_model.RaisesClipboardCut)
                _model.RaiseClipboard("Cut", e);
            if (e.Handled)
                return e.Result;
            if (!CopyRanges(e.RangeList))
                return false;
            _model.CommandStack.BeginTrans("Cut");
            try
            {
                return _model.ClearCells(e.RangeList, false);
            }
            finally
            {
                _model.CommandStack.CommitTrans();
            }
        }

        // Pastes the clipboard's text from the top left selected cell (else the current cell).
        public bool Paste()
        {
            GridRangeInfoList ranges;
            _model.Selections.GetSelectedRanges(out ranges, true);
            var e = new GridCutPasteEventArgs(false, true, TextFlag, ranges);
            _model.RaiseClipboard("Paste", e);
            if (!e.Handled)
                e.Result = PasteText(ranges);
            _model.RaiseClipboard("Pasted", e);
            return e.Result;
        }

        private bool PasteText(GridRangeInfoList ranges)
        {
            if (_model.ReadOnly || ranges.Count == 0 || !ClipboardHasText())
                return false;
            string text = Clipboard.GetText();
            int rows, cols;
            ArrayList table = _model.TextDataExchange.CreateTableFromCVSBuffer(text, out rows, out cols, null);
            GridRangeInfo start = ranges.GetOuterRange(ranges.ActiveRange).ExpandRange(1, 1, _model.RowCount, _model.ColCount);
            _model.CommandStack.BeginTrans("Paste");
            try
            {
                for (int i = 0; i < table.Count; i++)
                {
                    var line = (ArrayList)table[i];
                    for (int j = 0; j < line.Count; j++)
                        if (!_model.TextDataExchange.PasteTextRowCol(start.Top + i, start.Left + j, (string)line[j]))
                            return false;
                }
                return true;
            }
            finally
            {
                _model.CommandStack.CommitTrans();
            }
        }

        private bool CopyRanges(GridRangeInfoList ranges)
        {
            if (ranges == null || ranges.Count == 0)
                return false;
            var text = new StringBuilder();
            foreach (GridRangeInfo range in ranges)
            {
                GridRangeInfo cells = range.ExpandRange(1, 1, _model.RowCount, _model.ColCount);
                for (int r = cells.Top; r <= cells.Bottom; r++)
                {
                    if (_model.IsAppendRow(r) || _model.HideRows[r])
                        continue;
                    for (int c = cells.Left; c <= cells.Right; c++)
                    {
                        if (c > cells.Left)
                            text.Append('\t');
                        text.Append(_model[r, c].FormattedText);
                    }
                    text.Append("\r\n");
                }
            }
            if (text.Length == 0)
                return false;
            Clipboard.SetText(text.ToString());
            return true;
        }

        private static bool ClipboardHasText()
        {
            IDataObject data = Clipboard.GetDataObject();
            return data != null && (data.GetDataPresent(DataFormats.UnicodeText) || data.GetDataPresent(DataFormats.Text));
        }
    }

    public class GridModelTextDataExchange
    {
        private readonly GridModel _model;

        internal GridModelTextDataExchange(GridModel model)
        {
            _model = model;
        }

        // The text as rows (lines) of cells (tab-separated), each an ArrayList of strings; a
        // closing line break ends the last row rather than starting one.
        public ArrayList CreateTableFromCVSBuffer(string text, out int rowCount, out int colCount, OperationFeedback feedback)
        {
            var rows = new ArrayList();
            colCount = 0;
            string body = text ?? "";
            if (body.EndsWith("\r\n"))
                body = body.Substring(0, body.Length - 2);
            else if (body.EndsWith("\n"))
                body = body.Substring(0, body.Length - 1);
            if (body.Length > 0 || text != null && text.Length > 0)
            {
                foreach (string line in body.Replace("\r\n", "\n").Split('\n'))
                {
                    var cells = new ArrayList(line.Split('\t'));
                    colCount = Math.Max(colCount, cells.Count);
                    rows.Add(cells);
                }
            }
            rowCount = rows.Count;
            return rows;
        }

        // Puts pasted text into one cell: PasteCellText may change it (or throw to stop), then
        // the cell's model parses it. False when a handler aborted.
        public bool PasteTextRowCol(int rowIndex, int colIndex, string text)
        {
            GridStyleInfo style = _model[rowIndex, colIndex];
            var e = new GridPasteCellTextEventArgs(rowIndex, colIndex, text ?? "", style);
            _model.RaisePasteCellText(e);
            if (e.Abort)
                return false;
            _model[rowIndex, colIndex].FormattedText = e.Text;
            return true;
        }
    }
}
