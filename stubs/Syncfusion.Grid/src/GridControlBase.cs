// Stand-in for Syncfusion.Windows.Forms.Grid.GridControlBase (Syncfusion.Grid), the base of
// GridDataBoundGrid and GridControl: a DataGridView (through ScrollControl) whose cells the grid
// model describes. Grid column c is the DataGridView column shown at display position c - 1 and
// grid row r the DataGridView row r - 1; row 0 is the column header row and column 0 the row
// header. Each cell is shown with the style the model composes for it (base styles, table,
// column and cell styles, QueryCellInfo, PrepareViewStyleInfo) and edited through the renderer of
// its cell model: keys, text changes and validation of the editing text box go to the renderer,
// the typed text is parsed by the cell model, and a saved value is recorded on the model's
// command stack; a renderer hosting its own control draws its cells and edits them itself (see
// GridCurrentCell). Selections: clicking a column header selects the column, a row header the row,
// dragging over cells a block of cells; the model's ranges and the highlighted cells follow one
// another.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.ComponentModel;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridControlBase : ScrollControl
    {
        private const int WM_KEYDOWN = 0x100;
        private GridStyleInfo _tableStyle;
        private GridControllerOptions _controllerOptions = GridControllerOptions.All;
        private GridSelectionFlags _allowSelection = GridSelectionFlags.Any;
        private GridSortBehavior _sortBehavior = GridSortBehavior.DoubleClick;
        private GridResizeCellsBehavior _resizeRowsBehavior = GridResizeCellsBehavior.ResizeSingle;
        private int _minResizeColSize = 5;
        private bool _movingCurrentCell;
        private bool _clicking;
        private readonly Dictionary<GridCellModelBase, GridCellRendererBase> _renderers = new Dictionary<GridCellModelBase, GridCellRendererBase>();
        private readonly HashSet<GridCellModelBase> _building = new HashSet<GridCellModelBase>();
        private GridCellRendererBase _editingRenderer;
        private Control _editingControl;
        private object _editOldValue;
        private bool _editValueParsed;
        private object _editParsedValue;
        private Keys _keyRaisedInDialog = Keys.None;
        private bool _applyingWidths;

        public GridControlBase()
        {
            AutoGenerateColumns = false;
            MultiSelect = true;
            EnableHeadersVisualStyles = false;
            ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True;
            BaseStylesMap = new GridBaseStylesMap(this);
            Model = CreateModel();
            CurrentCell = new GridCurrentCell(this);
            Properties = new GridProperties(this);
            TableStyle = new GridStyleInfo();
            UpdateSelectionMode(DataGridViewSelectionMode.RowHeaderSelect);
        }

        // Before a cell becomes current through a click or Activate.
        public event GridCurrentCellActivatingEventHandler CurrentCellActivating;

        public event EventHandler CurrentCellActivated;

        // Before a cell becomes current through the keyboard, the bound list or MoveTo.
        public event GridCurrentCellMovingEventHandler CurrentCellMoving;

        public event GridCurrentCellMovedEventHandler CurrentCellMoved;

        public event GridCurrentCellMoveFailedEventHandler CurrentCellMoveFailed;

        // The text of the current cell changed while it is edited.
        public new event EventHandler CurrentCellChanged;

        public event CancelEventHandler CurrentCellStartEditing;

        // The text of the current cell is about to change (a hosted control's edit); cancelled, it
        // stays.
        public event CancelEventHandler CurrentCellChanging;

        // Delete or Backspace is about to clear the current cell; cancelled, it stays.
        public event CancelEventHandler CurrentCellDeleting;

        // After an edit of the current cell has been saved to the cell.
        public event EventHandler CurrentCellEditingComplete;

        public event KeyEventHandler CurrentCellKeyDown;

        public event KeyPressEventHandler CurrentCellKeyPress;

        public event GridCurrentCellControlKeyMessageEventHandler CurrentCellControlKeyMessage;

        public event CancelEventHandler CurrentCellValidating;

        public event EventHandler CurrentCellValidated;

        public event CancelEventHandler CurrentCellAcceptedChanges;

        public event EventHandler CurrentCellConfirmChangesFailed;

        public event EventHandler CurrentCellRejectedChanges;

        public new event GridRowEventHandler RowEnter;

        public new event GridCellClickEventHandler CellClick;

        public new event GridCellClickEventHandler CellDoubleClick;

        public event GridPrepareViewStyleInfoEventHandler PrepareViewStyleInfo;

        // The user starts dragging a column header's divider (Reason MouseDown).
        public event GridResizingColumnsEventHandler ResizingColumns;

        public event GridValidateFailedEventHandler ValidateFailed;

        public event GridWrapCellNextControlInFormEventHandler WrapCellNextControlInForm;

        public GridModel Model { get; }

        public GridBaseStylesMap BaseStylesMap { get; }

        public new GridCurrentCell CurrentCell { get; }

        public GridModelSelections Selections => Model.Selections;

        public GridProperties Properties { get; }

        public GridViewLayout ViewLayout => new GridViewLayout(this);

        // The style of a cell; what is set on it is saved to the cell.
        public GridStyleInfo this[int rowIndex, int colIndex] => Model[rowIndex, colIndex];

        // Kept out of the designer's code: Mono's CodeDom serializer would recurse without end
        // through the style's properties.
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public GridStyleInfo TableStyle
        {
            get { return _tableStyle; }
            set
            {
                if (_tableStyle != null)
                    _tableStyle.Changed -= OnTableStyleChanged;
                _tableStyle = value ?? new GridStyleInfo();
                _tableStyle.Changed += OnTableStyleChanged;
                OnTableStyleChanged(_tableStyle, EventArgs.Empty);
            }
        }

        public GridControllerOptions ControllerOptions
        {
            get { return _controllerOptions; }
            set
            {
                _controllerOptions = value;
                AllowUserToResizeColumns = (value & GridControllerOptions.ResizeCells) != 0;
                AllowUserToOrderColumns = (value & GridControllerOptions.DragColumnHeader) != 0;
            }
        }

        public GridSelectionFlags AllowSelection
        {
            get { return _allowSelection; }
            set
            {
                _allowSelection = value;
                UpdateSelectionMode(base.SelectionMode);
            }
        }

        public int MinResizeColSize
        {
            get { return _minResizeColSize; }
            set
            {
                _minResizeColSize = value;
                foreach (DataGridViewColumn column in Columns)
                    column.MinimumWidth = Math.Max(2, value);
            }
        }

        public GridResizeCellsBehavior ResizeRowsBehavior
        {
            get { return _resizeRowsBehavior; }
            set
            {
                _resizeRowsBehavior = value;
                AllowUserToResizeRows = value != GridResizeCellsBehavior.None;
            }
        }

        // When a click (SingleClick) or double click (DoubleClick) on a column header sorts.
        public GridSortBehavior SortBehavior
        {
            get { return _sortBehavior; }
            set { _sortBehavior = value; }
        }

        public int DefaultColWidth { get; set; } = 65;

        public int DefaultRowHeight => RowTemplate.Height;

        // The grid takes the keys sent to it.
        public bool WantKeys { get; set; } = true;

        // Escape cancels the edit of the current cell (the grid's own handling).
        public bool WantEscapeKey { get; set; } = true;

        public bool IsActiveControl => ContainsFocus;

        // Kept only: no DataGridView counterpart.
        public bool AccessibilityEnabled { get; set; }

        public bool AllowColumnResizeUsingCellBoundaries { get; set; }

        public bool AllowRowResizeUsingCellBoundaries { get; set; }

        public bool AllowDragSelectedCols { get; set; }

        public bool AllowResizeToFit { get; set; }

        public bool EnableIntelliMouse { get; set; }

        public bool HScrollPixel { get; set; }

        public bool OptimizeInsertRemoveCells { get; set; }

        public GridShowCurrentCellBorder ShowCurrentCellBorderBehavior { get; set; }

        public bool SmartSizeBox { get; set; }

        public bool ThemesEnabled { get; set; }

        public bool UseListChangedEvent { get; set; }

        public GridCellRendererBase GetCellRenderer(int rowIndex, int colIndex)
        {
            return GetCellRenderer(Model.GetCellModel(rowIndex, colIndex), rowIndex, colIndex);
        }

        // The grid's renderer of a cell model, placed at a cell.
        internal GridCellRendererBase GetCellRenderer(GridCellModelBase cellModel, int rowIndex, int colIndex)
        {
            GridCellRendererBase renderer;
            if (!_renderers.TryGetValue(cellModel, out renderer))
            {
                // A renderer that paints the grid while it is built (showing its control) finds
                // none yet: that paint draws the model's cells as the DataGridView does.
                if (!_building.Add(cellModel))
                    return null;
                renderer = cellModel.CreateRenderer(this);
                _building.Remove(cellModel);
                _renderers[cellModel] = renderer;
            }
            // A renderer set up for the current cell stays there.
            if (!renderer.Initalized)
                renderer.SetCell(rowIndex, colIndex);
            return renderer;
        }

        public bool GetColHidden(int colIndex)
        {
            return Model.HideCols[colIndex];
        }

        // Hides or shows grid columns from..to; column 0 is the row header.
        public void SetColHidden(int from, int to, bool hide)
        {
            Model.HideCols.SetRange(from, to, hide);
        }

        public int GetColWidth(int colIndex)
        {
            return Model.ColWidths[colIndex];
        }

        public void SetColWidth(int from, int to, int width)
        {
            for (int column = from; column <= to; column++)
                Model.ColWidths[column] = width;
        }

        public void SetRowHeight(int from, int to, int height)
        {
            for (int row = from; row <= to && row <= Rows.Count; row++)
                Model.RowHeights[row] = height;
        }

        // 3 when the point (client coordinates) is on a cell of a data row, its row header
        // included; 0 elsewhere.
        public int HitTest(Point point)
        {
            DataGridViewHitTestType type = base.HitTest(point.X, point.Y).Type;
            return type == DataGridViewHitTestType.Cell || type == DataGridViewHitTestType.RowHeader ? 3 : 0;
        }

        // The grid row and column at a point in client coordinates (0 for the header row or
        // column); false off the cells and headers.
        public bool PointToRowCol(Point point, out int rowIndex, out int colIndex)
        {
            return PointToRowCol(point, out rowIndex, out colIndex, -1);
        }

        public bool PointToRowCol(Point point, out int rowIndex, out int colIndex, int allowOutOfRange)
        {
            HitTestInfo hit = base.HitTest(point.X, point.Y);
            rowIndex = hit.RowIndex + 1;
            colIndex = hit.ColumnIndex >= 0 ? GridColumnOf(hit.ColumnIndex) : 0;
            return hit.Type != DataGridViewHitTestType.None;
        }

        // A point on the screen in the grid's client coordinates.
        public Point GridPointToClient(Point point)
        {
            return PointToClient(point);
        }

        public void SetTopRow(int rowIndex)
        {
            int row = rowIndex - 1;
            if (row >= 0 && row < Rows.Count && Rows.SharedRow(row).Visible)
                FirstDisplayedScrollingRowIndex = row;
        }

        public void SetCurrentHScrollPixelPos(int pixel)
        {
            HorizontalScrollingOffset = Math.Max(0, pixel);
        }

        // Scrolls so that the row at this many pixels below the top of the first row comes first.
        public void SetCurrentVScrollPixelPos(int pixel)
        {
            int top = 0;
            for (int row = Rows.GetFirstRow(DataGridViewElementStates.Visible); row >= 0;
                 row = Rows.GetNextRow(row, DataGridViewElementStates.Visible))
            {
                top += Rows.SharedRow(row).Height;
                if (top > pixel)
                {
                    FirstDisplayedScrollingRowIndex = row;
                    return;
                }
            }
        }

        public void ScrollCellInView(int rowIndex, int colIndex)
        {
            int row = rowIndex - 1;
            if (row >= 0 && row < Rows.Count && Rows[row].Visible && !Rows[row].Displayed)
                FirstDisplayedScrollingRowIndex = row;
            DataGridViewColumn column = DataGridViewColumnOf(colIndex);
            if (column != null && column.Visible && !column.Displayed && !column.Frozen)
                FirstDisplayedScrollingColumnIndex = column.Index;
        }

        public void InvalidateRange(GridRangeInfo range)
        {
            InvalidateRange(range, GridRangeOptions.None);
        }

        public void InvalidateRange(GridRangeInfo range, GridRangeOptions options)
        {
            if (range.IsRows && range.Top == range.Bottom && range.Top >= 1 && range.Top <= Rows.Count)
                InvalidateRow(range.Top - 1);
            else
                Invalidate();
        }

        // Gives the focus back to the control editing the current cell.
        public void FixCurrentCellGotFocus()
        {
            if (EditingControl != null && EditingControl.CanFocus)
                EditingControl.Focus();
        }

        // Brings the shown cells up to date: a column whose width QueryColWidth answers takes it.
        public override void Refresh()
        {
            ApplyQueriedWidths();
            base.Refresh();
        }

        // The renderers (and the controls they host) go with the grid.
        protected override void Dispose(bool disposing)
        {
            if (disposing)
                foreach (GridCellRendererBase renderer in _renderers.Values)
                    renderer.Dispose();
            base.Dispose(disposing);
        }

        protected virtual GridModel CreateModel()
        {
            return new GridModel(this);
        }

        // Grid column of a DataGridView column: its display position + 1.
        internal int GridColumnOf(int dataGridViewColumnIndex)
        {
            if (dataGridViewColumnIndex < 0 || dataGridViewColumnIndex >= Columns.Count)
                return 0;
            return Columns[dataGridViewColumnIndex].DisplayIndex + 1;
        }

        // The DataGridView column of a grid column; null for the row header and past the last.
        internal DataGridViewColumn DataGridViewColumnOf(int colIndex)
        {
            if (colIndex < 1 || colIndex > Columns.Count)
                return null;
            foreach (DataGridViewColumn column in Columns)
                if (column.DisplayIndex == colIndex - 1)
                    return column;
            return null;
        }

        internal GridCellRendererBase EditingRenderer => _editingRenderer;

        // The text the editing control started with.
        internal string EditStartText { get; private set; }

        // A list box grid selects whole rows.
        internal bool ListBoxMode { get; set; }

        // A cell's rectangle in client coordinates (empty when it is not shown).
        internal Rectangle CellRectangle(int rowIndex, int colIndex)
        {
            DataGridViewColumn column = DataGridViewColumnOf(colIndex);
            return GetCellDisplayRectangle(column?.Index ?? -1, rowIndex - 1, false);
        }

        internal void RaiseCurrentCellMoved(int rowIndex, int colIndex)
        {
            CurrentCellMoved?.Invoke(this, new GridCurrentCellMovedEventArgs(rowIndex, colIndex));
            CurrentCellActivated?.Invoke(this, EventArgs.Empty);
        }

        public bool RaiseCurrentCellDeleting()
        {
            var e = new CancelEventArgs();
            CurrentCellDeleting?.Invoke(this, e);
            return !e.Cancel;
        }

        internal bool RaiseCurrentCellChanging()
        {
            var e = new CancelEventArgs();
            CurrentCellChanging?.Invoke(this, e);
            return !e.Cancel;
        }

        internal void RaiseCurrentCellChanged()
        {
            CurrentCellChanged?.Invoke(this, EventArgs.Empty);
        }

        internal void RaiseCurrentCellEditingComplete()
        {
            CurrentCellEditingComplete?.Invoke(this, EventArgs.Empty);
        }

        // Whether a cell takes an edit: the grid and the cell's view style are not read-only,
        // disabled or static, and CurrentCellStartEditing does not cancel it.
        internal bool MayEdit(int rowIndex, int colIndex)
        {
            GridStyleInfo style = GetViewStyle(rowIndex, colIndex);
            if (ReadOnly || style.ReadOnly || !style.Enabled || style.CellType == "Static" || Model.ReadOnly)
                return false;
            var start = new CancelEventArgs();
            CurrentCellStartEditing?.Invoke(this, start);
            return !start.Cancel;
        }

        internal void RaiseCurrentCellRejectedChanges()
        {
            CurrentCellRejectedChanges?.Invoke(this, EventArgs.Empty);
        }

        internal bool RaiseValidateFailed(int rowIndex, int colIndex)
        {
            var e = new GridValidateFailedEventArgs(rowIndex, colIndex);
            ValidateFailed?.Invoke(this, e);
            return e.Handled;
        }

        // The style a cell is shown with: the model's, then PrepareViewStyleInfo's changes, then
        // what its renderer draws it with.
        internal GridStyleInfo GetViewStyle(int rowIndex, int colIndex)
        {
            GridStyleInfo style = Model.ComposeStyle(rowIndex, colIndex, false);
            PrepareViewStyleInfo?.Invoke(this, new GridPrepareViewStyleInfoEventArgs(rowIndex, colIndex, style));
            return style;
        }

        // Whether the row exists (the data-bound grid adds a record at its append row).
        internal virtual bool EnsureRow(int rowIndex)
        {
            return rowIndex >= 1 && rowIndex <= Rows.Count;
        }

        // The current cell is about to leave this row.
        internal virtual void OnLeavingRow(int rowIndex)
        {
        }

        internal bool MoveCurrentCellTo(int rowIndex, int colIndex, bool activate)
        {
            if (!EnsureRow(rowIndex))
                return false;
            GridCurrentCellActivatingEventArgs e = activate
                ? new GridCurrentCellActivatingEventArgs(rowIndex, colIndex)
                : new GridCurrentCellMovingEventArgs(rowIndex, colIndex);
            if (!RaiseCurrentCellEvent(e))
                return false;
            DataGridViewColumn column = ShownColumnOf(e.ColIndex, CurrentCellAddress.X);
            if (column == null)
                return false;
            _movingCurrentCell = true;
            try
            {
                base.CurrentCell = Rows[e.RowIndex - 1].Cells[column.Index];
            }
            catch (Exception ex)
            {
                CurrentCellMoveFailed?.Invoke(this, new GridCurrentCellMoveFailedEventArgs(rowIndex, colIndex));
                if (!ExceptionManager.RaiseExceptionCatched(this, ex))
                    throw;
                return false;
            }
            finally
            {
                _movingCurrentCell = false;
            }
            return CurrentCellAddress.Y == e.RowIndex - 1;
        }

        // A hidden cell can't be current in a DataGridView: the current cell then stays.
        internal bool SetCurrentCellNoEvents(int rowIndex, int colIndex)
        {
            if (rowIndex < 1 || rowIndex > Rows.Count || !Rows[rowIndex - 1].Visible)
                return false;
            DataGridViewColumn column = DataGridViewColumnOf(colIndex);
            if (column == null || !column.Visible)
                return false;
            _movingCurrentCell = true;
            try
            {
                base.CurrentCell = Rows[rowIndex - 1].Cells[column.Index];
            }
            finally
            {
                _movingCurrentCell = false;
            }
            return CurrentCellAddress.Y == rowIndex - 1 && CurrentCellAddress.X == column.Index;
        }

        // Cells take the base style "Standard" and the TableStyle; the header rows take
        // "Column Header" and "Row Header", each over the base style it names.
        internal void ApplyGridStyles()
        {
            if (_tableStyle == null)
                return;
            var cell = new DataGridViewCellStyle(DefaultCellStyle) { Font = Font };
            ApplyBaseStyle(cell, "Standard", 0);
            ApplyBaseStyle(cell, _tableStyle.BaseStyle, 0);
            _tableStyle.ApplyTo(cell, Font);
            DefaultCellStyle = cell;
            var columnHeader = new DataGridViewCellStyle(ColumnHeadersDefaultCellStyle) { Font = Font };
            ApplyBaseStyle(columnHeader, "Column Header", 0);
            ColumnHeadersDefaultCellStyle = columnHeader;
            var rowHeader = new DataGridViewCellStyle(RowHeadersDefaultCellStyle) { Font = Font };
            ApplyBaseStyle(rowHeader, "Row Header", 0);
            RowHeadersDefaultCellStyle = rowHeader;
        }

        // Columns whose width a QueryColWidth handler gives take it.
        internal void ApplyQueriedWidths()
        {
            if (_applyingWidths)
                return;
            _applyingWidths = true;
            try
            {
                for (int c = 1; c <= Model.ColCount; c++)
                {
                    DataGridViewColumn column = DataGridViewColumnOf(c);
                    if (column == null || !column.Visible)
                        continue;
                    int? width = Model.QueryColWidthOf(c, column.Width);
                    if (width.HasValue && width.Value != column.Width && width.Value > 0)
                        column.Width = Math.Max(column.MinimumWidth, width.Value);
                }
            }
            finally
            {
                _applyingWidths = false;
            }
        }

        internal void UpdateReadOnly()
        {
            ReadOnly = Model.ReadOnly || (_tableStyle != null && _tableStyle.ReadOnly) || !EditEnabled;
        }

        protected virtual bool EditEnabled => true;

        // Whole rows are selected when the grid works as a list box.
        protected virtual bool SelectsWholeRows => ListBoxMode || (_allowSelection & (GridSelectionFlags.Column | GridSelectionFlags.Cell)) == 0;

        protected virtual bool MultiSelectWanted => (_allowSelection & GridSelectionFlags.Multiple) != 0;

        internal void UpdateSelectionMode(DataGridViewSelectionMode wanted)
        {
            DataGridViewSelectionMode mode = SelectsWholeRows ? DataGridViewSelectionMode.FullRowSelect : wanted;
            if (mode == DataGridViewSelectionMode.ColumnHeaderSelect || mode == DataGridViewSelectionMode.FullColumnSelect)
                foreach (DataGridViewColumn column in Columns)
                    column.SortMode = DataGridViewColumnSortMode.Programmatic;
            if (base.SelectionMode != mode)
            {
                // Mono keeps selected columns selected into the new mode: they are let go first.
                if (base.SelectionMode == DataGridViewSelectionMode.ColumnHeaderSelect || base.SelectionMode == DataGridViewSelectionMode.FullColumnSelect)
                    foreach (DataGridViewColumn column in Columns)
                        column.Selected = false;
                base.SelectionMode = mode;
            }
            MultiSelect = MultiSelectWanted;
        }

        protected override void OnColumnAdded(DataGridViewColumnEventArgs e)
        {
            if (e.Column.SortMode == DataGridViewColumnSortMode.Automatic)
                e.Column.SortMode = DataGridViewColumnSortMode.Programmatic;
            e.Column.MinimumWidth = Math.Max(2, _minResizeColSize);
            base.OnColumnAdded(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            HitTestInfo hit = base.HitTest(e.X, e.Y);
            if (e.Button == MouseButtons.Left && hit.Type == DataGridViewHitTestType.ColumnHeader && hit.ColumnIndex >= 0)
            {
                Rectangle header = GetColumnDisplayRectangle(hit.ColumnIndex, false);
                if (e.X >= header.Right - 4 || e.X <= header.Left + 4)
                    ResizingColumns?.Invoke(this, new GridResizingColumnsEventArgs(GridResizeCellsReason.MouseDown));
            }
            if (e.Button == MouseButtons.Left && !SelectsWholeRows)
            {
                DataGridViewHitTestType type = base.HitTest(e.X, e.Y).Type;
                if (type == DataGridViewHitTestType.ColumnHeader && (_allowSelection & GridSelectionFlags.Column) != 0)
                    UpdateSelectionMode(DataGridViewSelectionMode.ColumnHeaderSelect);
                else if (type == DataGridViewHitTestType.RowHeader || type == DataGridViewHitTestType.Cell)
                    UpdateSelectionMode(DataGridViewSelectionMode.RowHeaderSelect);
            }
            base.OnMouseDown(e);
        }

        protected override void OnCellMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnCellMouseClick(e);
            RaiseCellClick(e);
        }

        // Mono raises ColumnHeaderMouseClick, not CellMouseClick, for a click on a column header.
        protected override void OnColumnHeaderMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnColumnHeaderMouseClick(e);
            RaiseCellClick(e);
        }

        private void RaiseCellClick(DataGridViewCellMouseEventArgs e)
        {
            var args = new GridCellClickEventArgs(e.RowIndex + 1, e.ColumnIndex >= 0 ? GridColumnOf(e.ColumnIndex) : 0, new MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta));
            CellClick?.Invoke(this, args);
            ClickHosted(e, args, false);
            if (!args.Cancel && e.Button == MouseButtons.Left && e.RowIndex < 0 && e.ColumnIndex >= 0 && _sortBehavior == GridSortBehavior.SingleClick)
                SortByHeader(args.ColIndex);
        }

        protected override void OnCellMouseDoubleClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnCellMouseDoubleClick(e);
            var args = new GridCellClickEventArgs(e.RowIndex + 1, e.ColumnIndex >= 0 ? GridColumnOf(e.ColumnIndex) : 0, new MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta));
            CellDoubleClick?.Invoke(this, args);
            ClickHosted(e, args, true);
            if (!args.Cancel && e.Button == MouseButtons.Left && e.RowIndex < 0 && e.ColumnIndex >= 0 && _sortBehavior == GridSortBehavior.DoubleClick)
                SortByHeader(args.ColIndex);
        }

        // A click on a cell whose renderer hosts a control goes to the renderer (at the pointer, in
        // the grid's client coordinates: Mono gives a double click the cell's corner).
        private void ClickHosted(DataGridViewCellMouseEventArgs e, GridCellClickEventArgs args, bool twice)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0)
                return;
            GridCellRendererBase renderer = GetCellRenderer(args.RowIndex, args.ColIndex);
            Point pointer = PointToClient(MousePosition);
            if (renderer.HostsControl)
                renderer.RaiseClick(args.RowIndex, args.ColIndex, new MouseEventArgs(e.Button, e.Clicks, pointer.X, pointer.Y, e.Delta), twice);
        }

        // Sorts the rows by a header click; the data-bound grid sorts its list.
        internal virtual void SortByHeader(int colIndex)
        {
        }

        protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            base.OnCellFormatting(e);
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || e.RowIndex >= Rows.Count || Rows[e.RowIndex].IsNewRow)
                return;
            int row = e.RowIndex + 1;
            int col = GridColumnOf(e.ColumnIndex);
            GridStyleInfo style = GetViewStyle(row, col);
            try
            {
                GridCellRendererBase renderer = GetCellRenderer(row, col);
                if (!renderer.HostsControl)
                    renderer.PrepareDraw(style, row, col);
                e.Value = style.FormattedText;
                e.FormattingApplied = true;
            }
            catch (Exception)
            {
                // Shown as DataGridView formats it.
            }
            style.ApplyTo(e.CellStyle, Font);
            if (style.ImageList != null && style.ImageIndex >= 0 && style.ImageIndex < style.ImageList.Images.Count)
                e.CellStyle.Padding = new Padding(style.ImageList.ImageSize.Width + 2, 0, 0, 0);
        }

        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            base.OnCellPainting(e);
            if (e.Handled || e.ColumnIndex < -1 || e.RowIndex < -1)
                return;
            int row = e.RowIndex + 1;
            int col = e.ColumnIndex >= 0 ? GridColumnOf(e.ColumnIndex) : 0;
            if (row > 0 && (e.RowIndex >= Rows.Count || Rows[e.RowIndex].IsNewRow))
                return;
            GridStyleInfo style = row > 0 && col > 0 ? GetViewStyle(row, col) : Model.ComposeStyle(row, col, false);
            GridCellRendererBase hosting = row > 0 && col > 0 ? GetCellRenderer(style.CellModel, row, col) : null;
            if (hosting != null && hosting.HostsControl)
            {
                PaintCell(e, e.PaintParts);
                e.Handled = true;
                hosting.Draw(e.Graphics, GridCellLayout.ClientOf(e.CellBounds), row, col, style);
                return;
            }
            bool hasImage = row > 0 && col > 0 && style.ImageList != null && style.ImageIndex >= 0 && style.ImageIndex < style.ImageList.Images.Count;
            GridBorder right = style.Borders.Right;
            bool hasBorder = right != null && !right.IsEmpty;
            Image background = row > 0 && col > 0 ? style.BackgroundImage : null;
            if (background != null)
            {
                e.PaintBackground(e.ClipBounds, true);
                e.Graphics.DrawImage(background, e.CellBounds.Location);
                PaintCell(e, DataGridViewPaintParts.ContentBackground | DataGridViewPaintParts.ContentForeground);
            }
            else
                PaintCell(e, e.PaintParts);
            if (hasImage)
            {
                Size size = style.ImageList.ImageSize;
                style.ImageList.Draw(e.Graphics, e.CellBounds.Left + 1, e.CellBounds.Top + (e.CellBounds.Height - size.Height) / 2, style.ImageIndex);
            }
            if (hasBorder)
            {
                int width = right.Weight >= GridBorderWeight.Thick ? 3 : right.Weight == GridBorderWeight.Medium ? 2 : 1;
                using (var pen = new Pen(right.Color, width))
                {
                    pen.DashStyle = right.Style == GridBorderStyle.Dash ? System.Drawing.Drawing2D.DashStyle.Dash
                        : right.Style == GridBorderStyle.DashDotDot ? System.Drawing.Drawing2D.DashStyle.DashDotDot
                        : right.Style == GridBorderStyle.Dot ? System.Drawing.Drawing2D.DashStyle.Dot
                        : System.Drawing.Drawing2D.DashStyle.Solid;
                    int x = e.CellBounds.Right - 1 - width / 2;
                    e.Graphics.DrawLine(pen, x, e.CellBounds.Top, x, e.CellBounds.Bottom - 1);
                }
            }
            e.Handled = true;
        }

        // Paints the cell's parts as the DataGridView does, but a data cell's text without prefix
        // processing: Mono's text cell would take an "&" in the data for a mnemonic.
        private void PaintCell(DataGridViewCellPaintingEventArgs e, DataGridViewPaintParts parts)
        {
            string text = e.FormattedValue as string;
            if (text == null || e.RowIndex < 0 || e.ColumnIndex < 0 || (parts & DataGridViewPaintParts.ContentForeground) == 0
                || (IsCurrentCellInEditMode && CurrentCellAddress == new Point(e.ColumnIndex, e.RowIndex)))
            {
                e.Paint(e.ClipBounds, parts);
                return;
            }
            e.Paint(e.ClipBounds, parts & ~DataGridViewPaintParts.ContentForeground);
            // Where Mono's text cell puts it: inside the right and bottom borders and the padding.
            Padding padding = e.CellStyle.Padding;
            Rectangle bounds = new Rectangle(e.CellBounds.X + padding.Left, e.CellBounds.Y + padding.Top + 1,
                e.CellBounds.Width - padding.Horizontal - 3, e.CellBounds.Height - padding.Vertical - 4);
            // Alignment 1 << (row * 4 + column) is TextFormatFlags row * 4 + column (HorizontalCenter 1,
            // Right 2, VerticalCenter 4, Bottom 8).
            int place = 0;
            for (int a = (int)e.CellStyle.Alignment; a > 1; a >>= 1)
                place++;
            TextRenderer.DrawText(e.Graphics, text, e.CellStyle.Font, bounds,
                (e.State & DataGridViewElementStates.Selected) != 0 ? e.CellStyle.SelectionForeColor : e.CellStyle.ForeColor,
                (TextFormatFlags)place | TextFormatFlags.EndEllipsis | TextFormatFlags.TextBoxControl | TextFormatFlags.NoPrefix);
        }

        // A cell whose view style is read-only, disabled or static takes no edit.
        protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
        {
            int row = e.RowIndex + 1;
            int col = GridColumnOf(e.ColumnIndex);
            // A renderer hosting its own control edits the cell itself.
            if (GetCellRenderer(row, col).HostsControl)
            {
                // A click begins it only as the renderer's OnClick decides (by the
                // ActivateCurrentCellBehavior), not as the DataGridView's click on its current cell.
                e.Cancel = true;
                if (!_clicking)
                    CurrentCell.BeginEdit();
            }
            else if (!MayEdit(row, col))
                e.Cancel = true;
            if (!e.Cancel)
            {
                _editOldValue = Model.GetCellValueOrNull(row, col);
                _editValueParsed = false;
            }
            base.OnCellBeginEdit(e);
            if (!e.Cancel)
                OnEditStarted(row);
        }

        // The data-bound grid starts the edit of the record.
        internal virtual void OnEditStarted(int rowIndex)
        {
        }

        protected override void OnEditingControlShowing(DataGridViewEditingControlShowingEventArgs e)
        {
            base.OnEditingControlShowing(e);
            DetachEditingControl();
            int row = CurrentCell.RowIndex;
            int col = CurrentCell.ColIndex;
            _editingRenderer = GetCellRenderer(row, col);
            _editingControl = e.Control;
            EditStartText = e.Control.Text;
            var textBox = e.Control as TextBox;
            if (textBox != null)
            {
                int maxLength = GetViewStyle(row, col).MaxLength;
                textBox.MaxLength = maxLength > 0 ? maxLength : 32767;
            }
            _editingRenderer.Attach(e.Control);
            e.Control.TextChanged += EditingControl_TextChanged;
            e.Control.KeyDown += EditingControl_KeyDown;
            e.Control.KeyPress += EditingControl_KeyPress;
        }

        protected override void OnCellEndEdit(DataGridViewCellEventArgs e)
        {
            DetachEditingControl();
            base.OnCellEndEdit(e);
            CurrentCellEditingComplete?.Invoke(this, EventArgs.Empty);
        }

        // The edited text is checked by CurrentCellValidating, the renderer and the cell model;
        // a failure keeps the cell in edit, sets the current cell's error and goes to
        // ExceptionManager.
        protected override void OnCellValidating(DataGridViewCellValidatingEventArgs e)
        {
            base.OnCellValidating(e);
            if (e.Cancel || !IsCurrentCellInEditMode || e.RowIndex != CurrentCellAddress.Y || e.ColumnIndex != CurrentCellAddress.X)
                return;
            int row = e.RowIndex + 1;
            int col = GridColumnOf(e.ColumnIndex);
            Exception error = null;
            string message = null;
            try
            {
                var validating = new CancelEventArgs();
                CurrentCellValidating?.Invoke(this, validating);
                if (validating.Cancel)
                    message = CurrentCell.ErrorMessage;
                else if (_editingRenderer != null && !_editingRenderer.RaiseValidate())
                    message = CurrentCell.ErrorMessage.Length > 0 ? CurrentCell.ErrorMessage : "Invalid value.";
                else
                {
                    string text = _editingControl != null ? _editingControl.Text : Convert.ToString(e.FormattedValue);
                    _editParsedValue = Model.ParseCellText(row, col, text);
                    _editValueParsed = true;
                }
            }
            catch (Exception ex)
            {
                error = ex is System.Reflection.TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                message = error.Message;
            }
            if (message == null)
            {
                CurrentCellValidated?.Invoke(this, EventArgs.Empty);
                return;
            }
            e.Cancel = true;
            _editValueParsed = false;
            CurrentCell.Exception = error;
            CurrentCell.ErrorMessage = message;
            CurrentCellConfirmChangesFailed?.Invoke(this, EventArgs.Empty);
            if (error != null)
                ExceptionManager.RaiseExceptionCatched(this, error);
        }

        protected override void OnCellParsing(DataGridViewCellParsingEventArgs e)
        {
            base.OnCellParsing(e);
            if (_editValueParsed && e.RowIndex == CurrentCellAddress.Y && e.ColumnIndex == CurrentCellAddress.X)
            {
                e.Value = _editParsedValue ?? DBNull.Value;
                e.ParsingApplied = true;
            }
        }

        // A value the user typed was saved: it goes on the command stack, then SaveCellInfo.
        protected override void OnCellValueChanged(DataGridViewCellEventArgs e)
        {
            base.OnCellValueChanged(e);
            if (!_editValueParsed || e.RowIndex < 0 || e.ColumnIndex < 0 || e.RowIndex != CurrentCellAddress.Y || e.ColumnIndex != CurrentCellAddress.X)
                return;
            _editValueParsed = false;
            int row = e.RowIndex + 1;
            int col = GridColumnOf(e.ColumnIndex);
            Model.OnCellEdited(row, col, _editOldValue);
            var accepted = new CancelEventArgs();
            CurrentCellAcceptedChanges?.Invoke(this, accepted);
        }

        // A value the data source refused: the cell stays in edit with the error.
        protected override void OnDataError(bool displayErrorDialogIfNoHandler, DataGridViewDataErrorEventArgs e)
        {
            e.ThrowException = false;
            e.Cancel = true;
            CurrentCell.Exception = e.Exception;
            CurrentCell.ErrorMessage = e.Exception?.Message ?? "";
            CurrentCellConfirmChangesFailed?.Invoke(this, EventArgs.Empty);
            CurrentCellMoveFailed?.Invoke(this, new GridCurrentCellMoveFailedEventArgs(e.RowIndex + 1, GridColumnOf(e.ColumnIndex)));
            if (e.Exception != null)
                ExceptionManager.RaiseExceptionCatched(this, e.Exception);
            base.OnDataError(false, e);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyData != _keyRaisedInDialog && CurrentCell.HasCurrentCell)
                CurrentCellKeyDown?.Invoke(this, e);
            _keyRaisedInDialog = Keys.None;
            if (e.Handled)
                return;
            if (e.KeyCode == Keys.Escape && WantEscapeKey && IsCurrentCellInEditMode)
                CurrentCell.CancelEdit();
            base.OnKeyDown(e);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (CurrentCell.HasCurrentCell)
                CurrentCellKeyPress?.Invoke(this, e);
            if (!e.Handled)
                base.OnKeyPress(e);
        }

        protected override bool ProcessDialogKey(Keys keyData)
        {
            Keys key = keyData & Keys.KeyCode;
            if ((key == Keys.Tab || key == Keys.Escape || key == Keys.Enter) && CurrentCell.HasCurrentCell && !IsCurrentCellInEditMode)
            {
                var e = new KeyEventArgs(keyData);
                CurrentCellKeyDown?.Invoke(this, e);
                _keyRaisedInDialog = keyData;
                if (e.Handled)
                    return true;
            }
            return WrapToNextControl(keyData) || base.ProcessDialogKey(keyData);
        }

        protected override bool ProcessDataGridViewKey(KeyEventArgs e)
        {
            return WrapToNextControl(e.KeyData) || base.ProcessDataGridViewKey(e);
        }

        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            _clipboardKey = !IsCurrentCellInEditMode && ClipboardKey(keyData) ? keyData & Keys.KeyCode : Keys.None;
            return _clipboardKey != Keys.None || base.ProcessCmdKey(ref msg, keyData);
        }

        // The character and the release of a clipboard key (Ctrl+V) start no edit.
        protected override bool ProcessKeyEventArgs(ref Message m)
        {
            if (_clipboardKey != Keys.None && (m.Msg == WM_CHAR || m.Msg == WM_KEYUP && (Keys)(int)m.WParam == _clipboardKey))
                return true;
            return base.ProcessKeyEventArgs(ref m);
        }

        // Mono sends F1's WM_HELP before the key's WM_KEYDOWN; on Windows the grid's KeyDown sees
        // F1 first, so help is asked for once the key is handled.
        protected override void WndProc(ref Message m)
        {
            if (m.Msg != WM_HELP)
            {
                base.WndProc(ref m);
                return;
            }
            Point mouse = MousePosition;
            BeginInvoke(new MethodInvoker(() => OnHelpRequested(new HelpEventArgs(mouse))));
            m.Result = (IntPtr)1;
        }

        private const int WM_CHAR = 0x102, WM_KEYUP = 0x101, WM_HELP = 0x53;
        private Keys _clipboardKey;

        // Ctrl+C / Ctrl+Insert copy, Ctrl+X / Shift+Delete cut and Ctrl+V / Shift+Insert paste the
        // selected cells through the model's CutPaste, when it allows.
        private bool ClipboardKey(Keys keyData)
        {
            GridModelCutPaste cutPaste = Model.CutPaste;
            if (keyData == (Keys.Control | Keys.C) || keyData == (Keys.Control | Keys.Insert))
            {
                if (cutPaste.CanCopy())
                    cutPaste.Copy();
            }
            else if (keyData == (Keys.Control | Keys.X) || keyData == (Keys.Shift | Keys.Delete))
            {
                if (cutPaste.CanCut())
                    cutPaste.Cut();
            }
            else if (keyData == (Keys.Control | Keys.V) || keyData == (Keys.Shift | Keys.Insert))
            {
                if (cutPaste.CanPaste())
                    cutPaste.Paste();
            }
            else
                return false;
            return true;
        }

        protected override bool SetCurrentCellAddressCore(int columnIndex, int rowIndex, bool setAnchorCellAddress, bool validateCurrentCell, bool throughMouseClick)
        {
            if (!_movingCurrentCell && rowIndex >= 0 && columnIndex >= 0
                && (rowIndex != CurrentCellAddress.Y || columnIndex != CurrentCellAddress.X))
            {
                GridCurrentCellActivatingEventArgs e = throughMouseClick
                    ? new GridCurrentCellActivatingEventArgs(rowIndex + 1, GridColumnOf(columnIndex))
                    : new GridCurrentCellMovingEventArgs(rowIndex + 1, GridColumnOf(columnIndex));
                try
                {
                    if (!RaiseCurrentCellEvent(e))
                        return false;
                }
                catch (Exception ex)
                {
                    CurrentCellMoveFailed?.Invoke(this, new GridCurrentCellMoveFailedEventArgs(rowIndex + 1, GridColumnOf(columnIndex)));
                    if (!ExceptionManager.RaiseExceptionCatched(this, ex))
                        throw;
                    return false;
                }
                DataGridViewColumn column = ShownColumnOf(e.ColIndex, columnIndex);
                if (column != null)
                    columnIndex = column.Index;
            }
            int oldRow = CurrentCell.RowIndex, oldCol = CurrentCell.ColIndex;
            if ((rowIndex != CurrentCellAddress.Y || columnIndex != CurrentCellAddress.X) && !CurrentCell.LeaveHosted())
                return false;
            if (rowIndex != CurrentCellAddress.Y && CurrentCellAddress.Y >= 0 && rowIndex >= 0 && rowIndex < CurrentCellAddress.Y)
                OnLeavingRow(CurrentCellAddress.Y + 1);
            _clicking = throughMouseClick;
            bool moved = base.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick);
            _clicking = false;
            if (moved)
            {
                CurrentCell.ClearPosition();
                if (CurrentCell.RowIndex != oldRow || CurrentCell.ColIndex != oldCol)
                {
                    CurrentCell.ActivateHosted();
                    RaiseCurrentCellMoved(CurrentCell.RowIndex, CurrentCell.ColIndex);
                }
            }
            else if (rowIndex >= 0 && columnIndex >= 0)
            {
                CurrentCellMoveFailed?.Invoke(this, new GridCurrentCellMoveFailedEventArgs(rowIndex + 1, GridColumnOf(columnIndex)));
            }
            return moved;
        }

        protected override void OnRowEnter(DataGridViewCellEventArgs e)
        {
            base.OnRowEnter(e);
            RowEnter?.Invoke(this, new GridRowEventArgs(e.RowIndex + 1));
        }

        protected override void OnSelectionChanged(EventArgs e)
        {
            base.OnSelectionChanged(e);
            Model.Selections.OnGridSelectionChanged();
        }

        protected override void OnColumnWidthChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnWidthChanged(e);
            if (!_applyingWidths)
                Model.OnColWidthChanged(GridColumnOf(e.Column.Index));
        }

        protected override void OnColumnDisplayIndexChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnDisplayIndexChanged(e);
            Model.OnColumnMoved(e.Column.DisplayIndex + 1);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            ApplyQueriedWidths();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            ApplyGridStyles();
        }

        private void EditingControl_TextChanged(object sender, EventArgs e)
        {
            if (sender != _editingControl)
                return;
            _editingRenderer?.OnTextChanged(sender, e);
            CurrentCellChanged?.Invoke(this, EventArgs.Empty);
        }

        private void EditingControl_KeyDown(object sender, KeyEventArgs e)
        {
            if (sender != _editingControl)
                return;
            var message = new GridCurrentCellControlKeyMessageEventArgs(Message.Create(_editingControl.Handle, WM_KEYDOWN, (IntPtr)(int)e.KeyCode, IntPtr.Zero));
            CurrentCellControlKeyMessage?.Invoke(this, message);
            CurrentCellKeyDown?.Invoke(this, e);
            if (!e.Handled)
                _editingRenderer?.RaiseKeyDown(e);
            if (!e.Handled && e.KeyCode == Keys.Escape && WantEscapeKey)
            {
                CurrentCell.CancelEdit();
                e.Handled = true;
            }
        }

        private void EditingControl_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (sender != _editingControl)
                return;
            CurrentCellKeyPress?.Invoke(this, e);
            if (!e.Handled)
                _editingRenderer?.RaiseKeyPress(e);
        }

        private void DetachEditingControl()
        {
            if (_editingControl != null)
            {
                _editingControl.TextChanged -= EditingControl_TextChanged;
                _editingControl.KeyDown -= EditingControl_KeyDown;
                _editingControl.KeyPress -= EditingControl_KeyPress;
            }
            _editingRenderer?.Detach();
            _editingRenderer = null;
            _editingControl = null;
        }

        // Tab on the last shown cell, or Shift+Tab on the first, saves the edit, raises
        // WrapCellNextControlInForm and moves the focus on to the next (previous) control.
        private bool WrapToNextControl(Keys keyData)
        {
            if ((keyData & ~Keys.Shift) != Keys.Tab || CurrentCell.RowIndex < 1)
                return false;
            bool forward = (keyData & Keys.Shift) == 0;
            DataGridViewElementStates shown = DataGridViewElementStates.Visible;
            int edgeRow = forward ? Rows.GetLastRow(shown) : Rows.GetFirstRow(shown);
            if (CurrentCellAddress.Y != edgeRow || CurrentCellAddress.X != EdgeColumn(forward))
                return false;
            EndEdit();
            var e = new GridWrapCellNextControlInFormEventArgs();
            WrapCellNextControlInForm?.Invoke(this, e);
            if (e.MoveTopLeft && Rows.GetFirstRow(shown) >= 0)
                SetCurrentCellNoEvents(Rows.GetFirstRow(shown) + 1, GridColumnOf(EdgeColumn(false)));
            FindForm()?.SelectNextControl(this, forward, true, true, true);
            return true;
        }

        // The last (or first) shown column in display order; -1 when none is shown.
        private int EdgeColumn(bool last)
        {
            DataGridViewColumn edge = null;
            foreach (DataGridViewColumn column in Columns)
                if (column.Visible && (edge == null || (column.DisplayIndex > edge.DisplayIndex) == last))
                    edge = column;
            return edge?.Index ?? -1;
        }

        private bool RaiseCurrentCellEvent(GridCurrentCellActivatingEventArgs e)
        {
            if (e is GridCurrentCellMovingEventArgs moving)
                CurrentCellMoving?.Invoke(this, moving);
            else
                CurrentCellActivating?.Invoke(this, e);
            return !e.Cancel;
        }

        // The shown DataGridView column of grid column colIndex. Column 0, the row header, can
        // hold no current cell in a DataGridView, so it keeps the given column (else the first
        // shown): the whole row is selected either way.
        private DataGridViewColumn ShownColumnOf(int colIndex, int keep)
        {
            DataGridViewColumn column = DataGridViewColumnOf(colIndex);
            if (column != null && column.Visible)
                return column;
            if (keep >= 0 && keep < Columns.Count && Columns[keep].Visible)
                return Columns[keep];
            return Columns.GetFirstColumn(DataGridViewElementStates.Visible);
        }

        private void ApplyBaseStyle(DataGridViewCellStyle style, string name, int depth)
        {
            GridBaseStyle baseStyle = name == null ? null : BaseStylesMap.Find(name);
            if (baseStyle == null || depth > 8)
                return;
            if (baseStyle.StyleInfo.BaseStyle != name)
                ApplyBaseStyle(style, baseStyle.StyleInfo.BaseStyle, depth + 1);
            baseStyle.StyleInfo.ApplyTo(style, Font);
        }

        private void OnTableStyleChanged(object sender, EventArgs e)
        {
            ApplyGridStyles();
            UpdateReadOnly();
            Invalidate();
        }
    }
}
