using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Windows.Forms;
using System.Xml;
using Syncfusion.ComponentModel;
using Syncfusion.Windows.Forms.Grid;
using Sage.AOF;
using Sage.Messaging;

namespace Sage.Windows.Forms.AOF
{
	[AgentTargets("IsPerformingUndo", WorkingSetScope.GLOBAL),
		Category("Grid"),Description("Enables and supports undo operations in the grid, this agent will also clear the undo buffer on activation to ensure a clean buffer on start"),
		AgentTargets("GridUndo, GridUndoUpdateUI, GridRedo, GridRedoUpdateUI, PrepareForGridCancel", WorkingSetScope.INSTANCE)]
	public class GridUndoAgent : Agent
	{
        #region Public Structures
		/// <summary>
		/// Command names the host sends to this agent. They match the handler method names and the
		/// INSTANCE targets declared on the class.
		/// </summary>
		public struct Commands
		{
			public const string GridUndo = "GridUndo";
			public const string GridUndoUpdateUI = "GridUndoUpdateUI";
			public const string GridRedo = "GridRedo";
			public const string GridRedoUpdateUI = "GridRedoUpdateUI";

		}
		#endregion

		#region Private fields

		private string _gridName = "Grid";
		private GridDataBoundGrid _grid;
		/// <summary>
		/// Starts true so the first mouse move over the grid clears whatever undo entries piled up
		/// while the grid was being loaded and bound.
		/// </summary>
		private bool _flushBuffer = true;
        private Sage.AOF.CommandState _undoState = new Sage.AOF.CommandState();
        private Sage.AOF.CommandState _redoState = new Sage.AOF.CommandState();
        private IGridFacilities _gridFacilities;
		private bool _enableUndo = true;
		private bool _enableRedo = true;
        /// <summary>
        /// When set, the end of edit mode trims the undo stack back to the entry recorded when
        /// editing began. Escape, the host's PrepareForGridCancel message and a cancelling undo set
        /// it. It is cleared once that edit mode ends and on every key message and cell move.
        /// </summary>
        private bool _undoOnEditModeChange = false;
        /// <summary>
        /// This is the stack that was live when edit mode began: either the open transaction's
        /// stack or the main undo stack. It is null outside edit mode.
        /// </summary>
        private Stack _undoOnCancelStack = null;
        /// <summary>
        /// This is the entry on top of _undoOnCancelStack when edit mode began. It stays null if
        /// that stack was empty.
        /// </summary>
        private object _undoOnCancelStackTop = null;
		
		#endregion

		#region Activate

		protected override void OnActivate()
		{
			try
			{
				// Both lookups must succeed before any handler is attached. A missing or mistyped
				// working-set entry ends up in the catch below.
				_grid = (GridDataBoundGrid) workingSet.GetValue(_gridName);
                _gridFacilities = (IGridFacilities)workingSet.GetValue(String.Format("{0}_GridConfiguration", Grid));

				// The command stack has to be enabled for the grid to record anything. The undo
				// and redo handlers below switch it off briefly and always turn it back on.
				_grid.Model.CommandStack.Enabled = true;
                
				if (EnableUndo) 
                {
					_gridFacilities.AddToMenu(GridSelectionState.All, new MenuItem(StringTable.GetString("Undo"), new EventHandler(OnUndo), Shortcut.CtrlZ), true);
                }

				if (EnableRedo)
                {
					// The last argument is true only when no Undo item was added first, so the
					// Redo item takes the place Undo would otherwise have had.
					_gridFacilities.AddToMenu(GridSelectionState.All, new MenuItem(StringTable.GetString("Redo"), new EventHandler(OnRedo), Shortcut.CtrlY), !EnableUndo);
                }

				_grid.MouseMove += new MouseEventHandler(_grid_MouseMove);
				_grid.CellDoubleClick += new GridCellClickEventHandler(Grid_CellDoubleClick);
                _grid.CurrentCellMoving += new GridCurrentCellMovingEventHandler(Grid_CurrentCellMoving);
                _grid.CellClick += new GridCellClickEventHandler(Grid_CellClick);
				_grid.Model.CommandStackChanged += new EventHandler(Model_CommandStackChanged);
				_grid.KeyDown += new KeyEventHandler(Grid_KeyDown);
                _grid.CurrentCellKeyDown += new KeyEventHandler(Grid_CurrentCellKeyDown);
                _grid.CurrentCellControlKeyMessage += new GridCurrentCellControlKeyMessageEventHandler(Grid_CurrentCellControlKeyMessage);
				_grid.VisibleChanged += new EventHandler(Grid_VisibleChanged);
                _grid.Binder.EditModeChanged += new EventHandler(Binder_EditModeChanged);
                // Escape is left to Grid_CurrentCellKeyDown and Grid_CurrentCellControlKeyMessage,
                // which cancel the edit and trim the undo stack.
                _grid.WantEscapeKey = false;
			}
			catch (Exception ex)
			{
				// Any failure while attaching is reported as an ArgumentException. It carries only
				// the inner message, not the inner exception.
				throw new ArgumentException(String.Format(StringTable.GetString("AgentFailedToInitialize"), "GridUndoAgent", ex.Message));
			}
		}
		#endregion

