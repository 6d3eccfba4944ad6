// Stand-in for Syncfusion.Windows.Forms.Grid.GridRangeInfo (Syncfusion.Grid), as 008_HMDARAW
// uses it: a block of whole rows (Row) or the whole table (Table), in grid row numbers.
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
