// Stand-in for the event arguments and handlers of Syncfusion.Windows.Forms.Grid (Syncfusion.Grid)
// that 008_HMDARAW and 041_weldeVik handle. Row and column indexes are the grid's: row 0 is the column header
// row and column 0 the row header, so data starts at row 1, column 1.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public delegate void GridCurrentCellActivatingEventHandler(object sender, GridCurrentCellActivatingEventArgs e);

    public delegate void GridCurrentCellMovingEventHandler(object sender, GridCurrentCellMovingEventArgs e);

    public delegate void GridRowEventHandler(object sender, GridRowEventArgs e);

    public delegate void GridCellClickEventHandler(object sender, GridCellClickEventArgs e);

    public delegate void GridPrepareViewStyleInfoEventHandler(object sender, GridPrepareViewStyleInfoEventArgs e);

    public delegate void GridWrapCellNextControlInFormEventHandler(object sender, GridWrapCellNextControlInFormEventArgs e);

    // Raised before a cell becomes current; a handler may change ColIndex (0 keeps the current
    // column, the row header being no cell of the DataGridView) or cancel.
    public class GridCurrentCellActivatingEventArgs : CancelEventArgs
    {
        public GridCurrentCellActivatingEventArgs(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        public int RowIndex { get; }

        public int ColIndex { get; set; }
    }

    public class GridCurrentCellMovingEventArgs : GridCurrentCellActivatingEventArgs
    {
        public GridCurrentCellMovingEventArgs(int rowIndex, int colIndex)
            : base(rowIndex, colIndex)
        {
        }
    }

    public class GridRowEventArgs : EventArgs
    {
        public GridRowEventArgs(int rowIndex)
        {
            RowIndex = rowIndex;
        }

        public int RowIndex { get; }
    }

    public class GridCellClickEventArgs : EventArgs
    {
        public GridCellClickEventArgs(MouseEventArgs mouseEventArgs)
        {
            MouseEventArgs = mouseEventArgs;
        }

        // Point in the grid's client coordinates.
        public MouseEventArgs MouseEventArgs { get; }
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

    // Raised as Tab leaves the grid for the next (or Shift+Tab the previous) control of the
    // form; MoveTopLeft, unless cleared, makes the first cell current.
    public class GridWrapCellNextControlInFormEventArgs : EventArgs
    {
        public bool MoveTopLeft { get; set; } = true;
    }
}
