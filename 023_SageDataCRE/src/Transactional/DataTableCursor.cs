/*
 * Exposes a DataTable as a record cursor over a DataView, moving a row position through the view
 * and copying each fetched row into a detached buffer row that callers read and write through the
 * indexers. The constructor builds field and index schemas from the table's primary key. Fetch
 * methods move the position and refresh the buffer, FetchEQ looks up the row matching the key
 * values written into the buffer, and SetFilter turns filter objects into a RowFilter expression.
 * Close, Break, Dispose and the finalizer share one transition out of the open state, after which
 * the view and schemas are dropped.
 */
using System;
using System.Text;
using System.Data;
using System.Collections;
using System.Globalization;

using Sage.Data.CRE;

namespace Sage.Data.CRE.Transactional {
  /// <summary>
  /// Position state is kept as an index into the current sorted and filtered view, not into the
  /// table, so changing Index or the filter changes which row a given position refers to.
  /// </summary>
  internal class DataTableCursor : DataRecordBufferBase, IDataCursor, IDisposable, IBreakableCursor, IDataFilter {
    CursorState _state;
    IDataConnection _con;
    DataView _view;
    int _index;
    int _curRowIndex;
    
    DataRow _curRowBuffer;

    DataIndexSchema _indexSchema;
    private DataTableFieldSchema _fieldSchema;

    public DataTableCursor(IDataConnection con, DataTable dt) {
      // The key is needed both for the index schema and for DataView.Find in FetchEQ.
      if (dt.PrimaryKey.Length == 0)
        throw new ArgumentException("DataTable requires a primary key.");
      _state = CursorState.CatalogOpened;
      _con = con;
      _view = new DataView(dt);
      // With ApplyDefaultSort the view sorts by the primary key, matching index 0.
      _view.ApplyDefaultSort = true;
      _fieldSchema = new DataTableFieldSchema(_view.Table);
      String[] fieldNames = new String[dt.PrimaryKey.Length];
      int[] fieldNums = new int[dt.PrimaryKey.Length];
      for (int i = 0; i < fieldNames.Length; i++) {
        fieldNames[i] = dt.PrimaryKey[i].ColumnName;
        fieldNums[i] = _fieldSchema.GetFieldNum(fieldNames[i]);
      }
      this._indexSchema = DataIndexSchema.PrimaryKeyAndNoKey(fieldNames, fieldNums);
      _index = 0;
      // Starting at -1 places the cursor before the first row, so the first FetchNext lands on row
      // 0.
      _curRowIndex = -1;

      // Creates the initial empty buffer row so the indexers work before any fetch.
      Clear();
    }

    ~DataTableCursor() {
      Close();
    }

    protected DataRow RowBuffer {
      get { return _curRowBuffer; }
    }

    protected DataRow CurrentRow {
      get { return _view[_curRowIndex].Row; }
    }

    #region Cursor manipulation members
    private void Close(CursorState state) {
      // Only the open state moves to a closed state, so later calls to Close, Break, Dispose or
      // the finalizer do nothing and Closed is raised at most once.
      if (_state == CursorState.CatalogOpened) {
        _state = state;
        _indexSchema = null;
        _fieldSchema = null;
        _view = null;
        if (Closed != null)
          Closed(this, EventArgs.Empty);
      }
    }

    /// <summary>
    /// Returns whether the position is on a row; otherwise it clamps the position to -1 or the row
    /// count. With 3 rows, a position of 5 becomes 3, so FetchPrevious then moves to 2, the last
    /// row.
    /// </summary>
    private bool ValidRowIndex() {
      int rowCount = _view.Count;
      if (_curRowIndex > -1 && _curRowIndex < rowCount)
        return true;
      else {
        if (_curRowIndex > rowCount)
          _curRowIndex = rowCount;
        else if (_curRowIndex < -1)
          _curRowIndex = -1;
        return false;
      }
    }

    private bool GetRowBuffer() {
      if (ValidRowIndex()) {
        // Copies values instead of keeping the table row, so edits through the indexers change
        // only the detached buffer, not the table.
        _curRowBuffer.ItemArray = CurrentRow.ItemArray;
        return true;
      } else
        return false;
    }

    #endregion

    #region IDataCursor
    public IDataConnection Connection {
      get { return _con; }
    }

    public IDataRecordBuffer RecordBuffer {
      get { return this; }
    }

    public IDataIndexSchema IndexSchema {
      get {
        Validations.OpenCursorState(_state);
        return _indexSchema;
      }
    }

    public CursorState State {
      get { return _state; }
    }

    public int Index {
      get {
        Validations.OpenCursorState(_state);
        return _index;
      }
      set {
        Validations.OpenCursorState(_state);
        _indexSchema.GetIndexName(value);
        _index = value;
        // Only index 0 keeps the primary-key sort; any other index leaves the view in its unsorted
        // order.
        if (_index == 0)
          _view.ApplyDefaultSort = true;
        else
          _view.ApplyDefaultSort = false;
      }
    }

    public int RecordCount {
      get {
        Validations.OpenCursorState(_state);
        return _view.Count;
      }
    }

