// Stand-in for Syncfusion.Windows.Forms.Grid.GridModel and its row and column parts
// (Syncfusion.Grid): the cells of a grid as styles (Model[row, col]), their values, the sizes,
// hidden and frozen state of rows and columns, column styles, cell models, the command stack,
// clipboard and text exchange, selections, and the events the agents listen to. The base model
// keeps its cells itself (an unbound GridControl); GridDataBoundGridModel reads and writes the
// bound records. Indexes are grid rows and columns (row 0 the column header row, column 0 the row
// header).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridModel
    {
        private readonly Dictionary<long, GridStyleInfo> _cellStyles = new Dictionary<long, GridStyleInfo>();
        private readonly Dictionary<int, GridStyleInfo> _colStyles = new Dictionary<int, GridStyleInfo>();
        private bool _readOnly;
        private int _updating;
        private int _rowCount;
        private int _colCount;

        internal GridModel(GridControlBase grid)
        {
            Grid = grid;
            ColWidths = new GridModelRowColSizeIndexer(this, false);
            RowHeights = new GridModelRowColSizeIndexer(this, true);
            HideCols = new GridModelHideRowColsIndexer(this, false);
            HideRows = new GridModelHideRowColsIndexer(this, true);
            Cols = new GridModelRowColOperations(this, false);
            Rows = new GridModelRowColOperations(this, true);
            ColStyles = new GridModelColStylesIndexer(this);
            Options = new GridModelOptions(this);
            CommandStack = new GridModelCommandManager(this);
            CutPaste = new GridModelCutPaste(this);
            TextDataExchange = new GridModelTextDataExchange(this);
            Selections = new GridModelSelections(this);
            CellModels = new GridCellModelCollection(this);
            CellModels.Changed += (sender, e) => CellModelsChanged?.Invoke(this, e);
        }

        public event CollectionChangeEventHandler CellModelsChanged;

        public event GridCellsChangedEventHandler CellsChanged;

        public event GridClearingCellsEventHandler ClearingCells;

        public event GridCutPasteEventHandler ClipboardCanCopy;

        public event GridCutPasteEventHandler ClipboardCanCut;

        public event GridCutPasteEventHandler ClipboardCanPaste;

        public event GridCutPasteEventHandler ClipboardCopy;

        public event GridCutPasteEventHandler ClipboardCut;

        public event GridCutPasteEventHandler ClipboardPaste;

        public event GridCutPasteEventHandler ClipboardPasted;

        public event GridRowColHiddenEventHandler ColsHidden;

        public event GridRowColHidingEventHandler ColsHiding;

        public event GridRangeInsertedEventHandler ColsInserted;

        public event GridRangeMovedEventHandler ColsMoved;

        public event GridRangeRemovedEventHandler ColsRemoved;

        public event GridRowColSizeChangedEventHandler ColWidthsChanged;

        public event GridRowColSizeChangingEventHandler ColWidthsChanging;

        public event EventHandler CommandStackChanged;

        public event GridCountChangedEventHandler FrozenColCountChanged;

        public event GridMergeCellsChangedEventHandler MergeCellsChanged;

        public event GridPasteCellTextEventHandler PasteCellText;

        public event GridQueryCellInfoEventHandler QueryCellInfo;

        public event GridRowColSizeEventHandler QueryColWidth;

        public event GridRowColSizeChangedEventHandler RowHeightsChanged;

        public event GridRowColHiddenEventHandler RowsHidden;

        public event GridRowColHidingEventHandler RowsHiding;

        public event GridRangeInsertedEventHandler RowsInserted;

        public event GridRangeMovedEventHandler RowsMoved;

        public event GridRangeRemovedEventHandler RowsRemoved;

        public event GridCellTextEventHandler SaveCellFormattedText;

        public event GridSaveCellInfoEventHandler SaveCellInfo;

        public event GridCellTextEventHandler SaveCellText;

        public event GridSelectionChangedEventHandler SelectionChanged;

        internal GridControlBase Grid { get; }

        public GridModelRowColSizeIndexer ColWidths { get; }

        public GridModelRowColSizeIndexer RowHeights { get; }

        public GridModelHideRowColsIndexer HideCols { get; }

        public GridModelHideRowColsIndexer HideRows { get; }

        public GridModelRowColOperations Cols { get; }

        public GridModelRowColOperations Rows { get; }

        public GridModelColStylesIndexer ColStyles { get; }

        public GridModelOptions Options { get; }

        public GridModelCommandManager CommandStack { get; }

        public GridModelCutPaste CutPaste { get; }

        public GridModelTextDataExchange TextDataExchange { get; }

        public GridModelSelections Selections { get; }

        public GridRangeInfoList SelectedRanges => Selections.Ranges;

        public GridCellModelCollection CellModels { get; }

        public GridCellRendererBase CurrentCellRenderer => Grid.CurrentCell.Renderer;

        // The last row: one per record, the header row and the append row not counted in front.
        public virtual int RowCount
        {
            get { return _rowCount; }
            set
            {
                _rowCount = value;
                ((DataGridView)Grid).RowCount = Math.Max(0, value);
            }
        }

        public virtual int ColCount
        {
            get { return _colCount; }
            set
            {
                _colCount = value;
                while (Grid.Columns.Count < value)
                    Grid.Columns.Add(new DataGridViewTextBoxColumn());
                while (Grid.Columns.Count > Math.Max(0, value))
                    Grid.Columns.RemoveAt(Grid.Columns.Count - 1);
            }
        }

        public bool ReadOnly
        {
            get { return _readOnly; }
            set
            {
                _readOnly = value;
                Grid.UpdateReadOnly();
            }
        }

        public bool Updating => _updating > 0;

        // The style of a cell; what is set on it is saved to the cell.
        public GridStyleInfo this[int rowIndex, int colIndex] => ComposeStyle(rowIndex, colIndex, true);

        public void BeginUpdate(BeginUpdateOptions options)
        {
            _updating++;
            Grid.BeginUpdate(options);
        }

        public void EndUpdate()
        {
            if (_updating > 0)
                _updating--;
            Grid.EndUpdate();
        }

        public void CancelUpdate()
        {
            _updating = 0;
            Grid.CancelUpdate();
        }

        // Empties the values of the cells of the ranges that may be changed; ClearingCells may
        // do it instead.
        public bool ClearCells(GridRangeInfoList rangeList, bool clearStyle)
        {
            var e = new GridClearingCellsEventArgs(rangeList, clearStyle);
            if (RaisesClearingCells)
                ClearingCells?.Invoke(this, e);
            if (e.Handled)
                return e.Result;
            // clearStyle is not read here: only the cell values are emptied and any style set on
            // the cells stays, whereas in Syncfusion clearStyle true clears the cells' styles as
            // well.
            foreach (GridRangeInfo range in rangeList)
            {
                GridRangeInfo cells = range.ExpandRange(1, 1, RowCount, ColCount);
                for (int r = cells.Top; r <= cells.Bottom; r++)
                    for (int c = cells.Left; c <= cells.Right; c++)
                    {
                        GridStyleInfo style = ComposeStyle(r, c, false);
                        if (!style.ReadOnly && style.Enabled && !IsAppendRow(r))
                            SetCellValue(r, c, EmptyValue);
                    }
            }
            return true;
        }

        public bool ClearCells(GridRangeInfo range, bool clearStyle)
        {
            return ClearCells(new GridRangeInfoList(new[] { range }), clearStyle);
        }

        // Saves the edit of the current cell; false when it was not taken.
        public bool ConfirmChanges()
        {
            return Grid.CurrentCell.ConfirmChanges();
        }

        public void Refresh()
        {
            Grid.Refresh();
        }

        public void ResetVolatileData()
        {
            // This stub only repaints here, because nothing is cached; Syncfusion's
            // ResetVolatileData also throws away the style information it holds cached for the
            // cells.
            Grid.Invalidate();
        }

        public void RaiseSelectionChanged(GridSelectionChangedEventArgs e)
        {
            SelectionChanged?.Invoke(this, e);
        }

        public Graphics CreateGraphics()
        {
            return Grid.CreateGraphics();
        }

        // The pixels the style's borders take on each side.
        public GridMargins StyleInfoBordersToMargins(GridStyleInfo style)
        {
            GridBordersInfo borders = style.Borders;
            return new GridMargins(borders.Left?.Width ?? 0, borders.Top?.Width ?? 0, borders.Right?.Width ?? 0, borders.Bottom?.Width ?? 0);
        }

        internal virtual bool RaisesClearingCells => true;

        internal virtual bool RaisesClipboardCut => true;

        internal virtual object EmptyValue => "";

        internal virtual bool IsAppendRow(int rowIndex)
        {
            return false;
        }

        // The cell model of the cell's CellType.
        internal GridCellModelBase GetCellModel(int rowIndex, int colIndex)
        {
            GridStyleInfo style = rowIndex > 0 && colIndex > 0 && rowIndex <= Grid.Rows.Count ? Grid.GetViewStyle(rowIndex, colIndex) : ComposeStyle(rowIndex, colIndex, false);
            return CellModels.Find(style.CellType) ?? CellModels.Find("TextBox");
        }

        // The cell's style: base styles, table, column and cell styles, the value, then
        // QueryCellInfo's changes. A cell style writes back to the cell, a view style does not.
        internal GridStyleInfo ComposeStyle(int rowIndex, int colIndex, bool cellStyle)
        {
            var style = new GridStyleInfo();
            bool header = rowIndex == 0 || colIndex == 0;
            MergeBaseStyle(style, "Standard", 0);
            if (header)
            {
                MergeBaseStyle(style, "Header", 0);
                MergeBaseStyle(style, rowIndex == 0 ? "Column Header" : "Row Header", 0);
                style.Set("CellType", "Header");
            }
            else
            {
                MergeBaseStyle(style, Grid.TableStyle.BaseStyle, 0);
                style.Merge(Grid.TableStyle);
            }
            GridStyleInfo colStyle;
            if (_colStyles.TryGetValue(colIndex, out colStyle))
                style.Merge(colStyle);
            if (!header)
                style.Merge(ColumnStyle(colIndex));
            GridStyleInfo own;
            if (_cellStyles.TryGetValue(Key(rowIndex, colIndex), out own))
                style.Merge(own);
            if (!style.Has("CellValue"))
                style.Merge(new GridStyleInfo { CellValueForCompose = GetCellValueOrNull(rowIndex, colIndex) });
            style.Identity = new GridStyleIdentity(this, rowIndex, colIndex, false);
            QueryCellInfo?.Invoke(this, new GridQueryCellInfoEventArgs(rowIndex, colIndex, style));
            if (cellStyle)
                style.Identity = new GridStyleIdentity(this, rowIndex, colIndex, true);
            return style;
        }

        // The style of a bound column, laid over the column style.
        internal virtual GridStyleInfo ColumnStyle(int colIndex)
        {
            return null;
        }

        internal object GetCellValueOrNull(int rowIndex, int colIndex)
        {
            try
            {
                return GetDataValue(rowIndex, colIndex);
            }
            catch (Exception)
            {
                return null;
            }
        }

        // The value of a cell as its store keeps it.
        internal virtual object GetDataValue(int rowIndex, int colIndex)
        {
            GridStyleInfo own;
            return _cellStyles.TryGetValue(Key(rowIndex, colIndex), out own) ? own.Get<object>("CellValue", null) : null;
        }

        internal virtual void SetDataValue(int rowIndex, int colIndex, object value)
        {
            CellStore(rowIndex, colIndex).Merge(new GridStyleInfo { CellValueForCompose = value });
        }

        // Which record a row shows, to find it again after the rows were sorted.
        internal virtual object RecordKey(int rowIndex)
        {
            return rowIndex;
        }

        internal virtual int RowOfRecordKey(object key)
        {
            return (int)key;
        }

        // Saves a value into a cell: on the command stack (undo gives the old value back), then
        // SaveCellInfo and CellsChanged.
        internal void SetCellValue(int rowIndex, int colIndex, object value)
        {
            object old = GetDataValue(rowIndex, colIndex);
            SetDataValue(rowIndex, colIndex, value);
            OnCellEdited(rowIndex, colIndex, old);
        }

        // A value was saved into a cell (by the model or an edit of the grid).
        internal void OnCellEdited(int rowIndex, int colIndex, object oldValue)
        {
            if (CommandStack.ShouldGenerateUndoInfo)
                CommandStack.Push(new GridChangeCellsCommand(this, RecordKey(rowIndex), colIndex, oldValue));
            SaveCellInfo?.Invoke(this, new GridSaveCellInfoEventArgs(rowIndex, colIndex, ComposeStyle(rowIndex, colIndex, false)));
            CellsChanged?.Invoke(this, new GridCellsChangedEventArgs(GridRangeInfo.Cell(rowIndex, colIndex)));
            if (rowIndex >= 1 && rowIndex <= Grid.Rows.Count)
                Grid.InvalidateRow(rowIndex - 1);
            else
                Grid.Invalidate();
        }

        // What is set on a cell's style, other than its value, stays with the cell.
        internal void SetCellStyleValue(int rowIndex, int colIndex, string key, object value)
        {
            CellStore(rowIndex, colIndex).Set(key, value);
            Grid.Invalidate();
        }

        // The typed text of a cell parsed by its cell model, as the cell would take it.
        internal object ParseCellText(int rowIndex, int colIndex, string text)
        {
            GridStyleInfo style = Grid.GetViewStyle(rowIndex, colIndex);
            var e = new GridCellTextEventArgs(text, style);
            SaveCellFormattedText?.Invoke(this, e);
            if (!e.Handled)
                style.CellModel.ApplyFormattedText(style, text, -1);
            return style.CellValue;
        }

        internal bool RaiseSaveCellText(GridStyleInfo style, string text, bool formatted)
        {
            var e = new GridCellTextEventArgs(text, style);
            if (formatted)
                SaveCellFormattedText?.Invoke(this, e);
            else
                SaveCellText?.Invoke(this, e);
            return e.Handled;
        }

        internal void RaisePasteCellText(GridPasteCellTextEventArgs e)
        {
            PasteCellText?.Invoke(this, e);
        }

        internal void RaiseClipboard(string which, GridCutPasteEventArgs e)
        {
            GridCutPasteEventHandler handler;
            switch (which)
            {
                case "CanCopy": handler = ClipboardCanCopy; break;
                case "CanCut": handler = ClipboardCanCut; break;
                case "CanPaste": handler = ClipboardCanPaste; break;
                case "Copy": handler = ClipboardCopy; break;
                case "Cut": handler = ClipboardCut; break;
                case "Paste": handler = ClipboardPaste; break;
                default: handler = ClipboardPasted; break;
            }
            handler?.Invoke(this, e);
        }

        internal void RaiseCommandStackChanged()
        {
            CommandStackChanged?.Invoke(this, EventArgs.Empty);
        }

        internal bool RaiseHiding(bool rows, int from, int to)
        {
            var e = new GridRowColHidingEventArgs(from, to);
            (rows ? RowsHiding : ColsHiding)?.Invoke(this, e);
            return !e.Cancel;
        }

        internal void RaiseHidden(bool rows, int from, int to)
        {
            (rows ? RowsHidden : ColsHidden)?.Invoke(this, new GridRowColHiddenEventArgs(from, to));
        }

        internal bool RaiseSizeChanging(bool rows, int from, int to, int[] values)
        {
            var e = new GridRowColSizeChangingEventArgs(from, to, values);
            // Only a column change raises an event in this stub, and a row height change goes
            // ahead unannounced; Syncfusion raises RowHeightsChanging for rows, an event this stub
            // does not declare.
            if (!rows)
                ColWidthsChanging?.Invoke(this, e);
            return !e.Cancel;
        }

        internal void RaiseSizeChanged(bool rows, int from, int to)
        {
            (rows ? RowHeightsChanged : ColWidthsChanged)?.Invoke(this, new GridRowColSizeChangedEventArgs(from, to));
        }

        internal void RaiseFrozenColCountChanged(int oldCount, int count)
        {
            FrozenColCountChanged?.Invoke(this, new GridCountChangedEventArgs(oldCount, count));
        }

        internal void RaiseRowsRemoved(int from, int to)
        {
            RowsRemoved?.Invoke(this, new GridRangeRemovedEventArgs(from, to));
        }

        internal void RaiseRowsInserted(int insertAt, int count)
        {
            RowsInserted?.Invoke(this, new GridRangeInsertedEventArgs(insertAt, count));
        }

        internal void RaiseColsInserted(int insertAt, int count)
        {
            ColsInserted?.Invoke(this, new GridRangeInsertedEventArgs(insertAt, count));
        }

        internal void RaiseColsRemoved(int from, int to)
        {
            ColsRemoved?.Invoke(this, new GridRangeRemovedEventArgs(from, to));
        }

        // QueryColWidth's width for a column; null when no handler gives one.
        internal int? QueryColWidthOf(int colIndex, int width)
        {
            if (QueryColWidth == null)
                return null;
            var e = new GridRowColSizeEventArgs(colIndex, width);
            QueryColWidth(this, e);
            return e.Handled ? e.Size : (int?)null;
        }

        internal void OnColWidthChanged(int colIndex)
        {
            RaiseSizeChanged(false, colIndex, colIndex);
        }

        internal void OnColumnMoved(int colIndex)
        {
            ColsMoved?.Invoke(this, new GridRangeMovedEventArgs(colIndex, colIndex, colIndex));
        }

        internal GridStyleInfo GetColStyle(int colIndex)
        {
            GridStyleInfo style;
            if (!_colStyles.TryGetValue(colIndex, out style))
            {
                style = new GridStyleInfo();
                style.Changed += (sender, e) => Grid.Invalidate();
                _colStyles[colIndex] = style;
            }
            return style;
        }

        private GridStyleInfo CellStore(int rowIndex, int colIndex)
        {
            GridStyleInfo own;
            if (!_cellStyles.TryGetValue(Key(rowIndex, colIndex), out own))
            {
                own = new GridStyleInfo();
                _cellStyles[Key(rowIndex, colIndex)] = own;
            }
            return own;
        }

        private void MergeBaseStyle(GridStyleInfo style, string name, int depth)
        {
            GridBaseStyle baseStyle = name == null ? null : Grid.BaseStylesMap.Find(name);
            if (baseStyle == null || depth > 8)
                return;
            if (baseStyle.StyleInfo.BaseStyle != null && baseStyle.StyleInfo.BaseStyle != name)
                MergeBaseStyle(style, baseStyle.StyleInfo.BaseStyle, depth + 1);
            style.Merge(baseStyle.StyleInfo);
        }

        private static long Key(int rowIndex, int colIndex)
        {
            return ((long)rowIndex << 32) | (uint)colIndex;
        }
    }

    // The cells of a GridDataBoundGrid: the values of the bound records.
    public class GridDataBoundGridModel : GridModel
    {
        // Set (through reflection, by the cut/paste agent) while a handler of ClipboardCut or
        // ClearingCells does the operation itself, so that the events are not raised again.
        private bool inClipboardCut;
        private bool inClearingCells;

        internal GridDataBoundGridModel(GridDataBoundGrid grid) : base(grid)
        {
            DataBoundGrid = grid;
        }

        internal GridDataBoundGrid DataBoundGrid { get; }

        public GridModelDataBinder Binder => DataBoundGrid.Binder;

        // One row per record, plus the append row when records may be added.
        public override int RowCount
        {
            get { return DataBoundGrid.Rows.Count + (Binder.AllowAddNew ? 1 : 0); }
            set { }
        }

        public override int ColCount
        {
            get { return DataBoundGrid.Columns.Count; }
            set { }
        }

        public int NameToColIndex(string name)
        {
            return DataBoundGrid.NameToColIndex(name);
        }

        internal override bool RaisesClearingCells => !inClearingCells;

        internal override bool RaisesClipboardCut => !inClipboardCut;

        internal override object EmptyValue => DBNull.Value;

        internal override bool IsAppendRow(int rowIndex)
        {
            return rowIndex == DataBoundGrid.Rows.Count + 1 && Binder.AllowAddNew;
        }

        internal override GridStyleInfo ColumnStyle(int colIndex)
        {
            return DataBoundGrid.BoundColumnAt(colIndex)?.StyleInfo;
        }

        internal override object GetDataValue(int rowIndex, int colIndex)
        {
            if (rowIndex == 0)
            {
                GridBoundColumn column = DataBoundGrid.BoundColumnAt(colIndex);
                return column != null ? (object)column.HeaderText : base.GetDataValue(rowIndex, colIndex);
            }
            if (colIndex == 0)
                return base.GetDataValue(rowIndex, colIndex);
            return Binder.GetValue(rowIndex, colIndex);
        }

        internal override void SetDataValue(int rowIndex, int colIndex, object value)
        {
            if (rowIndex == 0)
            {
                GridBoundColumn column = DataBoundGrid.BoundColumnAt(colIndex);
                if (column != null)
                    column.HeaderText = Convert.ToString(value);
                else
                    base.SetDataValue(rowIndex, colIndex, value);
                return;
            }
            if (colIndex == 0)
            {
                base.SetDataValue(rowIndex, colIndex, value);
                return;
            }
            Binder.SetValue(rowIndex, colIndex, value);
        }

        internal override object RecordKey(int rowIndex)
        {
            return Binder.RecordAt(rowIndex) ?? (object)rowIndex;
        }

        internal override int RowOfRecordKey(object key)
        {
            return key is int ? (int)key : Binder.RowOfRecord(key);
        }
    }

    // The grid's options; AllowSelection and ShowCurrentCellBorderBehavior are the grid's own.
    // WrapCell, WrapCellBehavior and EnterKeyBehavior are kept only: the DataGridView moves its
    // current cell its own way. ActivateCurrentCellBehavior says which clicks begin the edit of a
    // cell whose renderer hosts a control (its renderer reads it).
    public class GridModelOptions
    {
        private readonly GridModel _model;

        internal GridModelOptions(GridModel model)
        {
            _model = model;
        }

        public bool WrapCell { get; set; }

        public GridWrapCellBehavior WrapCellBehavior { get; set; }

        public GridDirectionType EnterKeyBehavior { get; set; } = GridDirectionType.Bottom;

        public GridActivateCurrentCellBehaviorFlags ActivateCurrentCellBehavior { get; set; } = GridCellActivateAction.DblClickOnCell;

        public GridShowCurrentCellBorder ShowCurrentCellBorderBehavior
        {
            get { return _model.Grid.ShowCurrentCellBorderBehavior; }
            set { _model.Grid.ShowCurrentCellBorderBehavior = value; }
        }

        public GridSelectionFlags AllowSelection
        {
            get { return _model.Grid.AllowSelection; }
            set { _model.Grid.AllowSelection = value; }
        }
    }

    // Operations on the rows (or the columns) of a model.
    public class GridModelRowColOperations
    {
        private readonly GridModel _model;
        private readonly bool _rows;

        internal GridModelRowColOperations(GridModel model, bool rows)
        {
            _model = model;
            _rows = rows;
        }

        public GridModelHideRowColsIndexer Hidden => _rows ? _model.HideRows : _model.HideCols;

        public GridModelRowColSizeIndexer Size => _rows ? _model.RowHeights : _model.ColWidths;

        // The header rows (columns) in front of the data.
        public int HeaderCount => 0;

        // The columns kept in view at the left as the grid scrolls.
        public int FrozenCount
        {
            get
            {
                // Rows never freeze in this stub and always count 0, whereas Syncfusion's
                // Rows.FrozenCount keeps that many rows in view at the top as the grid scrolls.
                if (_rows)
                    return 0;
                int count = 0;
                foreach (DataGridViewColumn column in _model.Grid.Columns)
                    if (column.Frozen)
                        count = Math.Max(count, column.DisplayIndex + 1);
                return count;
            }
        }

        public void SetFrozenCount(int count, bool setCurrentCellVisible)
        {
            // A row count is ignored in this stub, so no row is frozen; in Syncfusion the same
            // call on Rows freezes rows at the top.
            if (_rows)
                return;
            int old = FrozenCount;
            foreach (DataGridViewColumn column in _model.Grid.Columns)
                column.Frozen = false;
            DataGridViewColumn last = _model.Grid.DataGridViewColumnOf(count);
            if (last != null)
                last.Frozen = true;
            if (old != FrozenCount)
                _model.RaiseFrozenColCountChanged(old, FrozenCount);
        }

        public void FreezeRange(int from, int to)
        {
            SetFrozenCount(to, true);
        }

        // Freezes the columns up to the right edge of the selected columns.
        public void FreezeSelection()
        {
            int right = 0;
            foreach (GridRangeInfo range in _model.SelectedRanges)
                right = Math.Max(right, range.IsTable ? _model.ColCount : Math.Min(range.EffectiveRight, _model.ColCount));
            if (right > 0)
                SetFrozenCount(right, true);
        }
    }

    // Whether rows (columns) are hidden; row 0 is the column header row, column 0 the row header.
    public class GridModelHideRowColsIndexer
    {
        private readonly GridModel _model;
        private readonly bool _rows;

        internal GridModelHideRowColsIndexer(GridModel model, bool rows)
        {
            _model = model;
            _rows = rows;
        }

        public bool this[int index]
        {
            get { return IsHidden(index); }
            set { SetRange(index, index, value); }
        }

        // A bound column by its MappingName.
        public bool this[string mappingName]
        {
            get { return this[NameToIndex(mappingName)]; }
            set { this[NameToIndex(mappingName)] = value; }
        }

        // One entry for each index from..to (past the last row or column: false).
        public bool[] GetRange(int from, int to)
        {
            var hidden = new bool[Math.Max(0, to - from + 1)];
            for (int i = from; i <= to; i++)
                hidden[i - from] = IsHidden(i);
            return hidden;
        }

        public void SetRange(int from, int to, bool hide)
        {
            var values = new bool[Math.Max(0, to - from + 1)];
            for (int i = 0; i < values.Length; i++)
                values[i] = hide;
            SetRange(from, to, values, false);
        }

        // Hides (shows) each index whose entry says so; a change goes through RowsHiding
        // (ColsHiding), which may cancel it, is recorded for undo and raises RowsHidden (ColsHidden).
        public void SetRange(int from, int to, bool[] values, bool ignoreOutOfRange)
        {
            GridModelCommandManager stack = _model.CommandStack;
            bool[] old = GetRange(from, to);
            bool changed = false;
            for (int i = from; i <= to && i - from < values.Length; i++)
            {
                if (!Exists(i) || IsHidden(i) == values[i - from])
                    continue;
                if (values[i - from] && !_model.RaiseHiding(_rows, i, i))
                    continue;
                Apply(i, values[i - from]);
                changed = true;
            }
            if (!changed)
                return;
            stack.Push(new GridHideRowColsCommand(_model, _rows, from, to, old));
            _model.RaiseHidden(_rows, from, to);
            if (!_rows)
                _model.Grid.ApplyQueriedWidths();
            _model.Grid.Invalidate();
        }

        private bool Exists(int index)
        {
            return index >= 0 && index <= (_rows ? _model.Grid.Rows.Count : _model.Grid.Columns.Count);
        }

        private bool IsHidden(int index)
        {
            GridControlBase grid = _model.Grid;
            if (!Exists(index))
                return false;
            if (_rows)
                return index == 0 ? !grid.ColumnHeadersVisible : !grid.Rows[index - 1].Visible;
            if (index == 0)
                return !grid.RowHeadersVisible;
            DataGridViewColumn column = grid.DataGridViewColumnOf(index);
            return column != null && !column.Visible;
        }

        private void Apply(int index, bool hide)
        {
            GridControlBase grid = _model.Grid;
            if (_rows)
            {
                if (index == 0)
                    grid.ColumnHeadersVisible = !hide;
                else
                {
                    if (hide && grid.CurrentCellAddress.Y == index - 1)
                        grid.CurrentCell.MoveOff(true, index);
                    grid.Rows[index - 1].Visible = !hide;
                }
            }
            else if (index == 0)
                grid.RowHeadersVisible = !hide;
            else
            {
                DataGridViewColumn column = grid.DataGridViewColumnOf(index);
                if (column == null)
                    return;
                if (hide && grid.CurrentCellAddress.X == column.Index)
                    grid.CurrentCell.MoveOff(false, index);
                column.Visible = !hide;
            }
        }

        private int NameToIndex(string mappingName)
        {
            var grid = _model.Grid as GridDataBoundGrid;
            return grid != null ? grid.NameToColIndex(mappingName) : -1;
        }
    }

    // The width of each column (height of each row); column 0 is the row header, row 0 the
    // column header row.
    public class GridModelRowColSizeIndexer
    {
        private readonly GridModel _model;
        private readonly bool _rows;

        internal GridModelRowColSizeIndexer(GridModel model, bool rows)
        {
            _model = model;
            _rows = rows;
        }

        public int this[int index]
        {
            get { return GetSize(index); }
            set { SetRange(index, index, value); }
        }

        // Width of the bound column with this MappingName. A name that no column maps is passed
        // over (frmLarSearch sets "minority_population", which no column has) and reads as 0.
        public int this[string mappingName]
        {
            get
            {
                var grid = _model.Grid as GridDataBoundGrid;
                GridBoundColumn column = grid?.GridBoundColumns.Find(mappingName);
                return column?.Column.Width ?? 0;
            }
            set
            {
                var grid = _model.Grid as GridDataBoundGrid;
                GridBoundColumn column = grid?.GridBoundColumns.Find(mappingName);
                if (column != null)
                    column.Column.Width = value;
            }
        }

        public int[] GetRange(int from, int to)
        {
            var sizes = new int[Math.Max(0, to - from + 1)];
            for (int i = from; i <= to; i++)
                sizes[i - from] = GetSize(i);
            return sizes;
        }

        // The size of the shown rows (columns) from..to together.
        public int GetTotal(int from, int to)
        {
            int total = 0;
            for (int i = from; i <= to; i++)
                if (!(_rows ? _model.HideRows[i] : _model.HideCols[i]))
                    total += GetSize(i);
            return total;
        }

        public void SetRange(int from, int to, int size)
        {
            var values = new int[to + 1];
            for (int i = from; i <= to; i++)
                values[i] = size;
            if (!_model.RaiseSizeChanging(_rows, from, to, values))
                return;
            for (int i = from; i <= to; i++)
                SetSize(i, values[i]);
            _model.RaiseSizeChanged(_rows, from, to);
        }

        public void ResetSize(int index)
        {
            this[index] = _rows ? _model.Grid.RowTemplate.Height : _model.Grid.DefaultColWidth;
        }

        public void ResizeToFit(GridRangeInfo range)
        {
            ResizeToFit(range, GridResizeToFitOptions.IncludeHeaders);
        }

        // Fits the columns (rows) of the range to their cells and, with IncludeHeaders, their
        // headers; NoShrinkSize only widens.
        public void ResizeToFit(GridRangeInfo range, GridResizeToFitOptions options)
        {
            GridControlBase grid = _model.Grid;
            bool headers = (options & GridResizeToFitOptions.IncludeHeaders) != 0;
            bool noShrink = (options & GridResizeToFitOptions.NoShrinkSize) != 0;
            if (_rows)
            {
                // For rows this stub ignores both the range and the options: every row is fitted
                // to all its cells. Syncfusion fits only the rows in the range, as it does for
                // columns.
                grid.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells);
                return;
            }
            int first = range.IsTable || range.IsRows ? 1 : range.Left;
            int last = range.IsTable || range.IsRows ? _model.ColCount : range.Right;
            for (int c = Math.Max(1, first); c <= last; c++)
            {
                DataGridViewColumn column = grid.DataGridViewColumnOf(c);
                if (column == null || !column.Visible)
                    continue;
                int old = column.Width;
                grid.AutoResizeColumn(column.Index, headers ? DataGridViewAutoSizeColumnMode.AllCells : DataGridViewAutoSizeColumnMode.AllCellsExceptHeader);
                if (noShrink && column.Width < old)
                    column.Width = old;
            }
        }

        private int GetSize(int index)
        {
            GridControlBase grid = _model.Grid;
            if (_rows)
            {
                if (index == 0)
                    return grid.ColumnHeadersHeight;
                return index <= grid.Rows.Count ? grid.Rows[index - 1].Height : grid.RowTemplate.Height;
            }
            if (index == 0)
                return grid.RowHeadersWidth;
            DataGridViewColumn column = grid.DataGridViewColumnOf(index);
            return column?.Width ?? 0;
        }

        private void SetSize(int index, int size)
        {
            GridControlBase grid = _model.Grid;
            if (_rows)
            {
                if (index == 0)
                    grid.ColumnHeadersHeight = Math.Max(4, size);
                else if (index <= grid.Rows.Count)
                    grid.Rows[index - 1].Height = Math.Max(2, size);
                return;
            }
            if (index == 0)
            {
                grid.RowHeadersWidth = Math.Max(4, size);
                return;
            }
            DataGridViewColumn column = grid.DataGridViewColumnOf(index);
            if (column != null)
                column.Width = Math.Max(column.MinimumWidth, size);
        }
    }

    // The style of each column (column 0: the row header), laid over the table style.
    public class GridModelColStylesIndexer
    {
        private readonly GridModel _model;

        internal GridModelColStylesIndexer(GridModel model)
        {
            _model = model;
        }

        public GridStyleInfo this[int colIndex] => _model.GetColStyle(colIndex);
    }

    public class GridViewLayout
    {
        private readonly GridControlBase _grid;

        internal GridViewLayout(GridControlBase grid)
        {
            _grid = grid;
        }

        public Rectangle RangeInfoToRectangle(GridRangeInfo range)
        {
            return RangeInfoToRectangle(range, GridCellSizeKind.ActualSize);
        }

        // The cell's rectangle in the grid's client coordinates, as far as it is shown.
        public Rectangle RangeInfoToRectangle(GridRangeInfo range, GridCellSizeKind sizeKind)
        {
            // This stub gives only the rectangle of the range's top-left cell; Syncfusion gives
            // the rectangle that covers the whole range.
            return _grid.CellRectangle(range.Top, range.Left);
        }

        public Rectangle RangeInfoToRectangle(GridRangeInfo range, bool margins, GridCellSizeKind sizeKind)
        {
            // The margins argument is dropped here, and the sizeKind argument is also ignored by
            // the overload it calls.
            return RangeInfoToRectangle(range, sizeKind);
        }
    }

    public class GridProperties
    {
        private readonly GridControlBase _grid;

        internal GridProperties(GridControlBase grid)
        {
            _grid = grid;
        }

        // The area below and right of the cells.
        public Color BackgroundColor
        {
            get { return _grid.BackgroundColor; }
            set { _grid.BackgroundColor = value; }
        }

        public bool RowHeaders
        {
            get { return _grid.RowHeadersVisible; }
            set { _grid.RowHeadersVisible = value; }
        }

        public bool ColHeaders
        {
            get { return _grid.ColumnHeadersVisible; }
            set { _grid.ColumnHeadersVisible = value; }
        }

        public bool DisplayHorzLines
        {
            get { return _grid.CellBorderStyle != DataGridViewCellBorderStyle.None && _grid.CellBorderStyle != DataGridViewCellBorderStyle.SingleVertical; }
            set { SetLines(value, DisplayVertLines); }
        }

        public bool DisplayVertLines
        {
            get { return _grid.CellBorderStyle != DataGridViewCellBorderStyle.None && _grid.CellBorderStyle != DataGridViewCellBorderStyle.SingleHorizontal; }
            set { SetLines(DisplayHorzLines, value); }
        }

        // Kept only: the stand-in neither prints nor marks headers.
        public bool PrintRowHeader { get; set; } = true;

        public bool MarkRowHeader { get; set; } = true;

        public bool MarkColHeader { get; set; } = true;

        private void SetLines(bool horizontal, bool vertical)
        {
            _grid.CellBorderStyle = horizontal && vertical ? DataGridViewCellBorderStyle.Single
                : horizontal ? DataGridViewCellBorderStyle.SingleHorizontal
                : vertical ? DataGridViewCellBorderStyle.SingleVertical
                : DataGridViewCellBorderStyle.None;
        }
    }
}
