// Stand-in for the event arguments and handlers of Syncfusion.Windows.Forms.Grid (Syncfusion.Grid)
// that 008_HMDARAW handles. Row and column indexes are the grid's: row 0 is the column header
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
}
