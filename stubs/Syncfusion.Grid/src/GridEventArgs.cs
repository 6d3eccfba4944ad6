// Stand-in for the event arguments and handlers of Syncfusion.Windows.Forms.Grid (Syncfusion.Grid)
// that 008_HMDARAW, 041_weldeVik and the grid agents (028) handle. Row and column indexes are the
// grid's: row 0 is the column header row and column 0 the row header, so data starts at row 1,
// column 1.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public delegate void GridCurrentCellActivatingEventHandler(object sender, GridCurrentCellActivatingEventArgs e);

    public delegate void GridCurrentCellMovingEventHandler(object sender, GridCurrentCellMovingEventArgs e);

    public delegate void GridCurrentCellMovedEventHandler(object sender, GridCurrentCellMovedEventArgs e);

    public delegate void GridCurrentCellMoveFailedEventHandler(object sender, GridCurrentCellMoveFailedEventArgs e);

    public delegate void GridCurrentCellControlKeyMessageEventHandler(object sender, GridCurrentCellControlKeyMessageEventArgs e);

    public delegate void GridRowEventHandler(object sender, GridRowEventArgs e);

    public delegate void GridCellClickEventHandler(object sender, GridCellClickEventArgs e);

    public delegate void GridResizingColumnsEventHandler(object sender, GridResizingColumnsEventArgs e);

    public delegate void GridPrepareViewStyleInfoEventHandler(object sender, GridPrepareViewStyleInfoEventArgs e);

    public delegate void GridQueryCellInfoEventHandler(object sender, GridQueryCellInfoEventArgs e);

    public delegate void GridSaveCellInfoEventHandler(object sender, GridSaveCellInfoEventArgs e);

    public delegate void GridWrapCellNextControlInFormEventHandler(object sender, GridWrapCellNextControlInFormEventArgs e);

    public delegate void GridCutPasteEventHandler(object sender, GridCutPasteEventArgs e);

    public delegate void GridPasteCellTextEventHandler(object sender, GridPasteCellTextEventArgs e);

    public delegate void GridCellTextEventHandler(object sender, GridCellTextEventArgs e);

    public delegate void GridClearingCellsEventHandler(object sender, GridClearingCellsEventArgs e);

    public delegate void GridRowColHidingEventHandler(object sender, GridRowColHidingEventArgs e);

    public delegate void GridRowColHiddenEventHandler(object sender, GridRowColHiddenEventArgs e);

    public delegate void GridRowColSizeChangingEventHandler(object sender, GridRowColSizeChangingEventArgs e);

    public delegate void GridRowColSizeChangedEventHandler(object sender, GridRowColSizeChangedEventArgs e);

    public delegate void GridRowColSizeEventHandler(object sender, GridRowColSizeEventArgs e);

    public delegate void GridRangeMovedEventHandler(object sender, GridRangeMovedEventArgs e);

    public delegate void GridRangeInsertedEventHandler(object sender, GridRangeInsertedEventArgs e);

    public delegate void GridRangeRemovedEventHandler(object sender, GridRangeRemovedEventArgs e);

    public delegate void GridRowRangeEventHandler(object sender, GridRowRangeEventArgs e);

    public delegate void GridCountChangedEventHandler(object sender, GridCountChangedEventArgs e);

    public delegate void GridSelectionChangedEventHandler(object sender, GridSelectionChangedEventArgs e);

    public delegate void GridCellsChangedEventHandler(object sender, GridCellsChangedEventArgs e);

    public delegate void GridMergeCellsChangedEventHandler(object sender, GridMergeCellsChangedEventArgs e);

    public delegate void GridValidateFailedEventHandler(object sender, GridValidateFailedEventArgs e);

    // Raised before a cell becomes current; a handler may change ColIndex (0 keeps the current
    // column, the row header being no cell of the DataGridView) or cancel.
    public class GridCurrentCellActivatingEventArgs : CancelEventArgs
    {
        public GridCurrentCellActivatingEventArgs(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        public int RowIndex { get; set; }

        public int ColIndex { get; set; }
    }

    public class GridCurrentCellMovingEventArgs : GridCurrentCellActivatingEventArgs
    {
        public GridCurrentCellMovingEventArgs(int rowIndex, int colIndex)
            : base(rowIndex, colIndex)
        {
        }
    }

    public class GridCurrentCellMovedEventArgs : EventArgs
    {
        public GridCurrentCellMovedEventArgs(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        public int RowIndex { get; }

        public int ColIndex { get; }
    }

    // The current cell could not move, its value failing to save or validate.
    public class GridCurrentCellMoveFailedEventArgs : EventArgs
    {
        public GridCurrentCellMoveFailedEventArgs(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        public int RowIndex { get; }

        public int ColIndex { get; }
    }

    // A key message (WM_KEYDOWN, the key in WParam) of the control editing the current cell.
    public class GridCurrentCellControlKeyMessageEventArgs : EventArgs
    {
        public GridCurrentCellControlKeyMessageEventArgs(Message msg)
        {
            Msg = msg;
        }

        public Message Msg { get; }

        public bool Handled { get; set; }
    }

    public class GridRowEventArgs : EventArgs
    {
        public GridRowEventArgs(int rowIndex)
        {
            RowIndex = rowIndex;
        }

        public int RowIndex { get; }
    }

    public class GridResizingColumnsEventArgs : CancelEventArgs
    {
        public GridResizingColumnsEventArgs(GridResizeCellsReason reason)
        {
            Reason = reason;
        }

        public GridResizeCellsReason Reason { get; }
    }

    public class GridCellClickEventArgs : EventArgs
    {
        public GridCellClickEventArgs(int rowIndex, int colIndex, MouseEventArgs mouseEventArgs)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
            MouseEventArgs = mouseEventArgs;
        }

        public int RowIndex { get; }

        public int ColIndex { get; }

        // Point in the grid's client coordinates.
        public MouseEventArgs MouseEventArgs { get; }

        public bool Cancel { get; set; }
    }

    // The style a cell is shown with this time; the handler changes it.
    public class GridPrepareViewStyleInfoEventArgs : EventArgs
    {
        public GridPrepareViewStyleInfoEventArgs(int rowIndex, int colIndex, GridStyleInfo style)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
            Style = style;
        }

        public int RowIndex { get; }

        public int ColIndex { get; }

        public GridStyleInfo Style { get; }
    }

    // The style of a cell as the model composes it; the handler adds to it.
    public class GridQueryCellInfoEventArgs : EventArgs
    {
        public GridQueryCellInfoEventArgs(int rowIndex, int colIndex, GridStyleInfo style)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
            Style = style;
        }

        public int RowIndex { get; }

        public int ColIndex { get; }

        public GridStyleInfo Style { get; }

        public bool Handled { get; set; }
    }

    // Raised after a cell's value was saved (Style holds the cell as it is now).
    public class GridSaveCellInfoEventArgs : EventArgs
    {
        public GridSaveCellInfoEventArgs(int rowIndex, int colIndex, GridStyleInfo style)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
            Style = style;
        }

        public int RowIndex { get; }

        public int ColIndex { get; }

        public GridStyleInfo Style { get; }

        public bool Handled { get; set; }
    }

    // Raised as Tab leaves the grid for the next (or Shift+Tab the previous) control of the
    // form; MoveTopLeft, unless cleared, makes the first cell current.
    public class GridWrapCellNextControlInFormEventArgs : EventArgs
    {
        public bool MoveTopLeft { get; set; } = true;
    }

    // A clipboard operation: a handler may do it itself (Handled) and give its Result.
    public class GridCutPasteEventArgs : EventArgs
    {
        public GridCutPasteEventArgs(bool ignoreCurrentCell, bool result, int clipboardFlags, GridRangeInfoList rangeList)
        {
            IgnoreCurrentCell = ignoreCurrentCell;
            Result = result;
            ClipboardFlags = clipboardFlags;
            RangeList = rangeList;
        }

        public bool IgnoreCurrentCell { get; }

        // The formats taken: 8 is text.
        public int ClipboardFlags { get; }

        public GridRangeInfoList RangeList { get; }

        public bool Handled { get; set; }

        public bool Result { get; set; }
    }

    // Text about to be pasted into one cell; the handler may change it or throw to stop.
    public class GridPasteCellTextEventArgs : EventArgs
    {
        public GridPasteCellTextEventArgs(int rowIndex, int colIndex, string text, GridStyleInfo style)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
            Text = text;
            Style = style;
        }

        public int RowIndex { get; }

        public int ColIndex { get; }

        public string Text { get; set; }

        public GridStyleInfo Style { get; }

        public bool Abort { get; set; }
    }

    // Text about to be saved into a cell's style; a handler that set the value itself sets Handled.
    public class GridCellTextEventArgs : EventArgs
    {
        public GridCellTextEventArgs(string text, GridStyleInfo style)
        {
            Text = text;
            Style = style;
        }

        public string Text { get; }

        public GridStyleInfo Style { get; }

        public bool Handled { get; set; }
    }

    public class GridClearingCellsEventArgs : EventArgs
    {
        public GridClearingCellsEventArgs(GridRangeInfoList rangeList, bool clearStyle)
        {
            RangeList = rangeList;
            ClearStyle = clearStyle;
        }

        public GridRangeInfoList RangeList { get; }

        public bool ClearStyle { get; }

        public bool Handled { get; set; }

        public bool Result { get; set; }
    }

    public class GridRowColHidingEventArgs : CancelEventArgs
    {
        public GridRowColHidingEventArgs(int from, int to)
        {
            From = from;
            To = to;
        }

        public int From { get; }

        public int To { get; }
    }

    public class GridRowColHiddenEventArgs : EventArgs
    {
        public GridRowColHiddenEventArgs(int from, int to)
        {
            From = from;
            To = to;
        }

        public int From { get; }

        public int To { get; }
    }

    // Sizes about to be given to From..To; Values[From] .. Values[To] may be changed.
    public class GridRowColSizeChangingEventArgs : CancelEventArgs
    {
        public GridRowColSizeChangingEventArgs(int from, int to, int[] values)
        {
            From = from;
            To = to;
            Values = values;
        }

        public int From { get; }

        public int To { get; }

        public int[] Values { get; }
    }

    public class GridRowColSizeChangedEventArgs : EventArgs
    {
        public GridRowColSizeChangedEventArgs(int from, int to)
        {
            From = from;
            To = to;
        }

        public int From { get; }

        public int To { get; }
    }

    // Asks a handler for the size of one row or column (Handled takes Size).
    public class GridRowColSizeEventArgs : EventArgs
    {
        public GridRowColSizeEventArgs(int index, int size)
        {
            Index = index;
            Size = size;
        }

        public int Index { get; }

        public int Size { get; set; }

        public bool Handled { get; set; }
    }

    public class GridRangeMovedEventArgs : EventArgs
    {
        public GridRangeMovedEventArgs(int from, int to, int target)
        {
            From = from;
            To = to;
            Target = target;
        }

        public int From { get; }

        public int To { get; }

        public int Target { get; }
    }

    public class GridRangeInsertedEventArgs : EventArgs
    {
        public GridRangeInsertedEventArgs(int insertAt, int count)
        {
            InsertAt = insertAt;
            Count = count;
        }

        public int InsertAt { get; }

        public int Count { get; }
    }

    public class GridRangeRemovedEventArgs : EventArgs
    {
        public GridRangeRemovedEventArgs(int from, int to)
        {
            From = from;
            To = to;
        }

        public int From { get; }

        public int To { get; }
    }

    public class GridRowRangeEventArgs : CancelEventArgs
    {
        public GridRowRangeEventArgs(int from, int to)
        {
            From = from;
            To = to;
        }

        public int From { get; }

        public int To { get; }
    }

    public class GridCountChangedEventArgs : EventArgs
    {
        public GridCountChangedEventArgs(int oldCount, int count)
        {
            OldCount = oldCount;
            Count = count;
        }

        public int OldCount { get; }

        public int Count { get; }
    }

    public class GridSelectionChangedEventArgs : EventArgs
    {
        public GridSelectionChangedEventArgs(GridRangeInfo range, GridRangeInfoList rangeList, GridSelectionReason reason)
        {
            Range = range;
            RangeList = rangeList;
            Reason = reason;
        }

        public GridRangeInfo Range { get; }

        public GridRangeInfoList RangeList { get; }

        public GridSelectionReason Reason { get; }
    }

    public class GridCellsChangedEventArgs : EventArgs
    {
        public GridCellsChangedEventArgs(GridRangeInfo range)
        {
            Range = range;
        }

        public GridRangeInfo Range { get; }
    }

    public class GridMergeCellsChangedEventArgs : EventArgs
    {
    }

    // A cell's value failed its renderer's validation; Handled keeps the grid from showing it.
    public class GridValidateFailedEventArgs : EventArgs
    {
        public GridValidateFailedEventArgs(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        public int RowIndex { get; }

        public int ColIndex { get; }

        public bool Handled { get; set; }
    }
}
