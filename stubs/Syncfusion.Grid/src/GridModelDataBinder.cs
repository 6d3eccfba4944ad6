// Stand-in for Syncfusion.Windows.Forms.Grid.GridModelDataBinder, GridHierarchyLevel and
// GridBoundRecordState (Syncfusion.Grid): the records a GridDataBoundGrid shows, read and written
// through the binding's CurrencyManager (grid row r is record r - 1), its edit state and
// position. With relations added (AddRelation) a DataSet is shown as a hierarchy: each record of a
// level followed by its child records, a child record showing the fields its level lays out
// (LayoutColumns) in the columns of the top level.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridModelDataBinder
    {
        private readonly GridDataBoundGrid _grid;
        private CurrencyManager _currencyManager;
        private bool _editing;

        internal GridModelDataBinder(GridDataBoundGrid grid)
        {
            _grid = grid;
            RootHierarchyLevel = new GridHierarchyLevel(this, null, 0);
        }

        public event ListChangedEventHandler BindingListChanged;

        public event EventHandler DataSourceChanged;

        // The record the current cell is on entered or left edit mode.
        public event EventHandler EditModeChanged;

        public object DataSource
        {
            get { return _grid.DataSource; }
            set { _grid.DataSource = value; }
        }

        public string DataMember
        {
            get { return _grid.DataMember; }
            set { _grid.DataMember = value; }
        }

        public GridHierarchyLevel RootHierarchyLevel { get; private set; }

        internal List<GridHierarchyLevel> Levels { get; } = new List<GridHierarchyLevel>();

        internal bool IsHierarchical => Levels.Count > 0;

        public bool EnableAddNew
        {
            get { return _grid.EnableAddNew; }
            set { _grid.EnableAddNew = value; }
        }

        public bool EnableEdit => _grid.EnableEdit;

        // Records can be added at the append row.
        public bool AllowAddNew => _grid.EnableAddNew && (List as IBindingList)?.AllowNew == true;

        public int CurrentPosition
        {
            get { return _currencyManager?.Position ?? -1; }
            set
            {
                if (_currencyManager != null && value >= 0 && value < _currencyManager.Count)
                    _currencyManager.Position = value;
                CheckEditMode();
            }
        }

        public int RecordCount => List?.Count ?? 0;

        public bool IsAddNew => (Current as DataRowView)?.IsNew ?? false;

        public bool IsEditing => _editing;

        public void SetDataBinding(object dataSource, string dataMember)
        {
            _grid.SetDataBinding(dataSource, dataMember);
        }

        // A child level shown under each record of the last level, its records through the
        // relation.
        public GridHierarchyLevel AddRelation(string relationName)
        {
            GridHierarchyLevel parent = Levels.Count > 0 ? Levels[Levels.Count - 1] : RootHierarchyLevel;
            var level = new GridHierarchyLevel(this, relationName, parent.Level + 1);
            Levels.Add(level);
            return level;
        }

        public void ResetHierarchyLevels()
        {
            Levels.Clear();
            RootHierarchyLevel = new GridHierarchyLevel(this, null, 0);
        }

        public void AddNew()
        {
            _currencyManager?.AddNew();
            CheckEditMode();
        }

        public void BeginEdit()
        {
            (Current as IEditableObject)?.BeginEdit();
            CheckEditMode();
        }

        public void EndEdit()
        {
            _currencyManager?.EndCurrentEdit();
            CheckEditMode();
        }

        public void CancelEdit()
        {
            _currencyManager?.CancelCurrentEdit();
            CheckEditMode();
        }

        // The index in GridBoundColumns of the field a grid column shows; -1 for none.
        public int ColIndexToField(int colIndex)
        {
            return _grid.BoundColumnIndexAt(colIndex);
        }

        public int RowIndexToPosition(int rowIndex)
        {
            return rowIndex - 1;
        }

        public int RowIndexToListManagerPosition(int rowIndex)
        {
            return rowIndex - 1;
        }

        public int PositionToRowIndex(int position)
        {
            return position + 1;
        }

        public GridBoundRecordState GetRecordStateAtRowIndex(int rowIndex)
        {
            object item = ItemAt(rowIndex);
            var record = item as HierarchyRecord;
            if (record != null)
                return new GridBoundRecordState(record.Level, record.View ?? (object)List, rowIndex - 1);
            return new GridBoundRecordState(0, List, rowIndex - 1);
        }

        // Removes the records at positions from..to.
        public void RemoveRecords(int from, int to)
        {
            IList list = List;
            if (list == null)
                return;
            for (int position = Math.Min(to, list.Count - 1); position >= from; position--)
            {
                var record = list[position] as HierarchyRecord;
                if (record != null)
                    record.Row.Delete();
                else
                    list.RemoveAt(position);
            }
            CheckEditMode();
        }

        internal IList List => _currencyManager?.List;

        internal object Current => _currencyManager != null && _currencyManager.Position >= 0 && _currencyManager.Position < _currencyManager.Count ? _currencyManager.Current : null;

        internal void Attach(CurrencyManager currencyManager)
        {
            if (ReferenceEquals(currencyManager, _currencyManager))
                return;
            if (_currencyManager != null)
                _currencyManager.ListChanged -= OnListChanged;
            _currencyManager = currencyManager;
            if (_currencyManager != null)
                _currencyManager.ListChanged += OnListChanged;
        }

        internal void RaiseDataSourceChanged()
        {
            DataSourceChanged?.Invoke(this, EventArgs.Empty);
        }

        // Raises EditModeChanged when the current record entered or left edit.
        internal void CheckEditMode()
        {
            DataRowView current = Current as DataRowView ?? (Current as HierarchyRecord)?.RowView;
            bool editing = current != null && (current.IsEdit || current.IsNew);
            if (editing == _editing)
                return;
            _editing = editing;
            EditModeChanged?.Invoke(this, EventArgs.Empty);
        }

        internal object ItemAt(int rowIndex)
        {
            IList list = List;
            return list != null && rowIndex >= 1 && rowIndex <= list.Count ? list[rowIndex - 1] : null;
        }

        // The record of a row (the DataRow of a DataRowView), to find it again after a sort.
        internal object RecordAt(int rowIndex)
        {
            object item = ItemAt(rowIndex);
            return (item as DataRowView)?.Row ?? (item as HierarchyRecord)?.Row ?? item;
        }

        internal int RowOfRecord(object record)
        {
            IList list = List;
            if (list == null)
                return -1;
            for (int i = 0; i < list.Count; i++)
            {
                object item = list[i];
                if (ReferenceEquals(item, record) || ReferenceEquals((item as DataRowView)?.Row, record) || ReferenceEquals((item as HierarchyRecord)?.Row, record))
                    return i + 1;
            }
            return -1;
        }

        internal object GetValue(int rowIndex, int colIndex)
        {
            object item = ItemAt(rowIndex);
            PropertyDescriptor property = PropertyOf(colIndex);
            return item == null || property == null ? null : property.GetValue(item);
        }

        // Writes a value into a record (the append row adds one first); text is converted to the
        // field's type, empty text to no value.
        internal void SetValue(int rowIndex, int colIndex, object value)
        {
            if (rowIndex > RecordCount && AllowAddNew)
                AddNew();
            object item = ItemAt(rowIndex);
            PropertyDescriptor property = PropertyOf(colIndex);
            if (item == null || property == null)
                throw new ArgumentOutOfRangeException(nameof(rowIndex), "There is no record at row " + rowIndex + ".");
            property.SetValue(item, ConvertValue(value, property, item));
            CheckEditMode();
        }

        private PropertyDescriptor PropertyOf(int colIndex)
        {
            GridBoundColumn column = _grid.BoundColumnAt(colIndex);
            if (column == null || _currencyManager == null)
                return null;
            return _currencyManager.GetItemProperties().Find(column.MappingName, true);
        }

        private static object ConvertValue(object value, PropertyDescriptor property, object item)
        {
            bool dataRow = item is DataRowView || item is HierarchyRecord;
            Type type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            var text = value as string;
            if (value == null || value is DBNull || (text != null && text.Length == 0 && type != typeof(string)))
                return dataRow ? DBNull.Value : null;
            if (text == null || type == typeof(string) || type == typeof(object) || dataRow)
                return value;
            TypeConverter converter = TypeDescriptor.GetConverter(type);
            return converter.ConvertFromString(null, CultureInfo.CurrentCulture, text);
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            BindingListChanged?.Invoke(this, e);
            CheckEditMode();
        }
    }

    public class GridHierarchyLevel
    {
        private readonly GridModelDataBinder _binder;

        internal GridHierarchyLevel(GridModelDataBinder binder, string relationName, int level)
        {
            _binder = binder;
            RelationName = relationName;
            Level = level;
        }

        public string RelationName { get; }

        public int Level { get; }

        /// <summary>
        /// ShowHeaders is only stored; nothing in this stub reads it, so no level gets its own row
        /// of column headers. In Syncfusion, this setting decides whether a hierarchy level shows a
        /// header row above its records.
        /// </summary>
        public bool ShowHeaders { get; set; } = true;

        internal string[] Columns { get; private set; }

        // The fields this level shows, one per grid column from the first.
        public void LayoutColumns(string[] columns)
        {
            Columns = columns;
        }
    }

    public class GridBoundRecordState
    {
        internal GridBoundRecordState(int levelIndex, object table, int position)
        {
            LevelIndex = levelIndex;
            Table = table;
            Position = position;
        }

        // 0 for the top level of a hierarchy (and every record of a flat grid).
        public int LevelIndex { get; }

        // The list the record belongs to.
        public object Table { get; }

        public int Position { get; }
    }

    // One record of a hierarchy as the grid lists it.
    internal sealed class HierarchyRecord
    {
        public HierarchyRecord(int level, DataRowView rowView, DataView view)
        {
            Level = level;
            RowView = rowView;
            View = view;
        }

        public int Level { get; }

        public DataRowView RowView { get; }

        public DataRow Row => RowView.Row;

        public DataView View { get; }
    }

    // A DataSet as the list of a hierarchy: the records of the top table, each followed by its
    // child records (through the relations, level by level). Its fields are those of the top
    // level; a child record shows, in the place of the top level's n-th field, the n-th field its
    // level lays out.
    internal sealed class HierarchyList : IBindingList, ITypedList
    {
        private readonly DataView _root;
        private readonly GridModelDataBinder _binder;
        private readonly List<string> _rootFields;
        private readonly List<HierarchyRecord> _records = new List<HierarchyRecord>();
        private readonly PropertyDescriptorCollection _properties;

        public HierarchyList(DataView root, GridModelDataBinder binder, List<string> rootFields)
        {
            _root = root;
            _binder = binder;
            _rootFields = rootFields;
            var properties = new List<PropertyDescriptor>();
            for (int i = 0; i < rootFields.Count; i++)
                properties.Add(new FieldDescriptor(this, rootFields[i], i));
            _properties = new PropertyDescriptorCollection(properties.ToArray());
            Build();
            if (root.Table.DataSet != null)
                foreach (DataTable table in root.Table.DataSet.Tables)
                    if (table != root.Table)
                        table.RowChanged += (sender, e) => { if (e.Action != DataRowAction.Change) Rebuild(); };
            _root.ListChanged += (sender, e) => { if (e.ListChangedType != ListChangedType.ItemChanged) Rebuild(); };
        }

        public event ListChangedEventHandler ListChanged;

        public void Rebuild()
        {
            Build();
            ListChanged?.Invoke(this, new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        private void Build()
        {
            _records.Clear();
            foreach (DataRowView row in _root)
                Add(0, row, _root);
        }

        private void Add(int level, DataRowView row, DataView view)
        {
            _records.Add(new HierarchyRecord(level, row, view));
            if (level >= _binder.Levels.Count)
                return;
            DataView children = row.CreateChildView(_binder.Levels[level].RelationName);
            foreach (DataRowView child in children)
                Add(level + 1, child, children);
        }

        // The field of a record shown in the place of the top level's n-th field.
        private string FieldOf(HierarchyRecord record, int position)
        {
            if (record.Level == 0)
                return _rootFields[position];
            string[] columns = _binder.Levels[record.Level - 1].Columns;
            if (columns == null)
                return position < record.Row.Table.Columns.Count ? record.Row.Table.Columns[position].ColumnName : null;
            return position < columns.Length ? columns[position] : null;
        }

        public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors) => _properties;

        public string GetListName(PropertyDescriptor[] listAccessors) => _root.Table.TableName;

        public object this[int index] { get { return _records[index]; } set { throw new NotSupportedException(); } }

        public int Count => _records.Count;

        public bool IsReadOnly => false;

        public bool IsFixedSize => false;

        public object SyncRoot => this;

        public bool IsSynchronized => false;

        public bool AllowNew => false;

        public bool AllowEdit => true;

        public bool AllowRemove => true;

        public bool SupportsChangeNotification => true;

        public bool SupportsSearching => false;

        public bool SupportsSorting => false;

        public bool IsSorted => false;

        public PropertyDescriptor SortProperty => null;

        public ListSortDirection SortDirection => ListSortDirection.Ascending;

        public IEnumerator GetEnumerator() => _records.GetEnumerator();

        public bool Contains(object value) => _records.Contains(value as HierarchyRecord);

        public int IndexOf(object value) => _records.IndexOf(value as HierarchyRecord);

        public void CopyTo(Array array, int index) => ((ICollection)_records).CopyTo(array, index);

        public int Add(object value) => throw new NotSupportedException();

        public void Clear() => throw new NotSupportedException();

        public void Insert(int index, object value) => throw new NotSupportedException();

        public void Remove(object value) => (value as HierarchyRecord)?.Row.Delete();

        public void RemoveAt(int index) => _records[index].Row.Delete();

        public object AddNew() => throw new NotSupportedException();

        public void AddIndex(PropertyDescriptor property) { }

        public void RemoveIndex(PropertyDescriptor property) { }

        public void ApplySort(PropertyDescriptor property, ListSortDirection direction) => throw new NotSupportedException();

        public void RemoveSort() { }

        public int Find(PropertyDescriptor property, object key) => -1;

        private sealed class FieldDescriptor : PropertyDescriptor
        {
            private readonly HierarchyList _list;
            private readonly int _position;

            public FieldDescriptor(HierarchyList list, string name, int position) : base(name, null)
            {
                _list = list;
                _position = position;
            }

            public override Type ComponentType => typeof(HierarchyRecord);

            public override bool IsReadOnly => false;

            public override Type PropertyType => typeof(object);

            public override bool CanResetValue(object component) => false;

            public override object GetValue(object component)
            {
                var record = (HierarchyRecord)component;
                string field = _list.FieldOf(record, _position);
                return field != null && record.Row.Table.Columns.Contains(field) && record.Row.RowState != DataRowState.Deleted ? record.Row[field] : null;
            }

            public override void SetValue(object component, object value)
            {
                var record = (HierarchyRecord)component;
                string field = _list.FieldOf(record, _position);
                if (field != null && record.Row.Table.Columns.Contains(field))
                    record.Row[field] = value ?? DBNull.Value;
            }

            public override void ResetValue(object component) { }

            public override bool ShouldSerializeValue(object component) => false;
        }
    }
}