		#region public properties

		[Category("Agent Properties"), Description("The name of the grid that will be found in the workingset")]
		public string Grid
		{
			get
			{
				return _gridName;
			}
			set
			{
				_gridName = value;
			}
		}

        [Category("Agent Properties"), Description("enable/disable undo functionality")]
		public bool EnableUndo
		{
			get
			{
				return _enableUndo;
			}
			set
			{
				_enableUndo = value;
			}
		}

		[Category("Agent Properties"), Description("enable/disable redo functionality")]
		public bool EnableRedo
		{
			get 
			{
				return _enableRedo;
			}
			set
			{
				_enableRedo = value;
			}
		}

		#endregion

		#region Commands and States

		[CommandIcon("Sage.Windows.Forms.AOF.Undo.ico"), CommandText("&Undo"), CommandShortcut(Shortcut.CtrlZ), CommandToolTip("Undoes the previous action")]
		private void GridUndo(IMessageTypeDescriptorReader reader, object argument)
		{
			OnUndo(argument, new EventArgs());
		}

		[CommandState("GridUndo")]
		private string GridUndoUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			// Redo uses the same reply shape. The button is enabled exactly when the undo stack
			// has at least one entry.
			_undoState.Enabled = (_grid.Model.CommandStack.UndoStack.Count > 0) ? true : false;
			string state = Sage.AOF.SettingsCoordinator.GenericSerialize(_undoState);
			string messageid = reader.MessageId;
			SuccessResponse response = new SuccessResponse(messageid);
			response.ReturnParams.Add(new ReturnParam("CommandState", state, typeof(Sage.AOF.CommandState).FullName));
			return response.Xml;
		}

		[CommandIcon("Sage.Windows.Forms.AOF.Redo.ico"), CommandText("&Redo"), CommandShortcut(Shortcut.CtrlY), CommandToolTip("Redoes the previous action")]
		private void GridRedo(IMessageTypeDescriptorReader reader, object argument)
		{
			OnRedo(argument, new EventArgs());
		}

