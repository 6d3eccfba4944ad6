// Stand-in for the enumerations of Syncfusion.Windows.Forms.Grid (Syncfusion.Grid) that
// 008_HMDARAW's designer code, 041_weldeVik and the grid agents (028) use.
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
        Middle,
        Bottom
    }

    public enum GridTextAlign
    {
        Default,
        Left,
        Right
    }

    public enum GridBorderStyle
    {
        NotSet,
        None,
        Standard,
        Solid,
        Dash,
        Dot,
        DashDot,
        DashDotDot
    }

    public enum GridBorderWeight
    {
        ExtraThin,
        Thin,
        Medium,
        Thick,
        ExtraThick
    }

    public enum GridSortBehavior
    {
        None,
        SingleClick,
        DoubleClick,
        NoSort = None
    }

    public enum GridShowCurrentCellBorder
    {
        GlobalCellBorder,
        GrayWhenLostFocus,
        GridSettings,
        LockedBorders,
        AlwaysVisible,
        HideAlways,
        WhenGridActive
    }

    public enum GridResizeCellsBehavior
    {
        None,
        ResizeAll,
        ResizeSingle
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
        DragColumnHeader = 64,
        All = 0xff
    }

    // What the user may select: whole rows, whole columns, the table, blocks of cells, several
    // ranges at once. Set from a number (CType(237, GridSelectionFlags)) as well.
    [Flags]
    public enum GridSelectionFlags
    {
        None = 0,
        Row = 1,
        Column = 2,
        Table = 4,
        Cell = 8,
        Multiple = 16,
        Shift = 32,
        Keyboard = 64,
        AlphaBlend = 128,
        Any = Row | Column | Table | Cell | Multiple | Shift | Keyboard | AlphaBlend,
        // Rows selected by clicking their header.
        RowHeader = Row
    }

    // How a cell grows as its text wraps; with None the cells keep their height.
    public enum GridWrapCellBehavior
    {
        None,
        WrapRow,
        NextControlInForm,
        AddRowAndVScroll,
        ContentAutoHeight
    }

    public enum GridCellSizeKind
    {
        ActualSize,
        VisibleSize
    }

    // What begins the edit of a cell: a click on it, a double click, or the focus coming to it.
    [Flags]
    public enum GridActivateCurrentCellBehaviorFlags
    {
        None = 0,
        Click = 1,
        DoubleClick = 2,
        FocusCellOnTabIn = 4
    }

    // Names of the behaviours of ActivateCurrentCellBehavior.
    public static class GridCellActivateAction
    {
        public const GridActivateCurrentCellBehaviorFlags None = GridActivateCurrentCellBehaviorFlags.None;
        public const GridActivateCurrentCellBehaviorFlags ClickOnCell = GridActivateCurrentCellBehaviorFlags.Click;
        public const GridActivateCurrentCellBehaviorFlags DblClickOnCell = GridActivateCurrentCellBehaviorFlags.DoubleClick;
    }

    public enum GridCommandMode
    {
        Normal,
        Undo,
        Redo,
        UndoState = Undo,
        RedoState = Redo
    }

    public enum GridDirectionType
    {
        None,
        Top,
        Bottom,
        Left,
        Right
    }

    public enum GridDropDownStyle
    {
        Editable,
        Exclusive,
        AutoComplete
    }

    [Flags]
    public enum GridFindTextOptions
    {
        None = 0,
        MatchCase = 1,
        WholeCell = 2,
        SearchUp = 4,
        ColumnOnly = 8,
        SelectionOnly = 16,
        WholeTable = 32
    }

    [Flags]
    public enum GridRangeOptions
    {
        None = 0,
        MergeCoveredCells = 1,
        MergeAllSpannedCells = 2
    }

    [Flags]
    public enum GridResizeToFitOptions
    {
        None = 0,
        IncludeHeaders = 1,
        NoShrinkSize = 2,
        ResizeCoveredCells = 4,
        IncludeCellsWithinCoveredRange = 8
    }

    public enum GridSelectionReason
    {
        Cancel,
        SetCurrentCell,
        MouseDown,
        MouseMove,
        KeyPressed,
        SelectRange,
        ArrowKey,
        Clear
    }

    public enum GridShowButtons
    {
        Hide,
        Show,
        ShowCurrentCell,
        ShowCurrentRow
    }

    public enum GridResizeCellsReason
    {
        MouseDown,
        MouseUp,
        DoubleClick
    }
}
