// Stand-in for Syncfusion.Windows.Forms.Grid.GridBoundColumn, the GridBoundColumns collection and
// the BaseStylesMap collection (Syncfusion.Grid), as 008_HMDARAW uses them. Each bound column is
// one DataGridViewTextBoxColumn of the grid, bound by MappingName and titled by HeaderText; the
// n-th column added is grid column n (column 0 being the row header).
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridBoundColumn
    {
        public GridBoundColumn()
        {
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

        public GridStyleInfo StyleInfo { get; } = new GridStyleInfo();

        internal void ApplyStyle()
        {
            var style = new DataGridViewCellStyle();
            StyleInfo.ApplyTo(style, Column.DataGridView?.Font);
            Column.DefaultCellStyle = style;
            if (StyleInfo.CellValueType != null)
                Column.ValueType = StyleInfo.CellValueType;
            if (StyleInfo.HasReadOnly)
                Column.ReadOnly = StyleInfo.ReadOnly;
        }
    }

    public class GridBoundColumnsCollection
    {
        private readonly GridDataBoundGrid _grid;
        private readonly List<GridBoundColumn> _columns = new List<GridBoundColumn>();

        internal GridBoundColumnsCollection(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        public void AddRange(GridBoundColumn[] columns)
        {
            foreach (GridBoundColumn column in columns)
            {
                _columns.Add(column);
                _grid.AddBoundColumn(column);
            }
        }

        internal void ApplyStyles()
        {
            _columns.ForEach(c => c.ApplyStyle());
        }

        internal GridBoundColumn Find(string mappingName)
        {
            return _columns.Find(c => string.Equals(c.MappingName, mappingName, StringComparison.OrdinalIgnoreCase));
        }
    }

    public class GridBaseStylesMap
    {
        private readonly GridDataBoundGrid _grid;
        private readonly List<GridBaseStyle> _styles = new List<GridBaseStyle>();

        internal GridBaseStylesMap(GridDataBoundGrid grid)
        {
            _grid = grid;
        }

        public void AddRange(GridBaseStyle[] styles)
        {
            foreach (GridBaseStyle style in styles)
            {
                _styles.Add(style);
                style.StyleInfo.Changed += (sender, e) => _grid.ApplyGridStyles();
            }
            _grid.ApplyGridStyles();
        }

        internal GridBaseStyle Find(string name)
        {
            return _styles.Find(s => s.Name == name);
        }
    }
}