    public void Close() {
      Close(CursorState.CatalogOpenedClosed);
    }

    public event EventHandler Closed;

    public bool FetchNext() {
      Validations.OpenCursorState(_state);
      _curRowIndex++;
      return this.GetRowBuffer();
    }

    public bool FetchPrevious() {
      Validations.OpenCursorState(_state);
      _curRowIndex--;
      return GetRowBuffer();
    }

    public bool FetchCurrent() {
      Validations.OpenCursorState(_state);
      return GetRowBuffer();
    }

    public bool FetchFirst() {
      Validations.OpenCursorState(_state);
      _curRowIndex = 0;
      return GetRowBuffer();
    }

    public bool FetchLast() {
      Validations.OpenCursorState(_state);
      // On an empty view this sets -1, so GetRowBuffer returns false.
      _curRowIndex = _view.Count - 1;
      return GetRowBuffer();
    }

    public bool FetchEQ() {
      Validations.OpenCursorState(_state);
      // Key values are read from the buffer by column ordinal, so callers fill the key fields
      // first, then call this.
      Validations.NoKeyNotAllowed(_index);
      DataColumn[] primaryKeyColumns = _view.Table.PrimaryKey;
      object[] values = new object[primaryKeyColumns.Length];
      for (int i=0;i<primaryKeyColumns.Length;i++) {
        values[i] = this[primaryKeyColumns[i].Ordinal];
      }
      // Find returns -1 when no row matches, which GetRowBuffer reports as false with the buffer
      // unchanged.
      _curRowIndex = _view.Find(values);
      return GetRowBuffer();
    }

    public void Dispose() {
      this.Close();
    }


    #endregion

    #region IDataRecordBuffer
    public override IDataFieldSchema FieldSchema {
      get { return _fieldSchema; }
    }

    public override object this[int i] {
      get { return _curRowBuffer[i]; }
      set { _curRowBuffer[i] = value; }
    }

    public override object this[string name] {
      get { return _curRowBuffer[name]; }
      set { _curRowBuffer[name] = value; }
    }

    public override void Clear() {
      // NewRow gives a detached row holding the column defaults; it is never added to the table.
      _curRowBuffer = _view.Table.NewRow();
    }

    #endregion

    #region IBreakableCursor
    public void Break() {
      Close(CursorState.CatalogOpenedBroken);
    }
    #endregion

    #region IDataFilter
    public void ClearFilter() {
      _view.RowFilter = string.Empty;
    }
	    
    /// <summary>
    /// Each filter adds one comparison, then its connector. For example, a Like filter on Name with
    /// the value O'Brien% becomes Name LIKE 'O''Brien%'.
    /// </summary>
    public void SetFilter(ArrayList filterList, bool pushDown) {
      StringBuilder sfilter = new StringBuilder();
      foreach (ValueFilter filter in filterList) {
        // NotLike is written as NOT before the field, and shares the LIKE operator below.
        if (filter.Operator == FilterCompareOperator.NotLike)
          sfilter.Append("NOT ");
        sfilter.Append(_fieldSchema.GetFieldName(filter.FieldNumber));
        switch (filter.Operator) {
          case (FilterCompareOperator.BetweenBounds):
            sfilter.Append(" = ");
            break;
          case (FilterCompareOperator.GreaterOrEqual):
            sfilter.Append(" >= ");
            break;
          case (FilterCompareOperator.GreaterThan):
            sfilter.Append(" > ");
            break;
          case (FilterCompareOperator.LessOrEqual):
            sfilter.Append(" <= ");
            break;
          case (FilterCompareOperator.Like):
          case (FilterCompareOperator.NotLike):
            sfilter.Append(" LIKE ");
            break;
          case (FilterCompareOperator.LessThan):
            sfilter.Append(" < ");
            break;
          case (FilterCompareOperator.NotEqual):
            sfilter.Append(" <> ");
            break;
        }
        // Field-number values compare two columns by name instead of against a literal.
        if (filter.ValueIsFieldNumber)
          sfilter.Append(_fieldSchema.GetFieldName((int)filter.Value));
        else
          switch (filter.Value.GetType().ToString()) {
            case ("System.String"):
              // Single quotes inside strings are doubled so the literal stays valid in the
              // expression.
              sfilter.AppendFormat("'{0}'", filter.Value.ToString().Replace("'", "''"));
              break;
            case ("System.DateTime"):
              // Dates go between # marks and are formatted with the invariant culture, so the
              // expression does not vary with the current culture.
              sfilter.AppendFormat(CultureInfo.InvariantCulture, "#{0}#", filter.Value);
              break;
            default:
              sfilter.AppendFormat(CultureInfo.InvariantCulture, "{0}", filter.Value);
              break;
          }
        switch (filter.Connector) {
          case (FilterConnector.And):
            sfilter.Append(" AND ");
            break;
          case (FilterConnector.Or):
            sfilter.Append(" OR ");
            break;
          default:
            break;
        }
      }

      // Setting RowFilter replaces any earlier filter, and the view's row count and positions
      // change with it.
      _view.RowFilter = sfilter.ToString();
    }

    #endregion
  
  }
}
