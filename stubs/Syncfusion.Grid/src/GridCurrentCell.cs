// Stand-in for Syncfusion.Windows.Forms.Grid.GridCurrentCell (Syncfusion.Grid): the current cell
// of a grid. It is the DataGridView's current cell; a position the DataGridView can't hold (the
// header row, the row header column, a hidden cell) is kept here until the next move. Editing is
// the DataGridView's edit mode, with the renderer of the cell attached to the editing control; a
// renderer hosting its own control (SetControl) edits the cell itself: it is activated when its
// cell becomes current, begins, saves (OnValidate, OnSaveChanges) or cancels the edit here and is
// deactivated when the edit ends or the cell is left.
using System;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridCurrentCell
    {
        private readonly GridControlBase _grid;
        private int _row = -1;
        private int _col = -1;
        private bool _positionKept;
        private bool _deactivated;
        private int _suspended;
        private GridCellRendererBase _hosted;
        private bool _hostEditing;
        private bool _hostModified;

        internal GridCurrentCell(GridControlBase grid)
        {
            _grid = grid;
        }

        // Grid row of the current cell; -1 when there is none.
        public int RowIndex => _positionKept ? _row : _grid.CurrentCellAddress.Y >= 0 ? _grid.CurrentCellAddress.Y + 1 : -1;

        public int ColIndex => _positionKept ? _col : _grid.CurrentCellAddress.X >= 0 ? _grid.GridColumnOf(_grid.CurrentCellAddress.X) : -1;

        public bool HasCurrentCell => RowIndex >= 0 && ColIndex >= 0;

        public bool IsActive => HasCurrentCell && !_deactivated;

        public bool IsInDeactivate { get; private set; }

        public bool IsEditing => _grid.IsCurrentCellInEditMode || _hostEditing;

        // The edited text differs from the cell's (or the grid marked the cell dirty).
        public bool IsModified
        {
            get { return _hostEditing ? _hostModified : _grid.IsCurrentCellInEditMode && (_grid.IsCurrentCellDirty || (_grid.EditingControl != null && _grid.EditingControl.Text != _grid.EditStartText)); }
            set
            {
                if (_hostEditing)
                    _hostModified = value;
                else if (!value && _grid.IsCurrentCellDirty)
                    _grid.NotifyCurrentCellDirty(false);
            }
        }

        public bool IsVisible => ((DataGridView)_grid).CurrentCell == null || ((DataGridView)_grid).CurrentCell.Displayed;

        public bool IsDroppedDown => _hosted != null ? _hosted.DroppedDown : (_grid.EditingControl as ComboBox)?.DroppedDown ?? false;

        public bool HasControlFocus
        {
            get { return _hostEditing ? _hosted.Control.ContainsFocus : _grid.EditingControl != null && _grid.EditingControl.Focused; }
            set
            {
                if (value && _hostEditing)
                    _hosted.Control.Focus();
                else if (value)
                    _grid.FixCurrentCellGotFocus();
            }
        }

        // The renderer of the current cell.
        public GridCellRendererBase Renderer => _grid.EditingRenderer ?? (HasCurrentCell ? _grid.GetCellRenderer(RowIndex, ColIndex) : null);

        // The error of the last failed save or validation of the current cell.
        public string ErrorMessage { get; set; } = "";

        public Exception Exception { get; set; }

        public bool HasCurrentCellAt(int rowIndex, int colIndex)
        {
            return RowIndex == rowIndex && ColIndex == colIndex;
        }

        // Makes the cell current, raising CurrentCellMoving; false when it did not move.
        public bool MoveTo(int rowIndex, int colIndex)
        {
            _deactivated = false;
            return _grid.MoveCurrentCellTo(rowIndex, colIndex, false);
        }

        // Makes the cell current, raising CurrentCellActivating.
        public void Activate(int rowIndex, int colIndex)
        {
            _deactivated = false;
            _grid.MoveCurrentCellTo(rowIndex, colIndex, true);
        }

        // Makes the cell current without raising the current-cell events.
        public void SetPositionNoActivate(int rowIndex, int colIndex)
        {
            SetCurrentCellNoActivate(rowIndex, colIndex);
        }

        public void SetCurrentCellNoActivate(int rowIndex, int colIndex)
        {
            if (_grid.SetCurrentCellNoEvents(rowIndex, colIndex))
                ClearPosition();
            else
            {
                _row = rowIndex;
                _col = colIndex;
                _positionKept = true;
            }
            _deactivated = true;
        }

        // Saves or drops the edit and leaves the cell inactive (it stays current).
        public void Deactivate(bool discardChanges)
        {
            IsInDeactivate = true;
            try
            {
                if (IsEditing)
                {
                    if (discardChanges)
                        CancelEdit();
                    else
                        EndEdit();
                }
                DeactivateHosted();
                _deactivated = true;
            }
            finally
            {
                IsInDeactivate = false;
            }
        }

        public void ResetCurrentCellWithoutDeactivate()
        {
            _deactivated = false;
        }

        // Begins the edit of the current cell; false when the cell takes none.
        public bool BeginEdit()
        {
            _deactivated = false;
            if (!HasCurrentCell || _positionKept)
                return false;
            GridCellRendererBase renderer = _grid.GetCellRenderer(RowIndex, ColIndex);
            if (!renderer.HostsControl)
                return _grid.BeginEdit(true);
            if (_hostEditing)
                return true;
            if (!_grid.MayEdit(RowIndex, ColIndex))
                return false;
            _hosted = renderer;
            _hostEditing = true;
            _hostModified = false;
            renderer.BeginEdit();
            _grid.OnEditStarted(RowIndex);
            Refresh();
            return true;
        }

        // Saves the edit of the current cell; false when the value was not taken.
        public bool EndEdit()
        {
            if (!_hostEditing)
                return !IsEditing || _grid.EndEdit();
            if (_hostModified && !_hosted.RaiseValidate())
                return false;
            if (_hostModified)
                _hosted.SaveChanges();
            DeactivateHosted();
            _grid.RaiseCurrentCellEditingComplete();
            return true;
        }

        public bool ConfirmChanges()
        {
            return EndEdit();
        }

        // Leaves edit mode, the cell keeping its value.
        public void CancelEdit()
        {
            if (_hostEditing)
                DeactivateHosted();
            if (!IsEditing)
                return;
            _grid.CancelEdit();
            if (_grid.IsCurrentCellInEditMode)
                _grid.EndEdit();
        }

        // Drops the typed text and the error.
        public void RejectChanges()
        {
            CancelEdit();
            Exception = null;
            ErrorMessage = "";
            _grid.RaiseCurrentCellRejectedChanges();
        }

        public void Refresh()
        {
            if (((DataGridView)_grid).CurrentCell != null)
                _grid.InvalidateCell(((DataGridView)_grid).CurrentCell);
        }

        public void ScrollInView()
        {
            if (HasCurrentCell)
                _grid.ScrollCellInView(RowIndex, ColIndex);
        }

        public void CloseDropDown(PopupCloseType reason)
        {
            if (_hosted != null)
            {
                _hosted.CloseDropDown(reason);
                return;
            }
            var combo = _grid.EditingControl as ComboBox;
            if (combo != null)
                combo.DroppedDown = false;
        }

        public void SuspendEvents()
        {
            _suspended++;
        }

        public void ResumeEvents()
        {
            if (_suspended > 0)
                _suspended--;
        }

        // The current cell's renderer, when it hosts its own control, is activated.
        internal void ActivateHosted()
        {
            GridCellRendererBase renderer = HasCurrentCell ? _grid.GetCellRenderer(RowIndex, ColIndex) : null;
            if (renderer == null || !renderer.HostsControl)
                return;
            _hosted = renderer;
            renderer.Activate(RowIndex, ColIndex);
        }

        // Leaving the cell: its hosted edit is saved (false when the value was not taken) and its
        // renderer deactivated.
        internal bool LeaveHosted()
        {
            if (_hostEditing && !EndEdit())
                return false;
            DeactivateHosted();
            return true;
        }

        private void DeactivateHosted()
        {
            GridCellRendererBase renderer = _hosted;
            _hosted = null;
            _hostEditing = false;
            _hostModified = false;
            if (renderer == null)
                return;
            bool inDeactivate = IsInDeactivate;
            IsInDeactivate = true;
            try
            {
                renderer.Deactivate();
            }
            finally
            {
                IsInDeactivate = inDeactivate;
            }
        }

        internal void ClearPosition()
        {
            _positionKept = false;
            _deactivated = false;
        }

        // Moves the current cell off a row (column) about to be hidden, onto the next shown one.
        internal void MoveOff(bool row, int index)
        {
            if (IsEditing)
                _grid.EndEdit();
            int r = RowIndex, c = ColIndex;
            if (row)
            {
                for (int next = 1; next <= _grid.Rows.Count; next++)
                    if (next != index && _grid.Rows[next - 1].Visible && _grid.SetCurrentCellNoEvents(next, c))
                        return;
            }
            else
            {
                for (int next = 1; next <= _grid.Columns.Count; next++)
                    if (next != index && _grid.SetCurrentCellNoEvents(r, next))
                        return;
            }
            _grid.CurrentCell.ClearDataGridViewCell();
            _row = r;
            _col = c;
            _positionKept = true;
        }

        private void ClearDataGridViewCell()
        {
            try
            {
                ((DataGridView)_grid).CurrentCell = null;
            }
            catch (Exception)
            {
            }
        }
    }
}
