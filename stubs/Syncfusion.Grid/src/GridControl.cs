// Stand-in for Syncfusion.Windows.Forms.Grid.GridControl and GridListControl (Syncfusion.Grid): an
// unbound grid whose model keeps the cells (RowCount, ColCount, Model[row, col]), shown by a
// DataGridView in virtual mode; and a list of a data source's items shown in such a grid, one
// column per field (no row headers), with a selected item.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    /// <summary>
    /// Shows a GridModel's cells in a DataGridView in virtual mode: grid row r is DataGridView row
    /// r - 1, and values are read from and written to the model on demand. A column header is
    /// painted with grid row 0's view style, which also sets its text, and its renderer draws over
    /// it. GridListControl hosts such a grid and rebuilds it in Fill from its DataSource (an IList,
    /// or an IListSource's list) whenever the source, DisplayMember or a binding list changes. Row
    /// 0 holds field names and rows 1 to n the items' values, with one column per field, or only
    /// DisplayMember's field when MultiColumn is off. Its selected index is the current row minus
    /// 1.
    /// </summary>
    public class GridControl : GridControlBase
    {
        public GridControl()
        {
            VirtualMode = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
        }

        public new int RowCount
        {
            get { return Model.RowCount; }
            set { Model.RowCount = value; }
        }

        public new int ColCount
        {
            get { return Model.ColCount; }
            set { Model.ColCount = value; }
        }

        public GridModelRowColSizeIndexer RowHeights => Model.RowHeights;

        public GridModelRowColSizeIndexer ColWidths => Model.ColWidths;

        public GridModelRowColOperations Cols => Model.Cols;

        public GridCellModelCollection CellModels => Model.CellModels;

        // The style a cell is shown with.
        public GridStyleInfo GetViewStyleInfo(int rowIndex, int colIndex)
        {
            return GetViewStyle(rowIndex, colIndex);
        }

        protected override void OnCellValueNeeded(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValueNeeded(e);
            e.Value = Model.GetDataValue(e.RowIndex + 1, GridColumnOf(e.ColumnIndex));
        }

        protected override void OnCellValuePushed(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValuePushed(e);
            Model.SetDataValue(e.RowIndex + 1, GridColumnOf(e.ColumnIndex), e.Value);
        }

        protected override void OnColumnAdded(DataGridViewColumnEventArgs e)
        {
            base.OnColumnAdded(e);
            e.Column.HeaderText = "";
        }

        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex != -1 || e.ColumnIndex < 0)
            {
                base.OnCellPainting(e);
                return;
            }
            // A header shows its view style (PrepareViewStyleInfo may change its text and cell
            // type), drawn by its cell type's renderer over the painted header; a changed text is
            // painted again (this paint has the old one).
            int col = GridColumnOf(e.ColumnIndex);
            GridStyleInfo style = GetViewStyle(0, col);
            if (Columns[e.ColumnIndex].HeaderText != style.Text)
            {
                Columns[e.ColumnIndex].HeaderText = style.Text;
                InvalidateCell(e.ColumnIndex, -1);
            }
            base.OnCellPainting(e);
            if (!e.Handled)
                e.Paint(e.ClipBounds, e.PaintParts);
            e.Handled = true;
            GetCellRenderer(style.CellModel, 0, col).Draw(e.Graphics, e.CellBounds, 0, col, style);
        }
    }

    public class GridListControl : ListControl
    {
        private object _dataSource;
        private string _displayMember = "";
        private string _valueMember = "";
        private IList _items;
        private PropertyDescriptorCollection _fields;

        public GridListControl()
        {
            Grid = new GridControl { Dock = DockStyle.Fill, ReadOnly = true, ListBoxMode = true, RowHeadersVisible = false };
            Grid.AllowSelection = GridSelectionFlags.Row;
            Controls.Add(Grid);
        }

        public new event EventHandler SelectedValueChanged;

        public GridControl Grid { get; }

        public GridStyleInfo TableStyle => Grid.TableStyle;

        public bool AllowResizeColumns { get; set; } = true;

        public bool AutoSizeColumns { get; set; }

        public bool FillLastColumn { get; set; }

        public bool MultiColumn { get; set; } = true;

        public new object DataSource
        {
            get { return _dataSource; }
            set
            {
                if (_dataSource is IBindingList)
                    ((IBindingList)_dataSource).ListChanged -= DataSource_ListChanged;
                _dataSource = value;
                if (_dataSource is IBindingList)
                    ((IBindingList)_dataSource).ListChanged += DataSource_ListChanged;
                Fill();
            }
        }

        public new string DisplayMember
        {
            get { return _displayMember; }
            set { _displayMember = value ?? ""; Fill(); base.DisplayMember = _displayMember; }
        }

        public new string ValueMember
        {
            get { return _valueMember; }
            set { _valueMember = value ?? ""; }
        }

        public override int SelectedIndex
        {
            get { return Grid.CurrentCell.RowIndex >= 1 ? Grid.CurrentCell.RowIndex - 1 : -1; }
            set
            {
                if (value >= 0 && value < Grid.RowCount)
                    Grid.CurrentCell.SetCurrentCellNoActivate(value + 1, 1);
                SelectedValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public object SelectedItem
        {
            get { return _items != null && SelectedIndex >= 0 && SelectedIndex < _items.Count ? _items[SelectedIndex] : null; }
            set { SelectedIndex = _items?.IndexOf(value) ?? -1; }
        }

        public new object SelectedValue
        {
            get { return Member(SelectedItem, _valueMember); }
            set
            {
                if (_items == null)
                    return;
                for (int i = 0; i < _items.Count; i++)
                    if (Equals(Member(_items[i], _valueMember), value))
                    {
                        SelectedIndex = i;
                        return;
                    }
            }
        }

        // The list changed (a sort): the rows are shown again.
        private void DataSource_ListChanged(object sender, ListChangedEventArgs e)
        {
            Fill();
        }

        protected override void RefreshItem(int index)
        {
            Fill();
        }

        protected override void SetItemsCore(IList items)
        {
            DataSource = items;
        }

        // The item at a point in client coordinates; -1 off the items.
        public int IndexFromPoint(Point point)
        {
            int row, col;
            Grid.PointToRowCol(Grid.PointToClient(PointToScreen(point)), out row, out col);
            return row >= 1 && row <= Grid.RowCount ? row - 1 : -1;
        }

        private object Member(object item, string name)
        {
            if (item == null || string.IsNullOrEmpty(name) || _fields == null)
                return item;
            PropertyDescriptor field = _fields.Find(name, true);
            return field != null ? field.GetValue(item) : item;
        }

        // One row per item, one column per field (only DisplayMember when not MultiColumn).
        private void Fill()
        {
            _items = _dataSource is IListSource ? ((IListSource)_dataSource).GetList() : _dataSource as IList;
            _fields = _items != null ? ListBindingHelper.GetListItemProperties(_items) : null;
            if (_items == null || _fields == null)
            {
                Grid.RowCount = 0;
                Grid.ColCount = 0;
                return;
            }
            var shown = new ArrayList();
            foreach (PropertyDescriptor field in _fields)
                if (MultiColumn || field.Name == _displayMember)
                    shown.Add(field);
            Grid.ColCount = shown.Count;
            Grid.RowCount = _items.Count;
            for (int c = 0; c < shown.Count; c++)
            {
                var field = (PropertyDescriptor)shown[c];
                Grid.Model.SetDataValue(0, c + 1, field.Name);
                for (int r = 0; r < _items.Count; r++)
                    Grid.Model.SetDataValue(r + 1, c + 1, field.GetValue(_items[r]));
            }
            Grid.Invalidate();
        }
    }
}
