/*
 * Adds Add New Row and Delete Row(s) commands to a data-bound grid, both as AOF commands and as
 * context menu items. OnActivate turns on adding and hooks RowsDeleting. It also registers menu
 * items with the grid configuration object stored under the grid name plus "_GridConfiguration".
 * The UpdateUI handlers enable each command from the selection state that GridUtility reports.
 * Menu deletes are confirmed once and set _handlingMenuDelete so RowsDeleting does not ask again;
 * deletes started elsewhere in the grid are confirmed in Grid_RowsDeleting.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections;
using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;

using Sage.AOF;
using Sage.Messaging;
using System.Diagnostics;

namespace Sage.Windows.Forms.AOF
{
    [Description("Adds Add New Row and Delete row header commands to the context menu and executes by either inserting a new row at the bottom or deleting the selected rows."),
    Category("Grid"),
    AgentTargets("AddNewRow, DeleteRows, AddNewRowUpdateUI, DeleteRowsUpdateUI")]
    public class GridRowCommandsAgent : Agent
    {
        /// <summary>
        /// Message names for the commands; they match the AgentTargets list above.
        /// </summary>
        public struct Commands
        {
            public const string AddNewRow = "AddNewRow";
            public const string DeleteRows = "DeleteRows";
            public const string AddNewRowUpdateUI = "AddNewRowUpdateUI";
            public const string DeleteRowsUpdateUI = "DeleteRowsUpdateUI";
        }
        private string _gridName = "Grid";
        
        private GridDataBoundGrid _grid;
        private GridUtility _gridUtility = new GridUtility();
        private CommandState _deleteRowsState = new CommandState();
        private CommandState _addNewRowState = new CommandState();

        protected override void OnActivate()
        {
            try
            {
                _grid = (GridDataBoundGrid)this.workingSet.GetValue(_gridName);
                _gridUtility.Grid = _grid;
                _grid.EnableAddNew = true;
                _grid.RowsDeleting+=new GridRowRangeEventHandler(Grid_RowsDeleting);
                AddMenuItems();
            }
            catch(Exception ex)
            {
                throw new ArgumentException(string.Format("ShowHideColumnCaps: Error attempting to retrieve or connect to grid component or the grid configuration component: {0}.  This process works only with DataBoundGrids", ex.Message));
            }
        }
        #region Commands

        [CommandShortcut(Shortcut.CtrlN)]
        [Sage.AOF.CommandTextAttribute("Add &New Row")]
        [Sage.AOF.CommandToolTipAttribute("Adds a new row to the bottom of this grid")]
        private void AddNewRow(IMessageTypeDescriptorReader reader, object argument)
        {
            this.OnAddNewRow(argument, new EventArgs());
        }

        [CommandShortcut(Shortcut.Del)]
        [Sage.AOF.CommandTextAttribute("&Delete Row(s)")]
        [Sage.AOF.CommandToolTipAttribute("Deletes the selected rows")]
        private void DeleteRows(IMessageTypeDescriptorReader reader, object argument)
        {
            this.OnDeleteRows(argument, new EventArgs());
        }

        [CommandState("DeleteRows")]
        private string DeleteRowsUpdateUI(IMessageTypeDescriptorReader reader, object argument)
        {
            GridSelectionState state = _gridUtility.CheckState();
            // Delete is offered for one or several selected rows, never for a single cell.
            _deleteRowsState.Enabled = (state == GridSelectionState.OneRow || state == GridSelectionState.MultipleRows) ? true : false;
            // The state is serialized and returned as the CommandState parameter of a success
            // response tied to the request's message id.
            string body = SettingsCoordinator.GenericSerialize(_deleteRowsState);
            SuccessResponse response = new SuccessResponse(reader.MessageId);
            response.ReturnParams.Add(new ReturnParam("CommandState", body, "Sage.AOF.CommandState"));
            return response.Xml;
        }

        [CommandState("AddNewRow")]
        private string AddNewRowUpdateUI(IMessageTypeDescriptorReader reader, object argument)
        {
            GridSelectionState state = _gridUtility.CheckState();
            // Add is offered when one row or a single cell is selected, but not for a multi-row
            // selection.
            _addNewRowState.Enabled = (state == GridSelectionState.OneRow || state == GridSelectionState.SingleCell) ? true : false;
            string body = SettingsCoordinator.GenericSerialize(_addNewRowState);
            SuccessResponse response = new SuccessResponse(reader.MessageId);
            response.ReturnParams.Add(new ReturnParam("CommandState", body, "Sage.AOF.CommandState"));
            return response.Xml;
        }
        #endregion Commands

        #region AgentProperties

        [CategoryAttribute("Agent Properties"),
        Description("The name of the grid that will be found in the workingset")]
        public string Grid
        {
            get { return this._gridName; }
            set { _gridName = value; }
        }
        #endregion

        #region Methods

        private void AddMenuItems()
        {
            IGridFacilities gc = (IGridFacilities)this.workingSet.GetValue(string.Format("{0}_GridConfiguration",this.Grid));
            // A fresh MenuItem is built for each selection state, since a WinForms MenuItem can
            // belong to only one menu at a time.
            MenuItem menuItem = new MenuItem(StringTable.GetString("AddNewRow"),
                new System.EventHandler(this.OnAddNewRow), Shortcut.CtrlN);
            gc.AddToMenu(GridSelectionState.OneRow, menuItem, true);
            menuItem = new MenuItem(StringTable.GetString("AddNewRow"),
                new System.EventHandler(this.OnAddNewRow), Shortcut.CtrlN);
            gc.AddToMenu(GridSelectionState.SingleCell, menuItem, true);
            // One selected row shows the singular Delete Row text and several rows show the plural
            // text; both run OnDeleteRows.
            menuItem = new MenuItem(StringTable.GetString("DeleteRow"),
                new System.EventHandler(this.OnDeleteRows), Shortcut.Del);
            gc.AddToMenu(GridSelectionState.OneRow, menuItem, false);
            menuItem = new MenuItem(StringTable.GetString("DeleteRows"),
                new System.EventHandler(this.OnDeleteRows), Shortcut.Del);
            gc.AddToMenu(GridSelectionState.MultipleRows, menuItem, true);
        }
        /// <summary>
        /// True only while OnDeleteRows deletes rows it has already confirmed.
        /// </summary>
        private bool _handlingMenuDelete = false;
        private void Grid_RowsDeleting(object sender, GridRowRangeEventArgs e)
        {
            // Deletes not started from the menu are confirmed here; Yes clears the grid's undo
            // command stack and No cancels the delete.
            if(_handlingMenuDelete == false)
            {
                if(this.ConfirmDelete() == true)
                {
                    _grid.Model.CommandStack.Clear();
                }
                else 
                    e.Cancel = true;
            }
        }
        private bool ConfirmDelete()
        {
            // No is the default button, so pressing Enter does not delete.
            DialogResult result = MessageBox.Show(_grid, StringTable.GetString("ConfirmDeletePrompt"), StringTable.GetString("ConfirmDeleteCaption"), 
                MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);
            // The grid is repainted right after the dialog closes.
            _grid.Invalidate();
            _grid.Refresh();
            return (result == DialogResult.Yes) ? true : false;
        }

        private void OnAddNewRow(object sender, EventArgs e)
        {
            if (_grid == null)
                return;
            // Moves to column 1 of the row at index RowCount, the bottom of the grid, where a new
            // record is entered.
            _grid.CurrentCell.MoveTo(_grid.DataBoundGridModel.RowCount, 1);
        }

        private void OnDeleteRows(object sender, EventArgs e)
        {
            if (_grid == null)
                return;
            ArrayList selectedRows = _gridUtility.GetSelectedRows();
            // A null selection skips both the prompt and the delete.
            if (selectedRows != null && this.ConfirmDelete() == true)
            {
                try
                {
                    _handlingMenuDelete = true;
                    // Deleting from the highest index down keeps lower indexes valid: with rows 2
                    // and 5 selected, 5 goes first, whereas deleting 2 first would shift the old
                    // row 5 to index 4.
                    selectedRows.Sort();
                    for (int i = selectedRows.Count - 1; i > -1; i--)
                    {
                        _grid.DeleteRecordsAtRowIndex((int)selectedRows[i], (int)selectedRows[i]);
                    }
                }
                finally
                {
                    // Cleanup runs even if a delete throws: the flag is reset, the undo stack
                    // cleared and any unfinished grid or model update cancelled, then the
                    // selection is cleared before repainting.
                    _handlingMenuDelete = false;
                    _grid.Model.CommandStack.Clear();
                    if (_grid.Updating)
                    {
                        Trace.WriteLine("Grid was left in an invalid state after a delete.");
                        _grid.CancelUpdate();
                    }
                    if (_grid.Model.Updating)
                    {
                        Trace.WriteLine("Grid Model was left in an invalid state after a delete.");
                        _grid.Model.CancelUpdate();
                    }
                    _grid.Show();
                    _grid.Selections.Clear();
                    _grid.Refresh();
                }
            }
        }
        #endregion

    }
}
