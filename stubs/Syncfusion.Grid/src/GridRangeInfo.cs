// Stand-in for Syncfusion.Windows.Forms.Grid.GridRangeInfo (Syncfusion.Grid), as 008_HMDARAW and
// 041_weldeVik use it: a block of whole rows (Row), one cell (Cell) or the whole table (Table),
// in grid row and column numbers.
namespace Syncfusion.Windows.Forms.Grid
{
    public class GridRangeInfo
    {
        private GridRangeInfo(int top, int bottom, bool isTable)
        {
            Top = top;
            Bottom = bottom;
            IsTable = isTable;
        }

        internal int Top { get; }

        internal int Bottom { get; }

        // Set for a cell only.
        internal int Left { get; private set; }

        public static GridRangeInfo Cell(int rowIndex, int colIndex)
        {
            return new GridRangeInfo(rowIndex, rowIndex, false) { Left = colIndex };
        }

        internal bool IsTable { get; }

        public static GridRangeInfo Row(int rowIndex)
        {
            return new GridRangeInfo(rowIndex, rowIndex, false);
        }

        public static GridRangeInfo Table()
        {
            return new GridRangeInfo(0, int.MaxValue, true);
        }

        internal static GridRangeInfo Rows(int top, int bottom)
        {
            return new GridRangeInfo(top, bottom, false);
        }
    }
}
