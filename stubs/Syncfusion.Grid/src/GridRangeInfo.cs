// Stand-in for Syncfusion.Windows.Forms.Grid.GridRangeInfo and GridRangeInfoList (Syncfusion.Grid):
// a block of cells, whole rows, whole columns or the whole table, in grid row and column numbers
// (row 0 the column header row, column 0 the row header). A range of whole rows keeps 0 for its
// columns, a range of whole columns 0 for its rows, the table 0 for both.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Syncfusion.Windows.Forms.Grid
{
    public enum GridRangeInfoType
    {
        Empty,
        Cells,
        Rows,
        Cols,
        Table
    }

    public class GridRangeInfo : ICloneable
    {
        private GridRangeInfo(GridRangeInfoType type, int top, int left, int bottom, int right)
        {
            RangeType = type;
            Top = Math.Min(top, bottom);
            Bottom = Math.Max(top, bottom);
            Left = Math.Min(left, right);
            Right = Math.Max(left, right);
        }

        public GridRangeInfoType RangeType { get; }

        public int Top { get; }

        public int Left { get; }

        public int Bottom { get; }

        public int Right { get; }

        public bool IsEmpty => RangeType == GridRangeInfoType.Empty;

        public bool IsCells => RangeType == GridRangeInfoType.Cells;

        public bool IsRows => RangeType == GridRangeInfoType.Rows;

        public bool IsCols => RangeType == GridRangeInfoType.Cols;

        public bool IsTable => RangeType == GridRangeInfoType.Table;

        public static GridRangeInfo Empty => new GridRangeInfo(GridRangeInfoType.Empty, 0, 0, 0, 0);

        public static GridRangeInfo Cell(int rowIndex, int colIndex)
        {
            return new GridRangeInfo(GridRangeInfoType.Cells, rowIndex, colIndex, rowIndex, colIndex);
        }

        public static GridRangeInfo Cells(int top, int left, int bottom, int right)
        {
            return new GridRangeInfo(GridRangeInfoType.Cells, top, left, bottom, right);
        }

        public static GridRangeInfo Row(int rowIndex)
        {
            return Rows(rowIndex, rowIndex);
        }

        public static GridRangeInfo Rows(int top, int bottom)
        {
            return new GridRangeInfo(GridRangeInfoType.Rows, top, 0, bottom, 0);
        }

        public static GridRangeInfo Col(int colIndex)
        {
            return Cols(colIndex, colIndex);
        }

        public static GridRangeInfo Cols(int left, int right)
        {
            return new GridRangeInfo(GridRangeInfoType.Cols, 0, left, 0, right);
        }

        public static GridRangeInfo Table()
        {
            return new GridRangeInfo(GridRangeInfoType.Table, 0, 0, 0, 0);
        }

        // The rows and columns the range spans, whole rows and columns reaching without end.
        internal int EffectiveTop => IsCells || IsRows ? Top : 0;

        internal int EffectiveBottom => IsCells || IsRows ? Bottom : int.MaxValue;

        internal int EffectiveLeft => IsCells || IsCols ? Left : 0;

        internal int EffectiveRight => IsCells || IsCols ? Right : int.MaxValue;

        public GridRangeInfo Clone()
        {
            return new GridRangeInfo(RangeType, Top, Left, Bottom, Right);
        }

        object ICloneable.Clone()
        {
            return Clone();
        }

        public bool Contains(GridRangeInfo range)
        {
            if (IsEmpty || range == null || range.IsEmpty)
                return false;
            return EffectiveTop <= range.EffectiveTop && EffectiveBottom >= range.EffectiveBottom
                && EffectiveLeft <= range.EffectiveLeft && EffectiveRight >= range.EffectiveRight;
        }

        public bool IntersectsWith(GridRangeInfo range)
        {
            if (IsEmpty || range == null || range.IsEmpty)
                return false;
            return EffectiveTop <= range.EffectiveBottom && range.EffectiveTop <= EffectiveBottom
                && EffectiveLeft <= range.EffectiveRight && range.EffectiveLeft <= EffectiveRight;
        }

        // This range as a block of cells, whole rows and columns cut to the given bounds.
        public GridRangeInfo ExpandRange(int top, int left, int bottom, int right)
        {
            if (IsEmpty)
                return this;
            return Cells(Math.Max(EffectiveTop, top), Math.Max(EffectiveLeft, left),
                Math.Min(EffectiveBottom, bottom), Math.Min(EffectiveRight, right));
        }

        // The smallest range holding both.
        public GridRangeInfo UnionRange(GridRangeInfo range)
        {
            if (range == null || range.IsEmpty)
                return Clone();
            if (IsEmpty)
                return range.Clone();
            if (IsTable || range.IsTable || (IsRows && range.IsCols) || (IsCols && range.IsRows))
                return Table();
            if (IsRows || range.IsRows)
                return Rows(Math.Min(EffectiveTop, range.EffectiveTop), Math.Max(EffectiveBottom, range.EffectiveBottom));
            if (IsCols || range.IsCols)
                return Cols(Math.Min(EffectiveLeft, range.EffectiveLeft), Math.Max(EffectiveRight, range.EffectiveRight));
            return Cells(Math.Min(Top, range.Top), Math.Min(Left, range.Left), Math.Max(Bottom, range.Bottom), Math.Max(Right, range.Right));
        }

        public bool GetFirstCell(out int rowIndex, out int colIndex)
        {
            rowIndex = Top;
            colIndex = Left;
            return !IsEmpty;
        }

        // The next cell of the range along its rows (left to right, then the next row); false
        // past the last one. Whole rows and columns have no bounds to walk in that direction.
        public bool GetNextCell(ref int rowIndex, ref int colIndex)
        {
            return GetNextCell(ref rowIndex, ref colIndex, false);
        }

        // With moveDownFirst the walk goes down each column, then on to the next column.
        public bool GetNextCell(ref int rowIndex, ref int colIndex, bool moveDownFirst)
        {
            if (IsEmpty)
                return false;
            if (moveDownFirst)
            {
                if (rowIndex < Bottom)
                {
                    rowIndex++;
                    return true;
                }
                if (colIndex < Right)
                {
                    colIndex++;
                    rowIndex = Top;
                    return true;
                }
                return false;
            }
            if (colIndex < Right)
            {
                colIndex++;
                return true;
            }
            if (rowIndex < Bottom)
            {
                rowIndex++;
                colIndex = Left;
                return true;
            }
            return false;
        }

        public override bool Equals(object obj)
        {
            var range = obj as GridRangeInfo;
            return range != null && range.RangeType == RangeType && range.Top == Top && range.Bottom == Bottom
                && range.Left == Left && range.Right == Right;
        }

        public static bool operator ==(GridRangeInfo a, GridRangeInfo b)
        {
            return Equals(a, b);
        }

        public static bool operator !=(GridRangeInfo a, GridRangeInfo b)
        {
            return !Equals(a, b);
        }

        public override int GetHashCode()
        {
            return ((int)RangeType * 397) ^ (Top * 31 + Left) ^ (Bottom * 17 + Right) << 8;
        }

        public override string ToString()
        {
            switch (RangeType)
            {
                case GridRangeInfoType.Cells:
                    return Top == Bottom && Left == Right ? string.Format("R{0}C{1}", Top, Left) : string.Format("R{0}C{1}:R{2}C{3}", Top, Left, Bottom, Right);
                case GridRangeInfoType.Rows:
                    return Top == Bottom ? string.Format("R{0}", Top) : string.Format("R{0}:R{1}", Top, Bottom);
                case GridRangeInfoType.Cols:
                    return Left == Right ? string.Format("C{0}", Left) : string.Format("C{0}:C{1}", Left, Right);
                case GridRangeInfoType.Table:
                    return "Table";
                default:
                    return "Empty";
            }
        }
    }

    public class GridRangeInfoList : IEnumerable<GridRangeInfo>, IEnumerable
    {
        private readonly List<GridRangeInfo> _ranges = new List<GridRangeInfo>();

        public GridRangeInfoList()
        {
        }

        internal GridRangeInfoList(IEnumerable<GridRangeInfo> ranges)
        {
            _ranges.AddRange(ranges);
        }

        // Raised after the list changed (the selections show their ranges in the grid).
        internal event EventHandler Changed;

        public int Count => _ranges.Count;

        public GridRangeInfo this[int index] => _ranges[index];

        // The range added last.
        public GridRangeInfo ActiveRange => _ranges.Count > 0 ? _ranges[_ranges.Count - 1] : GridRangeInfo.Empty;

        public int Add(GridRangeInfo range)
        {
            if (range == null || range.IsEmpty)
                return -1;
            _ranges.Add(range);
            OnChanged();
            return _ranges.Count - 1;
        }

        public void Remove(GridRangeInfo range)
        {
            if (_ranges.Remove(range))
                OnChanged();
        }

        public void Clear()
        {
            if (_ranges.Count == 0)
                return;
            _ranges.Clear();
            OnChanged();
        }

        public bool Contains(GridRangeInfo range)
        {
            return _ranges.Contains(range);
        }

        public GridRangeInfoList Clone()
        {
            return new GridRangeInfoList(_ranges.ConvertAll(r => r.Clone()));
        }

        // The range holding the given one and every range of the list.
        public GridRangeInfo GetOuterRange(GridRangeInfo range)
        {
            GridRangeInfo outer = range ?? GridRangeInfo.Empty;
            foreach (GridRangeInfo r in _ranges)
                outer = outer.UnionRange(r);
            return outer;
        }

        public GridRangeInfoList GetRangesIntersecting(GridRangeInfo range)
        {
            return new GridRangeInfoList(_ranges.FindAll(r => r.IntersectsWith(range)));
        }

        // Puts the given ranges in place of these, raising Changed once.
        internal void Reset(IEnumerable<GridRangeInfo> ranges)
        {
            _ranges.Clear();
            _ranges.AddRange(ranges);
            OnChanged();
        }

        public IEnumerator<GridRangeInfo> GetEnumerator()
        {
            return new List<GridRangeInfo>(_ranges).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        private void OnChanged()
        {
            Changed?.Invoke(this, EventArgs.Empty);
        }
    }
}
