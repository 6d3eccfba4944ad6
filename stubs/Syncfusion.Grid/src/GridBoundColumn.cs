// Stand-in for Syncfusion.Windows.Forms.Grid.GridBoundColumn, the GridBoundColumns collection and
// the BaseStylesMap collection (Syncfusion.Grid). Each bound column is one DataGridView column of
// the grid, bound by MappingName and titled by HeaderText; the n-th column added is grid column n
// (column 0 being the row header) until the user moves columns. The base styles "Standard",
// "Header", "Column Header" and "Row Header" are always there.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridBoundColumn : Component
    {
        public GridBoundColumn()
        {
            // Every change to StyleInfo is reapplied to the DataGridView column at once.
            StyleInfo.Changed += (sender, e) => ApplyStyle();
        }

        internal DataGridViewTextBoxColumn Column { get; } = new DataGridViewTextBoxColumn();

        public string HeaderText
        {
            get { return Column.HeaderText; }
            set { Column.HeaderText = value; }
        }

        // Name of the list item property (or DataTable column) shown in this column.
        public string MappingName
        {
            get { return Column.DataPropertyName; }
            set
            {
                Column.Name = value;
                Column.DataPropertyName = value;
            }
        }

        public bool ReadOnly
        {
            get { return Column.ReadOnly; }
            set { Column.ReadOnly = value; }
        }

        public object Tag { get; set; }

        public GridStyleInfo StyleInfo { get; } = new GridStyleInfo();

        /// <summary>
        /// Rebuilds the column's DefaultCellStyle from StyleInfo, using the grid's font once the
        /// column is in a grid. ValueType and ReadOnly follow the style only when it sets them. In
        /// Syncfusion there is no DataGridView column, and the grid paints its cells from the style
        /// itself.
        /// </summary>
        internal void ApplyStyle()
        {
            var style = new DataGridViewCellStyle();
            StyleInfo.ApplyTo(style, Column.DataGridView?.Font);
            Column.DefaultCellStyle = style;
            if (StyleInfo.CellValueType != null)
                Column.ValueType = StyleInfo.CellValueType;
            if (StyleInfo.HasReadOnly)
                Column.ReadOnly = StyleInfo.ReadOnly;
            Column.DataGridView?.Invalidate();
        }
    }

    public class GridBoundColumnsCollection : IList
    {
        private readonly GridDataBoundGrid _grid;

        internal GridBoundColumnsCollection(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        internal List<GridBoundColumn> List { get; } = new List<GridBoundColumn>();

        public int Count => List.Count;

        public GridBoundColumn this[int index] => List[index];

        public GridBoundColumn this[string mappingName] => Find(mappingName);

        object IList.this[int index]
        {
            get { return List[index]; }
            set { throw new NotSupportedException(); }
        }

        public int Add(GridBoundColumn column)
        {
            List.Add(column);
            _grid.AddBoundColumn(column);
            _grid.RebindColumns();
            return List.Count - 1;
        }

        public void AddRange(GridBoundColumn[] columns)
        {
            foreach (GridBoundColumn column in columns)
            {
                List.Add(column);
                _grid.AddBoundColumn(column);
            }
            _grid.RebindColumns();
        }

        public void Remove(GridBoundColumn column)
        {
            if (List.Remove(column))
            {
                _grid.RemoveBoundColumn(column);
                _grid.RebindColumns();
            }
        }

        public void Clear()
        {
            foreach (GridBoundColumn column in List.ToArray())
                if (List.Remove(column))
                    _grid.RemoveBoundColumn(column);
            _grid.RebindColumns();
        }

        public int IndexOf(GridBoundColumn column)
        {
            return List.IndexOf(column);
        }

        public bool Contains(GridBoundColumn column)
        {
            return List.Contains(column);
        }

        public IEnumerator GetEnumerator()
        {
            return List.ToArray().GetEnumerator();
        }

        internal void ApplyStyles()
        {
            List.ForEach(c => c.ApplyStyle());
        }

        internal GridBoundColumn Find(string mappingName)
        {
            return List.Find(c => string.Equals(c.MappingName, mappingName, StringComparison.OrdinalIgnoreCase));
        }

        int IList.Add(object value) => Add((GridBoundColumn)value);

        bool IList.Contains(object value) => Contains(value as GridBoundColumn);

        int IList.IndexOf(object value) => IndexOf(value as GridBoundColumn);

        void IList.Insert(int index, object value) => throw new NotSupportedException();

        void IList.Remove(object value) => Remove(value as GridBoundColumn);

        void IList.RemoveAt(int index) => Remove(List[index]);

        bool IList.IsReadOnly => false;

        bool IList.IsFixedSize => false;

        void ICollection.CopyTo(Array array, int index) => ((ICollection)List).CopyTo(array, index);

        object ICollection.SyncRoot => this;

        bool ICollection.IsSynchronized => false;
    }

    public class GridBaseStylesMap
    {
        private readonly GridControlBase _grid;
        private readonly List<GridBaseStyle> _styles = new List<GridBaseStyle>();

        internal GridBaseStylesMap(GridControlBase grid)
        {
            _grid = grid;
            foreach (string name in new[] { "Standard", "Header", "Column Header", "Row Header" })
                Add(new GridBaseStyle { Name = name });
        }

        // The base style of this name (made when missing).
        public GridBaseStyle this[string name]
        {
            get
            {
                GridBaseStyle style = Find(name);
                if (style == null)
                {
                    style = new GridBaseStyle { Name = name };
                    Add(style);
                }
                return style;
            }
        }

        public void AddRange(GridBaseStyle[] styles)
        {
            foreach (GridBaseStyle style in styles)
            {
                _styles.RemoveAll(s => s.Name == style.Name);
                Add(style);
            }
            _grid.ApplyGridStyles();
        }

        internal GridBaseStyle Find(string name)
        {
            return _styles.Find(s => s.Name == name);
        }

        private void Add(GridBaseStyle style)
        {
            _styles.Add(style);
            style.StyleInfo.Changed += (sender, e) =>
            {
                _grid.ApplyGridStyles();
                _grid.Invalidate();
            };
        }
    }
}