		[CommandState("GridRedo")]
		private string GridRedoUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			_redoState.Enabled = (_grid.Model.CommandStack.RedoStack.Count > 0) ? true : false;
			string state = Sage.AOF.SettingsCoordinator.GenericSerialize(_redoState);
			string messageid = reader.MessageId;
			SuccessResponse response = new SuccessResponse(messageid);
			response.ReturnParams.Add(new ReturnParam("CommandState", state, typeof(Sage.AOF.CommandState).FullName));
			return response.Xml;
		}
		
		#endregion

		#region message handlers

		/// <summary>This message handler returns true or false based on whether or not the UI is performing an undo operation on
		/// the passed module.</summary>
		/// <param name="reader">Current <see cref="IMessageTypeDescriptorReader"/>.</param>
		/// <param name="argument">Object that the message targets.</param>
		/// <returns>String that contains the xml formatted text of a success response.</returns>
		private string IsPerformingUndo(IMessageTypeDescriptorReader reader, object argument)
		{
			bool isPerforming = false;
            // This is only true while the grid's command stack is in undo mode. When a DataTable
            // is passed, it also has to be the table behind this grid's data source. Any other
            // argument counts as a match.
            if (_grid.Model.CommandStack.Mode == GridCommandMode.UndoState)
            {
                if (argument is System.Data.DataTable)
                {
                    if (_grid.DataSource is System.Data.DataTable)
                    {
                        isPerforming = System.Object.ReferenceEquals(_grid.DataSource, argument);
                    }
                    else if (_grid.DataSource is System.Data.DataView)
                    {
                        isPerforming = System.Object.ReferenceEquals(((DataView)_grid.DataSource).Table, argument);
                    }
                    else if (_grid.DataSource is SortableDataView)
                    {
                        isPerforming = System.Object.ReferenceEquals(((SortableDataView)_grid.DataSource).UnderlyingDataView.Table, argument);
                    }
                    else if (_grid.DataSource is System.Data.DataSet)
                    {
                        // For a DataSet source, any table in the set counts as a match.
                        isPerforming = ((DataSet)_grid.DataSource).Tables.IndexOf((DataTable)argument) >= 0;
                    }
                }
                else
                {
                    isPerforming = true;
                }
            }

			// When no undo is running, the reply is an empty string rather than a false value.
			string xml = "";
			if (isPerforming)
			{
				SuccessResponse msg = new SuccessResponse(reader.MessageId);
				msg.ReturnParams.Add(new ReturnParam("IsPerformingUndo", System.Xml.XmlConvert.ToString(isPerforming), "System.Boolean"));
				xml = msg.Xml;
			}
			return xml;
		}

        // Handles "PrepareForGridCancel" message - notifies agent that it is about to receive a
        // cancel message so that it can unconditionally set it's own undo on cancel flag
        private void PrepareForGridCancel(IMessageTypeDescriptorReader reader, object argument)
        {
            // Only do this if the target is our grid
            if (argument is Syncfusion.Windows.Forms.Grid.GridDataBoundGrid && System.Object.ReferenceEquals(argument, _grid))
            {
                // This is set no matter which key starts the cancel that follows. It is ignored
                // when the message targets some other grid.
                _undoOnEditModeChange = true;
            }
        }
		
		#endregion

		#region handlers

		private void OnUndo(object sender, System.EventArgs e)
		{
			if (EnableUndo) 
			{
                try
                {
                    // An uncommitted edit in the current cell is simply cancelled, and no stack
                    // entry is undone. The flag makes the end of edit mode trim whatever the
                    // cancel pushed.
                    if (_grid.CurrentCell != null && _grid.CurrentCell.IsModified && _grid.CurrentCell.IsEditing)
                    {
                        // We are in the middle of a cancel
                        _undoOnEditModeChange = true;
                        Trace.WriteLine("OnUndo - simple cancel of the current cell modification");
                        try
                        {
                            _grid.CurrentCell.CancelEdit();

                            // GridControlCellModel.CancelRowBinding() is not checking for empty edit stack before calling
                            // grid.Binder.RejectChanges() so we need to be sure that we clear the modified flag if the binder
                            // is not editing
                            if (!_grid.Binder.IsEditing)
                            {
                                // This clears the modified flag only when the binder has left edit
                                // mode.
                                _grid.CurrentCell.IsModified = false;
                            }
                        }
                        finally
                        {
                            _undoOnEditModeChange = false;
                        }
                    }
                    else
                    {
                        if (_grid.Model.CommandStack.UndoStack.Count > 0)
                        {
                            Trace.WriteLine(String.Format("OnUndo rolling-back undo stack- stack size={0}", _grid.Model.CommandStack.UndoStack.Count));
                            
                            // Save state of current cell
                            bool restoreActiveState = false;
                            if (_grid.CurrentCell.IsActive)
                            {
                                restoreActiveState = true;

                                try
                                {
                                    // Recording is switched off so that deactivating and
                                    // re-placing the current cell does not push selection commands
                                    // onto the undo stack.
                                    _grid.Model.CommandStack.Enabled = false;
                                    _grid.CurrentCell.Deactivate(false);
                                    _grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex);
                                }
                                finally
                                {
                                    _grid.Model.CommandStack.Enabled = true;
                                }
                            }

                            // If we would perform a trivial undo command then peform the main undo command before worying about trivial undo
                            // commands (this is the same logic in the grid::Grid_CurrentCellControlKeyMessage method)
                            if (_grid.Model.CommandStack.UndoStack.Count > 0 && CommandIsTrivial(_grid.Model.CommandStack.UndoStack.Peek()))
                            {
                                Trace.WriteLine("Undo-ing a trivial command prior to main undo");
                                try
                                {
                                    _grid.Model.CommandStack.Enabled = false;
                                    _grid.Model.CommandStack.Undo();
                                    if (_grid.CurrentCell.HasCurrentCell)
                                    {
                                        _grid.CurrentCell.Deactivate(false);
                                        _grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex);
                                    }
                                }
                                finally
                                {
                                    _grid.Model.CommandStack.Enabled = true;
                                }
                            }

                            // Now undo the main/non-trivial command
                            if (_grid.Model.CommandStack.UndoStack.Count > 0)
                            {
                                // The stack can be empty again after the trivial undo above, hence
                                // the second count check.
                                _grid.Model.CommandStack.Undo();
                            }

                            // reset the selection in the grid
                            if (_grid.CurrentCell != null)
                            {
                                // A Cancel selection-changed event with an empty range is raised
                                // so listeners drop the selection that the undo left behind.
                                _grid.Model.RaiseSelectionChanged(new GridSelectionChangedEventArgs(GridRangeInfo.Empty, null, GridSelectionReason.Cancel));
                            }

                            // Restore state of current cell
                            if (restoreActiveState)
                            {
                                try
                                {
                                    _grid.Model.CommandStack.Enabled = false;
                                    _grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex);
                                }
                                finally
                                {
                                    _grid.Model.CommandStack.Enabled = true;
                                }
                            }
                        }
                    }

                    _grid.Refresh();

                    // When redo is disabled, anything the undo just moved onto the redo stack is
                    // thrown away.
                    if (!EnableRedo && _grid.Model.CommandStack.RedoStack.Count > 0)
                    {
                        _grid.Model.CommandStack.RedoStack.Clear();
                    }
                }
                finally
                {
                    // There seems to be problems with the grid model entering an transaction state that cannot then be rolled back.  I'm not convinced it's at the undo/redo level
                    // but while sorting problems lets give us a shot at getting out of certain bad states that we may get ourselves into
                    FixupBadGridState();
                }
			}
		}

        // If we got out of sync enough a grid could be in the middle of an updated cell, we will try
        // and commit that change and clear any other pending transactions.
        private void FixupBadGridState()
        {
            try
            {
                if (_grid.Model.CommandStack.InTransaction)
                {
                    // may have nested transactions
                    while (_grid.Model.CommandStack.InTransaction)
                    {
                        // Loops once per nesting level. For example, two open levels take two
                        // commits.
                        _grid.Model.CommandStack.CommitTrans();
                    }

                    // Because we ended in transaction we already can properly rollback some changes so clear any state from the stack and redo stacks
                    _grid.Model.CommandStack.UndoStack.Clear();
                    _grid.Model.CommandStack.RedoStack.Clear();
                }

                // Leave any pending update state of the grid and its model
                if (_grid.Updating)
                {
                    _grid.CancelUpdate();
                }

                if (_grid.Model.Updating)
                {
                    _grid.Model.CancelUpdate();
                }
            }
            catch (Exception)
            {
            }			
        }

		/// <summary>
		/// Redoes leading selection-only commands in RedoState mode, restores the previous mode,
		/// and then redoes one real command. This mirrors the ordering in OnUndo.
		/// </summary>
		private void OnRedo(object sender, System.EventArgs e)
		{
			if (EnableRedo) 
			{
				if (_grid.Model.CommandStack.RedoStack.Count > 0)
				{
					GridCommandMode prevMode = _grid.Model.CommandStack.Mode;
					_grid.Model.CommandStack.Mode = GridCommandMode.RedoState;

					while (_grid.Model.CommandStack.RedoStack.Count > 0 && CommandIsTrivial(_grid.Model.CommandStack.RedoStack.Peek()))
					{
						_grid.Model.CommandStack.Redo();
					}

					_grid.Model.CommandStack.Mode = prevMode;

					if (_grid.Model.CommandStack.RedoStack.Count > 0)
						_grid.Model.CommandStack.Redo();
				}
				_grid.Refresh();
			}
		}

		private void _grid_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (EnableUndo)
			{
				// The menu state is refreshed on every mouse move, because the grid raises no
				// event tied to the count changing.
				if (_grid.Model.CommandStack.UndoStack.Count == 0)
				{
					_gridFacilities.SetEnabledState(StringTable.GetString("Undo"), false, GridSelectionState.All);
				}
				else
				{
					_gridFacilities.SetEnabledState(StringTable.GetString("Undo"), true, GridSelectionState.All);
				}		
			}

			if (EnableRedo)
			{
				if (_grid.Model.CommandStack.RedoStack.Count == 0)
				{
					_gridFacilities.SetEnabledState(StringTable.GetString("Redo"), false, GridSelectionState.All);
				}
				else
				{
					_gridFacilities.SetEnabledState(StringTable.GetString("Redo"), true, GridSelectionState.All);
				}
			}
			
			if (_flushBuffer)
			{
				_flushBuffer = false;
				if (_grid.Model.CommandStack.UndoStack.Count > 0)
				{
					// This runs once per activation; after that _flushBuffer stays false.
					_grid.Model.CommandStack.UndoStack.Clear();
				}
			}
		}

        private void Grid_CellDoubleClick(object sender, GridCellClickEventArgs e)
        {
            if (!e.Cancel)
            {
                // Header clicks start a sort only under the grid's matching SortBehavior.
                // Double-click and single-click are mutually exclusive here.
                if ((e.RowIndex <= _grid.Model.Rows.HeaderCount) && (_grid.SortBehavior == GridSortBehavior.DoubleClick))
                {
                    TrackSortChanges(e);
                }
            }
        }

        /// <summary>
        /// Handles Grid_CellClick event.
        /// </summary>
        /// <param name="sender">Grid that triggered the event.</param>
        /// <param name="e">GridTableCellClickEventArgs.</param>
        private void Grid_CellClick(object sender, GridCellClickEventArgs e)
        {
            if (!e.Cancel)
            {
                //Sorting for single click (RowDividerKeyMessage may trigger a sort if user is resizing column header).
                if ((e.RowIndex <= _grid.Model.Rows.HeaderCount) && (_grid.SortBehavior == GridSortBehavior.SingleClick))
                {
                    TrackSortChanges(e);
                }
            }
        }


		private void Model_CommandStackChanged(object sender, EventArgs e)
		{
			// turn off undo (clear it) if the flag suggests it
			if (!EnableUndo && _grid.Model.CommandStack.UndoStack.Count > 0)
			{
				_grid.Model.CommandStack.UndoStack.Clear();
			}

			RemoveDuplicateChangeCellsCommands();
		}

		/// <summary>
		/// When the output from a ComboBoxCell changes in a grid, for example, SyncFusion will put duplicate
		/// GridChangeCellsCommand's on the undo stack, these duplicate commands would prevent the grid from behaving
		/// properly when two undo-operations would be performed in succession.  This routine structip out those
		/// duplicates.
		/// </summary>
		private void RemoveDuplicateChangeCellsCommands()
		{
			// only interested in main-state undo commands...
			if (_grid.Model.CommandStack.Mode == GridCommandMode.Normal && _grid.Model.CommandStack.UndoStack.Count > 1)
			{
				SyncfusionCommand cmd = (SyncfusionCommand) _grid.Model.CommandStack.UndoStack.Peek();

				// Check for selection change - if we have one on top of the stack then save it off to
				// put it back on the stack afterwards...
				SyncfusionCommand selectCmd = null;
				if (cmd is GridSelectionStateCommand)
				{
					selectCmd = cmd;
					_grid.Model.CommandStack.UndoStack.Pop();
					// The guard above needs more than one entry, so there is still something to
					// peek at after the pop.
					cmd = (SyncfusionCommand) _grid.Model.CommandStack.UndoStack.Peek();
				}

				// Compare the top of the stack with the next bottom command...
				if (cmd is GridChangeCellsCommand)
				{
					string changeDescription = cmd.Description;
					_grid.Model.CommandStack.UndoStack.Pop();
					if (_grid.Model.CommandStack.UndoStack.Count > 0 && (_grid.Model.CommandStack.UndoStack.Peek() is GridChangeCellsCommand))
					{
						//Removing all other duplicate commands
						while (changeDescription.Equals(((SyncfusionCommand) _grid.Model.CommandStack.UndoStack.Peek()).Description))
						{
							cmd = (SyncfusionCommand) _grid.Model.CommandStack.UndoStack.Pop();

							if (_grid.Model.CommandStack.UndoStack.Count <= 0 || !(_grid.Model.CommandStack.UndoStack.Peek() is GridChangeCellsCommand))
								break;
						}						
						//Pushing only the first duplicate command on to the stack
						_grid.Model.CommandStack.UndoStack.Push(cmd);
					}
					else
					{
						// There is no neighbouring change command, so the popped command goes back
						// unchanged.
						_grid.Model.CommandStack.UndoStack.Push(cmd);
					}
				}
				// Push the selection command back on if we popped it off...
				if (selectCmd != null)
				{
					_grid.Model.CommandStack.UndoStack.Push(selectCmd);
				}
			}
		}
        
        private void Grid_KeyDown(object sender, KeyEventArgs e)
		{
			// Keys are only handled while the grid wants keys and no mouse capture is in progress,
			// for example during a column resize.
			if(!e.Handled && _grid.WantKeys && !_grid.Capture)
			{
				// This strips modifier bits from the key code so the switch sees only the base
				// key.
				Keys key = e.KeyCode & Keys.KeyCode;
				bool ctrl = (e.Modifiers & Keys.Control) != 0;
				bool alt = (e.Modifiers & Keys.Alt) != 0;
				bool shift = (e.Modifiers & Keys.Shift) != 0;
				bool handled = false;

				switch (key)
				{
					// Ctrl+R and Ctrl+Y redo and Ctrl+Z undoes. Ctrl+Alt combinations are ignored,
					// so AltGr input is left alone.
					case Keys.R:
					case Keys.Y:
						if(ctrl && !alt)
						{							
							OnRedo(sender, EventArgs.Empty);
							handled = true;
						}
						break;
					case Keys.Z:
						if(ctrl && !alt)
						{							
							OnUndo(sender, EventArgs.Empty);
							handled = true;

						}
						break;
					// Ctrl+Backspace redoes and Alt+Backspace undoes. Any Shift combination is
					// ignored.
					case Keys.Back:
						if(!shift)
						{
							if(ctrl)
							{
								OnRedo(sender, EventArgs.Empty);
								_grid.Focus();
								handled = true;

							}
							else if(alt)
							{
								OnUndo(sender, EventArgs.Empty);
								handled = true;

							}
						}
						break;
				}
				// This resets Handled to false when no shortcut matched.
				e.Handled = handled;
			}
		}

		private void Grid_VisibleChanged(object sender, EventArgs e)
		{
			// This will clear the undo/redo commands when the grid visibility changes
			if (_grid.Model.CommandStack.UndoStack.Count > 0 || _grid.Model.CommandStack.RedoStack.Count > 0)
			{
				// The undo history does not survive hiding or reshowing the grid.
				_grid.Model.CommandStack.Clear();
			}
		}

        /// <summary>
        /// Selection-only commands count as trivial. Undo and redo skip past them so one keystroke
        /// reverses a real change.
        /// </summary>
        private static bool CommandIsTrivial(object cmd)
        {
            return (cmd is GridSelectionStateCommand);
        }

        private void TrackSortChanges(GridCellClickEventArgs e)
        {
            // Nothing is recorded while the stack is replaying undo or redo or is disabled.
            if (_grid.Model.CommandStack.ShouldGenerateUndoInfo)
            {
                // Only clicks on row 0 past the row-header columns are real column-header sort
                // clicks.
                if ((e.ColIndex > _grid.Model.Cols.HeaderCount && e.RowIndex == 0))
                {
                    _grid.Model.CommandStack.Push(new GridDataBoundGridChangeSortCommand(_grid));
                }
            }
        }

        private void Binder_EditModeChanged(object sender, EventArgs e)
        {
            if (sender is GridModelDataBinder)
            {
                GridModelDataBinder binder = (GridModelDataBinder) sender;
                // This snapshot of the live stack and its top lets FixUndoStackForCancel remove
                // exactly what was pushed during this edit.
                if (binder.IsEditing)
                {
                    _undoOnEditModeChange = false;
                    _undoOnCancelStack = null;
                    _undoOnCancelStackTop = null;

                    // Transaction may start when the storage model transitions from read-only (OnStorageBeginEdit)
                    // or in the row binding (OnRowBeginEdit) depending on how the model is configured, I suppose
                    // when the row binding changes to begin editing
                    if (_grid.Model.CommandStack.InTransaction)
                    {
                        // Inside a transaction, the edit's commands go onto the transaction's own
                        // stack, not onto the main undo stack.
                        _undoOnCancelStack = _grid.Model.CommandStack.CurrentTransactionCommand.Stack;
                    }
                    else
                    {
                        _undoOnCancelStack = _grid.Model.CommandStack.UndoStack;
                    }

                    if (_undoOnCancelStack != null && _undoOnCancelStack.Count > 0)
                    {
                        _undoOnCancelStackTop = _undoOnCancelStack.Peek();
                    }
                }
                else
                {
                    // When edit mode stops AND the flag is set we want to make sure we pop off any
                    // cancel effects from the undostack
                    if (_undoOnEditModeChange)
                    {
                        // The saved references are always dropped when edit mode ends, whether or
                        // not a cancel happened.
                        FixUndoStackForCancel();
                    }

                    _undoOnCancelStack = null;
                    _undoOnCancelStackTop = null;
                    _undoOnEditModeChange = false;
                }
            }
        }

        private void Grid_CurrentCellControlKeyMessage(object sender, GridCurrentCellControlKeyMessageEventArgs e)
        {
            // We handle some keys directly (i.e. canceling the grid edit) so we may need to
            // clear this flag based on keys pressed but unfortunately we may send our 
            // cancel message too early so we may need to check for a keypress that isn't handled
            _undoOnEditModeChange = false;

            // The key code is read from the low 16 bits of the message WParam.
            Keys key = (Keys) (e.Msg.WParam.ToInt32() & 0xffff);
            if (key == Keys.Escape && _grid.Binder.IsEditing)
            {
                _undoOnEditModeChange = true;
            }
        }

        private void Grid_CurrentCellMoving(object sender, GridCurrentCellMovingEventArgs e)
        {
            // There are situations where the keyboard state can indicate an escape key is pressed and the message
            // can effect us incorrectly (i.e. in the past messages were posted after the current cell was trying to
            // set it's state for moving) that may cause us to be in cancel mode when we shouldn't be so clear it
            // when the grid is trying to move the cell.

            // This is specifically for situations where the grid is moving the cell backwards and skipping read-only
            // columns.  In these cases the message always comes while the key is depressed and we get the current 
            // call stack trace.  On these stacks we may have also encountered a keypress in the grid but it wasn't
            // handled so they got to us and set a bad flag.
            _undoOnEditModeChange = false;
        }

        /// <summary>
        /// Handles CurrentCellKeyDown event from grid - this handles the case when the grid is
        /// initiating a cancel (i.e. it may not be leaving edit mode if called programmatically).
        /// </summary>
        /// <param name="sender">Grid that triggered the event.</param>
        /// <param name="e">KeyEventArgs.</param>
        private void Grid_CurrentCellKeyDown(object sender, KeyEventArgs e)
        {
            // look for escape when the grid has no capture and the current cell is not editing
            if (!_grid.Capture && e.KeyCode == Keys.Escape && !_grid.CurrentCell.IsEditing)
            {
                // Any pending update is dropped first so that BeginUpdate starts a single,
                // balanced update block. The finally block closes that block.
                _grid.CancelUpdate();
                _grid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate | Syncfusion.Windows.Forms.BeginUpdateOptions.Scroll | Syncfusion.Windows.Forms.BeginUpdateOptions.SynchronizeScrollBars);
                try
                {
                    // This is set before the binder cancels, so the resulting EditModeChanged
                    // trims what the edit pushed.
                    _undoOnEditModeChange = true;

                    //Calling GridModelDataBinder.CancelEdit will rollback uncommitted edit for current row
                    _grid.Binder.CancelEdit();

                    // Clear selections so that we don't have grid.Model.Selections.Raise method to fail...
                    _grid.Selections.Clear();

                    //Deletes the cache and recreates or updates all/selected cells to which the change applies.
                    _grid.Model.ResetVolatileData();

                    //Invalidates the data for the given range so as to redisplay only the changed values.
                    _grid.InvalidateRange(GridRangeInfo.Row(_grid.CurrentCell.RowIndex), GridRangeOptions.MergeCoveredCells);
                    
                    //Check if the cell has drop-down's dropped, then close the drop-down
                    if (_grid.CurrentCell.IsDroppedDown)
                    {
                        // An open drop-down is only closed. Its cell edit is not cancelled on this
                        // key press.
                        _grid.CurrentCell.CloseDropDown(Syncfusion.Windows.Forms.PopupCloseType.Canceled);
                    }
                    else if (_grid.CurrentCell.IsModified)
                    {
                        _grid.CurrentCell.RejectChanges(); //Reject any changes made by the user
                        _grid.CurrentCell.CancelEdit();
                        _grid.CurrentCell.Refresh();
                        _grid.CurrentCell.ScrollInView();
                    }
                    else
                    {
                        _grid.CurrentCell.CancelEdit(); //Cancel edit mode even if there are no modified cells (deactivate instead of exit edit mode)
                    }

                    // Marks the key as handled so the grid's own Escape processing does not run a
                    // second time.
                    e.Handled = true;
                }
                finally
                {
                    _grid.EndUpdate();
                    _grid.Focus();
                    _grid.FixCurrentCellGotFocus();
                }
            }
        }

        /// <summary>
        /// Trims the stack recorded at edit start back to its recorded top. When the stack was
        /// empty at the start, everything in it now came from this edit and is cleared.
        /// </summary>
        private void FixUndoStackForCancel()
        {
            if (_undoOnCancelStack != null && _undoOnCancelStack.Count > 0)
            {
                // See if the binder put an item on the stack (started edit mode while we were still
                // in read-only edit mode - the binder will put a null token on the edit stack when it
                // kicks to read-only mode so that the CancelRowBinding can properly figure out when it's
                // hit the bottom of the stack) - if so we can remove everything on the stack because there
                // is nothing in the stack that depended on leaving read-only mode.
                if (_undoOnCancelStackTop == null)
                {
                    _undoOnCancelStack.Clear();
                }
                else
                {
                    // Otherwise we pop off the top until we reach the element that was there when we
                    // started edit mode
                    while (_undoOnCancelStack.Count > 0 && _undoOnCancelStack.Peek() != null && _undoOnCancelStack.Peek() != _undoOnCancelStackTop)
                    {
                        _undoOnCancelStack.Pop();
                    }
                }
            }

            _undoOnCancelStack = null;
            _undoOnCancelStackTop = null;
            _undoOnEditModeChange = false;
        }
				
		#endregion
    }
}
