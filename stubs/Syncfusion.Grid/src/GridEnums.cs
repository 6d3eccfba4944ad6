// Stand-in for the enumerations of Syncfusion.Windows.Forms.Grid (Syncfusion.Grid) that
// 008_HMDARAW's designer code sets.
using System;

namespace Syncfusion.Windows.Forms.Grid
{
    public enum GridHorizontalAlignment
    {
        Left,
        Center,
        Right
    }

    public enum GridVerticalAlignment
    {
        Top,
        Middle
    }

    public enum GridTextAlign
    {
        Left,
        Right
    }

    public enum GridBorderStyle
    {
        None,
        Solid
    }

    public enum GridSortBehavior
    {
        None,
        SingleClick
    }

    public enum GridShowCurrentCellBorder
    {
        GlobalCellBorder,
        GrayWhenLostFocus,
        GridSettings
    }

    public enum GridResizeCellsBehavior
    {
        None
    }

    // The designer also writes CType(81, GridControllerOptions); with these bits 81 reads as
    // ClickCells | ResizeCells | DragColumnHeader, the options of the other grids.
    [Flags]
    public enum GridControllerOptions
    {
        None = 0,
        ClickCells = 1,
        ExcelLikeSelection = 4,
        ResizeCells = 16,
        DragColumnHeader = 64
    }

    // Only ever set from a number (CType(237, GridSelectionFlags)) and kept.
    [Flags]
    public enum GridSelectionFlags
    {
        None = 0
    }
}
