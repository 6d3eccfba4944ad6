// Part of the stand-in for Syncfusion.Windows.Forms.Grid.GridDataBoundGrid (Syncfusion.Grid): the
// grid binds a list that raises no change events (such as 008_HMDARAW's CollectionBase of LAR
// rows) through this view of it, so that GridDataBoundGrid.Refresh can tell the DataGridView
// which items were appended instead of making it rebuild every row.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    internal sealed class ListChangeNotifier : IBindingList, ITypedList
    {
        private readonly IList _list;
        private readonly List<object> _shown = new List<object>();

        public ListChangeNotifier(IList list)
        {
            _list = list;
            _shown.AddRange(_list.Cast<object>());
        }

        public event ListChangedEventHandler ListChanged;

        // Items appended to a non-empty list since the last call are announced one by one; any
        // other change (filled from empty, cleared, removed, replaced, sorted) resets the whole
        // list, which also puts the position on the first item (Mono's CurrencyManager leaves it
        // at -1 when items are added to an empty list).
        public void Refresh()
        {
            bool appended = _list.Count >= _shown.Count;
            for (int i = 0; appended && i < _shown.Count; i++)
                appended = ReferenceEquals(_list[i], _shown[i]);
            int first = _shown.Count;
            _shown.Clear();
            _shown.AddRange(_list.Cast<object>());
            if (!appended || first == 0)
                ListChanged?.Invoke(this, new ListChangedEventArgs(ListChangedType.Reset, -1));
            else
                for (int i = first; i < _shown.Count; i++)
                    ListChanged?.Invoke(this, new ListChangedEventArgs(ListChangedType.ItemAdded, i));
        }

        public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors)
        {
            return ListBindingHelper.GetListItemProperties(_list, listAccessors);
        }

        public string GetListName(PropertyDescriptor[] listAccessors)
        {
            return "";
        }

        // The grid reads the items as they were at the last Refresh.
        public object this[int index]
        {
            get { return _shown[index]; }
            set { throw new NotSupportedException(); }
        }

        public int Count => _shown.Count;

        public bool IsReadOnly => true;

        public bool IsFixedSize => true;

        public object SyncRoot => _list.SyncRoot;

        public bool IsSynchronized => false;

        public bool AllowNew => false;

        public bool AllowEdit => true;

        public bool AllowRemove => false;

        public bool SupportsChangeNotification => true;

        public bool SupportsSearching => false;

        public bool SupportsSorting => false;

        public bool IsSorted => false;

        public PropertyDescriptor SortProperty => null;

        public ListSortDirection SortDirection => ListSortDirection.Ascending;

        public IEnumerator GetEnumerator() => _shown.GetEnumerator();

        public bool Contains(object value) => _shown.Contains(value);

        public int IndexOf(object value) => _shown.IndexOf(value);

        public void CopyTo(Array array, int index) => ((ICollection)_shown).CopyTo(array, index);

        public int Add(object value) => throw new NotSupportedException();

        public void Clear() => throw new NotSupportedException();

        public void Insert(int index, object value) => throw new NotSupportedException();

        public void Remove(object value) => throw new NotSupportedException();

        public void RemoveAt(int index) => throw new NotSupportedException();

        public object AddNew() => throw new NotSupportedException();

        public void AddIndex(PropertyDescriptor property) { }

        public void RemoveIndex(PropertyDescriptor property) { }

        public void ApplySort(PropertyDescriptor property, ListSortDirection direction) => throw new NotSupportedException();

        public void RemoveSort() => throw new NotSupportedException();

        public int Find(PropertyDescriptor property, object key) => throw new NotSupportedException();
    }
}
