/*
 * Presents a DataView as a bindable list whose order comes from this class's own sort, using a
 * comparer chosen per column, instead of the view's built-in sort. Sorting copies the view's rows
 * into a private array ordered by the sort column's values. While a sort is active, the indexer,
 * IndexOf, Find, RemoveAt and enumeration use that array. Other IList and ICollection members go
 * straight to the underlying view. Change events from the view and from its table trigger a
 * re-sort, then pass through to this list's own ListChanged subscribers.
 */
using System;
using System.Data;
using System.Collections;
using System.ComponentModel;

namespace Sage.AOF
{

/// <summary>
/// A binding list over a DataView that can be sorted by column using per-column comparers
/// </summary>
public class SortableDataView : 
    IBindingList,
    IList,
    ICollection,
    IEnumerable,
    ITypedList
{
    /// <summary>
    /// The same DataView is also held as IBindingList, IList and ITypedList so that members
    /// DataView implements explicitly can be called.
    /// </summary>
    private DataView _view = null;
    private IBindingList _bindingListView = null;
    private IList _listView = null;
    private ITypedList _typedListView = null;
    /// <summary>
    /// Backing delegate for ListChanged; it receives this class's own Reset notifications as well
    /// as events forwarded from the view.
    /// </summary>
    private ListChangedEventHandler _listChanged = null;
    private ListSortDirection _listSortDirection;

    private bool _sorted = false;
    private PropertyDescriptor _sortProperty = null;
    /// <summary>
    /// Set when a cell in the sort column is edited, so that the next ItemChanged from the view
    /// triggers a re-sort rather than being ignored.
    /// </summary>
    private bool _resortRequired = false;
    /// <summary>
    /// Empty string means no sort column; Sort() throws if it is still empty.
    /// </summary>
    private string _sortColumn = "";

    /// <summary>
    /// Row views in sorted order; only read while _sorted is true.
    /// </summary>
    private ArrayList _sortedArray = new ArrayList();
    /// <summary>
    /// Maps column name to the IComparer used to order that column's values.
    /// </summary>
    private Hashtable _comparerHash = new Hashtable();

    public SortableDataView(
        DataView view)
    {
        _view = view;
        _bindingListView = _view;
        _listView = _view;
        _typedListView = _view;

        view.Table.ColumnChanged  += 
            new DataColumnChangeEventHandler(Table_ColumnChanged);

        _bindingListView.ListChanged +=
            new ListChangedEventHandler(_bindingListView_ListChanged);

        // Only columns present at construction get a default comparer; a column added later needs
        // SetComparer before it can be sorted.
        AddDefaultComparers();
    }

    public DataView UnderlyingDataView
    {
        get
        {
            return _view;
        }
    }

    #region Public Methods
    public void Sort(
        string columnName, 
        ListSortDirection direction)
    {
        _sortColumn = columnName;
        // Only ApplySort records a PropertyDescriptor, so SortProperty is null after sorting by
        // name.
        _sortProperty = null;
        _listSortDirection = direction;
        _sorted = true;
        try
        {
            Sort();
        }
        catch
        {
            // Clears the sort state set above so a failed sort does not leave the list marked as
            // sorted, then rethrows.
            RemoveSort();
            throw;
        }
    }

    public void SetComparer(string columnName, IComparer comparer)
    {
        if(_comparerHash.Contains(columnName))
        {
            _comparerHash[columnName] = comparer;
        }
        else
        {
            _comparerHash.Add(columnName, comparer);
        }
    }
    #endregion

    #region Private Methods
    /// <summary>
    /// Rebuilds _sortedArray from the current rows of the view and tells listeners to reload.
    /// </summary>
    private void Sort()
    {
        _resortRequired = false;
        // Clears any sort on the DataView itself, so the rows are read in the view's unsorted
        // order before this class orders them.
        _bindingListView.RemoveSort();

        ArrayList sortList = new ArrayList();

        IComparer comparer = null;
        // Throws when there is no sort column or the column has no comparer, such as a column
        // added after construction.
        if((_sortColumn.Length > 0) &&
            (_comparerHash[_sortColumn] != null))
        {
            comparer = 
                (IComparer)_comparerHash[_sortColumn];
        }
        else
        {
            throw new Exception(
                string.Format(
                    "Unable to sort by {0}.  No IComparer implementation supplied", 
                    _sortColumn));
        }
            
        // Pairs each row's sort-column value with its row view, so the sorter orders the values
        // while the rows travel with them.
        foreach(DataRowView drv in _listView)
        {
            sortList.Add(
                new DictionaryEntry(
                    drv[_sortColumn], drv));
        }

        MergeSort sorter = new MergeSort();
        // The second argument is true for any direction other than Ascending, so Descending gives
        // a reversed order.
        sorter.DoSort(
            sortList, 
            _listSortDirection != ListSortDirection.Ascending, 
            comparer);

        _sortedArray.Clear();

        foreach(DictionaryEntry de in sortList)
        {
            _sortedArray.Add(de.Value);
        }

        // A Reset with index 0 tells bound controls to re-read the whole list, since every
        // position may have changed.
        if(_listChanged != null)
        {
            _listChanged(
                this,
                new ListChangedEventArgs(
                ListChangedType.Reset, 0));                
        }
    }

    private void AddDefaultComparers()
    {
        // Each default is a culture-aware Comparer using the culture current when the list is
        // built, so string order follows that culture.
        foreach(DataColumn column in _view.Table.Columns)
        {
            _comparerHash.Add(
                column.ColumnName, 
                new Comparer(System.Globalization.CultureInfo.CurrentCulture));
        }

    }
    #endregion

    #region IBindingList Members

    public void AddIndex(PropertyDescriptor property)
    {
        _bindingListView.AddIndex(property);
    }

    public bool AllowNew
    {
        get
        {
            return _bindingListView.AllowNew;
        }
    }

    public void ApplySort(PropertyDescriptor property, ListSortDirection direction)
    {
        _sorted = true;
        _sortProperty = property;
        // The descriptor's Name must match a column name, because it is used to look up both the
        // comparer and the cell values.
        _sortColumn = property.Name;
        _listSortDirection = direction;
        try
        {
            Sort();
        }
        catch
        {
            RemoveSort();
            throw;
        }
    }

    public PropertyDescriptor SortProperty
    {
        get
        {
            return _sortProperty;
        }
    }

    /// <summary>
    /// Only clears this class's own state; the DataView's sort stays cleared, and the old contents
    /// of _sortedArray are no longer read.
    /// </summary>
    public void RemoveSort()
    {
        _sortProperty = null;
        _sortColumn = "";
        _sorted = false;
        if(_listChanged != null)
        {
            _listChanged(
                this,
                new ListChangedEventArgs(
                ListChangedType.Reset, 0));                
        }
    }

    public int Find(
        PropertyDescriptor property, 
        object key)
    {        
        // While sorted, this is a linear scan over the sorted rows and returns the first match's
        // sorted position, or -1 when none matches. With rows sorted by Name descending as C, B,
        // A, finding "A" returns 2.
        if(_sorted == true)
        {
            IComparer comparer = null;
            if(_comparerHash.Contains(property.Name) == true)
            {
                comparer = 
                    (IComparer)_comparerHash[property.Name];
            }

            int matchIndex  = -1;
            for(int counter = 0; counter < _sortedArray.Count; counter++)
            {
                DataRowView drv = (DataRowView)_sortedArray[counter];
                if((drv != null) &&
                    (CompareValues(key, drv[property.Name], comparer) == 0))
                {
                    matchIndex = counter;
                    break;
                }

            }        
            return matchIndex;
        }
        else
        {
            return _bindingListView.Find(property, key);
        }
    }

    public bool SupportsSorting
    {
        get
        {
            return true;
        }
    }

    public bool IsSorted
    {
        get
        {
            return _sorted;
        }
    }

    public bool AllowRemove
    {
        get
        {
            return _bindingListView.AllowRemove;
        }
    }

    public bool SupportsSearching
    {
        get
        {
            return _bindingListView.SupportsSearching;
        }
    }

    public ListSortDirection SortDirection
    {
        get
        {
            return _listSortDirection;
        }
    }

    public event ListChangedEventHandler ListChanged 
    {
        // Synchronized locks on this instance, so concurrent add and remove calls on the delegate
        // are serialized.
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        add
        {
            _listChanged += value;
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        remove
        {
            _listChanged -= value;
        }
    }

    public bool SupportsChangeNotification
    {
        get
        {
            return true;
        }
    }

    public object AddNew()
    {
        return _bindingListView.AddNew();
    }

    public bool AllowEdit
    {
        get
        {
            return _bindingListView.AllowEdit;
        }
    }

    public void RemoveIndex(PropertyDescriptor property)
    {
        _bindingListView.RemoveIndex(property);

    }

    #endregion

    #region IList Members
    public object this[int index]
    {
        get
        {
            // Indexes by sorted position while sorted, otherwise by the view's own position.
            if(_sorted)
            {
                return _sortedArray[index];
            }
            else
            {
                return _listView[index];
            }
        }
        set
        {
            throw new Exception("Can't set the item through the view");
        }
    }

    public void RemoveAt(int index)
    {
        if(_sorted)
        {
            DataRowView drv = (DataRowView)_sortedArray[index];
            
            // Reads DataRowView's non-public Index property through reflection to turn the sorted
            // position into the row's position in the view, then removes the row there.
            int valueToRemove =
                (int)drv.GetType().GetProperty(
                    "Index", 
                    System.Reflection.BindingFlags.NonPublic | 
                    System.Reflection.BindingFlags.Instance).GetValue(drv, null);

            _listView.RemoveAt(valueToRemove);
            Sort();
        }
        else
        {
            _listView.RemoveAt(index);
        }
    }

    /// <summary>
    /// Insert, Remove, Contains and Add act on the underlying view; any re-sort comes from the
    /// ListChanged handler below.
    /// </summary>
    public void Insert(int index, object value)
    {
        _listView.Insert(index, value);
    }

    public void Clear()
    {
        _listView.Clear();
        // Ends the sort without raising a Reset of its own; listeners hear about the clear only
        // through the view's forwarded event.
        _sorted = false;
        _sortedArray.Clear();
    }

    public int IndexOf(object value)
    {
        if(_sorted)
        {
            return _sortedArray.IndexOf(value);
        }
        else
        {
            return _listView.IndexOf(value);
        }
    }

    public bool IsReadOnly
    {
        get
        {
            return _listView.IsReadOnly;
        }
    }

    public void Remove(object value)
    {
        _listView.Remove(value);
    }

    public bool Contains(object value)
    {
        return _listView.Contains(value);
    }

    public int Add(object value)
    {
        return _listView.Add(value);
    }

    public bool IsFixedSize
    {
        get
        {
            return _listView.IsFixedSize;
        }
    }
    #endregion

    #region ICollection Members
    public bool IsSynchronized
    {
        get
        {
            return _listView.IsSynchronized;
        }
    }

    public int Count
    {
        get
        {
            // Always the view's count, which equals the sorted array's length right after a sort.
            return _listView.Count;
        }
    }

    public void CopyTo(Array array, int index)
    {
        // Copies in the view's order, not the sorted order.
        _listView.CopyTo(array, index);
    }

    public object SyncRoot
    {
        get
        {
            return _listView.SyncRoot;
        }
    }
    #endregion

    #region IEnumerable Members
    public IEnumerator GetEnumerator()
    {
        if(_sorted)
        {
            return _sortedArray.GetEnumerator();
        }
        else
        {
            return _bindingListView.GetEnumerator();
        }
    }
    #endregion

    #region ListChangedEventHandling
    private void Table_ColumnChanged(
        object sender, 
        DataColumnChangeEventArgs e)
    {
        // The name check is a case-sensitive string comparison with the current sort column; edits
        // to other columns cannot change the order.
        if(e.Column.ColumnName == _sortColumn)
        {
            _resortRequired = true;
        }
    }

    private void _bindingListView_ListChanged(
        object sender, 
        ListChangedEventArgs e)
    {
        if(_sorted)
        {
            // Any change other than ItemChanged, such as an add, delete or reset, re-sorts.
            // ItemChanged re-sorts only if the sort column was edited.
            if((_resortRequired) ||
                (e.ListChangedType != ListChangedType.ItemChanged))
            {
                Sort();
            }
        }

        if(_listChanged != null)
        {
            // The view's event is passed on unchanged, so its indices refer to positions in the
            // view, not sorted positions.
            _listChanged(this, e);
        }
    }
    #endregion

    #region ITypedList Members

    public PropertyDescriptorCollection GetItemProperties(
        PropertyDescriptor[] listAccessors)
    {
        return _typedListView.GetItemProperties(listAccessors);
    }

    public string GetListName(
        PropertyDescriptor[] listAccessors)
    {
        return _typedListView.GetListName(listAccessors);
    }

    #endregion

    private int CompareValues(
        object key,
        object value,
        IComparer comparer)
    {
        // DBNull is ordered before any other value, and two DBNulls are equal. The column's
        // comparer, when present, decides every remaining case.
        if((key == DBNull.Value) &&
            (value == DBNull.Value))
        {
            return 0;
        }
        else if(key == DBNull.Value)
        {
            return -1;
        }
        else if(value == DBNull.Value)
        {
            return 1;
        }
        else if(comparer != null)
        {
            return comparer.Compare(key, value);
        }
        else if((key is IComparable) && 
            (value.GetType() == key.GetType()))
        {
            return ((IComparable)key).CompareTo(value);
        }
        else
        {
            return 0;
        }

    }
}
}
