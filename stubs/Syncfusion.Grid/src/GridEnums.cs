// Stand-in for the enumerations of Syncfusion.Windows.Forms.Grid (Syncfusion.Grid) that
// 008_HMDARAW's designer code and 041_weldeVik's ActivationGridControl set.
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
        SingleClick,
        NoSort = None
    }

    public enum GridShowCurrentCellBorder
    {
        GlobalCellBorder,
        GrayWhenLostFocus,
        GridSettings,
        LockedBorders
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
        MouseDown = 2,
        ExcelLikeSelection = 4,
        ResizeCells = 16,
        DragColumnHeader = 64
    }

    // Set from a number (CType(237, GridSelectionFlags)) or RowHeader, and kept.
    [Flags]
    public enum GridSelectionFlags
    {
        None = 0,
        RowHeader = 2
    }

    // Kept only: Tab at either end of the grid moves on to the next control of the form.
    public enum GridWrapCellBehavior
    {
        None,
        AddRowAndVScroll
    }

    public enum GridCellSizeKind
    {
        ActualSize
    }
}
