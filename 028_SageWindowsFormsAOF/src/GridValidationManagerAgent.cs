#region Using directives
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Threading;
using System.Text;
using System.Windows.Forms;
using System.Reflection;
using Sage.AOF;
using Sage.Messaging;
using Sage.Data.AOF;
using WindowsApiToolkit = Sage.UI.WindowsAPI.Win32Window;
using Sage.UI.WindowsAPI;
using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
#endregion

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for GridValidationManagerAgent.
	/// </summary>
	[CategoryAttribute("Grid")]
	[DescriptionAttribute("Adds validation support to your grid.  Displays a tool tip " + "when invalid data is detected ensuring the user cannot leave that cell until the invalid data is made valid.")]
	[AgentTargets("Formatted", WorkingSetScope.Public),
	 AgentTargets("Warning", WorkingSetScope.Public)]
	public class GridValidationManagerAgent : ValidationManagerBaseAgent, IDisposable
	{
		#region Nested Types

		private enum ErrorState
		{
			LockedDown,
			OneTimeError,
			NoError
		};

		#endregion
		
		#region Members

		private const char ESC = (char)27;
		private const char TAB = (char)9; 

		ErrorState _errorState = ErrorState.NoError;
		private GridDataBoundGrid _grid;
		private string _gridName = "Grid";
		private string _dataTableEventControllerName = "DataTableEventController";
		private int _lastColChange = -1;
		private int _lastRowChange = -1;
		private int _lastColActivated = -1;
		private int _lastRowActivated = -1;
		private int _offendingRow = 0;
		private int _offendingCol = 0;
		private RowColumnException _lastException = null;
		private ClickInvestigator.ClickOrPunchEventHandler _clickOrPunchEventHandler = null;
		private ExceptionCatchedEventHandler _exceptionCatchedEventHandler = null;
		private GridUtility _gridUtility;
		private string _formattedValue = "";
		private bool _handling = false;
		private bool _forceStickMessage = false;
		private bool _initialLock = false;

		#endregion

		#region Operating Support

		protected override void OnActivate()
		{
			// Validation Exceptions push us all the way into the boardroom, where bad things can happen
			// We thus need these ranged agent methods to return from their jobs upon catching exceptions.
			// This event handler on OnActivate will return quickly on an unhandled exception.
			// Additionally, we will handle the exceptions within the event handler, because they are the
			// exact events we want to react to.
			try
			{
				//Store the grid member in our _grid member for quicker access
				_grid = (GridDataBoundGrid)workingSet.GetValue(_gridName);
				
				// Turn on column and row error reporting on DataTableEventController if it exists.
				// ValidationManagerBaseAgent.Warning && ValidationManagerBaseAgent.Formatted don't depend on this
				// action, but some of the error reporting from the Sage.Data.FormattingService can.
				if(workingSet.Contains(_dataTableEventControllerName)) 
				{
					// The controller is looked up only when the working set contains it; without
					// it the agent still runs on the messages it receives itself.
					Sage.Data.AOF.DataTableEventController dtec = (Sage.Data.AOF.DataTableEventController)workingSet.GetValue(_dataTableEventControllerName);
					dtec.MakeColumnErrorsExceptions = true;
					dtec.MakeRowErrorsExceptions = true;
				}
				_grid.Model.RowsRemoved += new GridRangeRemovedEventHandler(Model_RowsRemoved);
				_grid.CurrentCellConfirmChangesFailed += new EventHandler(_grid_CurrentCellConfirmChangesFailed);
				_grid.CurrentCellRejectedChanges += new EventHandler(_grid_CurrentCellRejectedChanges);
				_grid.CurrentCellMoveFailed += new GridCurrentCellMoveFailedEventHandler(_grid_CurrentCellMoveFailed);
				_grid.CurrentCellKeyDown += new KeyEventHandler(_grid_CurrentCellKeyDown);
				_grid.CurrentCellKeyPress += new KeyPressEventHandler(_grid_CurrentCellKeyPress);
				_grid.CurrentCellChanged += new EventHandler(_grid_CurrentCellChanged);
				_grid.VerticalScroll += new ScrollEventHandler(_grid_Scrolling);
				_grid.HorizontalScroll += new ScrollEventHandler(_grid_Scrolling);
				if (_grid.TopLevelControl != null)
				{
					_grid.TopLevelControl.LocationChanged += new EventHandler(TopLevelControl_LocationChanged);
				}
				_grid.CurrentCellValidating += new CancelEventHandler(_grid_CurrentCellValidating);
				_grid.Validating += new CancelEventHandler(_grid_Validating);
				_grid.ValidateFailed += new GridValidateFailedEventHandler(_grid_ValidateFailed);
				// Limits ClickInvestigator to this grid's window handle, so the handle must
				// already exist at this point.
				clickInvestigator.WindowFilter = _grid.Handle;
				clickInvestigator.ResumeOnError +=new ClickInvestigator.ResumeOnErrorEventHandler(clickInvestigator_ResumeOnError);
				clickInvestigator.ResumeNormalKeyProcessing +=new ClickInvestigator.ResumeOnErrorEventHandler(clickInvestigator_ResumeNormalKeyProcessing);
				_grid.DataBoundGridModel.SaveCellInfo += new GridSaveCellInfoEventHandler(DataBoundGridModel_SaveCellInfo);
				_grid.CurrentCellMoving +=new GridCurrentCellMovingEventHandler(_grid_CurrentCellMoving);
				_grid.CurrentCellMoved +=new GridCurrentCellMovedEventHandler(_grid_CurrentCellMoved);
				_grid.CurrentCellActivated +=new EventHandler(_grid_CurrentCellActivated);
				_clickOrPunchEventHandler = new ClickInvestigator.ClickOrPunchEventHandler(clickInvestigator_ClickOrPunch);
				clickInvestigator.ClickOrPunch += _clickOrPunchEventHandler;
				clickInvestigator.MouseClickEaten +=new ClickInvestigator.MouseEatenEventHandler(clickInvestigator_MouseClickEaten);
				_exceptionCatchedEventHandler = new ExceptionCatchedEventHandler( ExceptionManager_ExceptionCatched );
				ExceptionManager.ExceptionCatched += _exceptionCatchedEventHandler;
				InitApplicationFilters();
			}
			catch(Exception e)
			{
				// Any setup failure, including a missing grid in the working set, is reported as
				// an ArgumentException carrying the original message.
				throw new ArgumentException(
					String.Format("GridValidationManagerAgent: Error during initialization: {0}",
														 e.Message));
			}
		}

		#endregion

		#region Agent Properties

		[CategoryAttribute("Agent Properties")]
		[DescriptionAttribute("The name of the grid that will be found in the workingset")]
		public string Grid
		{
			get { return _gridName; }
			set { _gridName = value; }
		}
		
		[CategoryAttribute("Agent Properties")]
		[DescriptionAttribute("The workingset name of the Data Table Event Controller")]
		public string DataTableEventController
		{
			get { return _dataTableEventControllerName; }
			set { _dataTableEventControllerName = value; }
		}
		#endregion

		#region HelperMethods

		private void FocusOnOffendingCell()
		{
			_grid.CurrentCell.SetCurrentCellNoActivate(_offendingRow, _offendingCol);
			_grid.CurrentCell.ScrollInView();
			_grid.CurrentCell.Activate(_offendingRow, _offendingCol);
		}

		/// <summary>
		/// Maps a grid row to where the exception's DataRow now sits, since sorting can move the
		/// row away from the list position the exception recorded. On a null exception, or on any
		/// failure, the row is returned unchanged.
		/// </summary>
		private int AdjustRowForSort(int rowIndex, RowColumnException exception)
		{
			if (exception == null)
			{
				return rowIndex;
			}

			try
			{
				// calculate row based on binder index
				int recn = _grid.Binder.RowIndexToPosition(rowIndex);

				// get the current currency manager
				CurrencyManager cm = (CurrencyManager) _grid.BindingContext[_grid.DataSource, _grid.DataMember];

				// Check if the row the exception applies to is still in the same location
				DataRow errorRow = exception.Row;

				// Fast path: the row at the recorded list position is still the one in error, so
				// no search is needed.
				if (errorRow == ((DataRowView) cm.List[exception.RowInError]).Row)
					return rowIndex;

				// Either an incorrectly built exception, or a sort invalidates the row assumption
				// do the brute force search
				recn = 0;
				// If the row is not found, recn ends equal to the list count and the resulting
				// index is one past the last data row.
				foreach (DataRowView row in cm.List)
				{
					if (row.Row == errorRow)
						break;

					recn++;
				}

				// translate back to index
				return _grid.Binder.PositionToRowIndex(recn);
			}
			catch
			{
				// This can fail because the exception is being thrown during a cell
				// move before the MovePosition call, which can cause us to go accessing
				// data we are not ready for yet.
				return rowIndex;
			}
		}

		private void ClearFormattedState()
		{
			_formattedValue = "";
		}

		/// <summary>
		/// Resolves the offending cell from the best available source, in order: the last edited
		/// cell, then the grid's current cell, then the last activated cell. A value of -1 means
		/// unknown at each step.
		/// </summary>
		private void SetupRowColumnState()
		{
			// If we are having a newRowAdded error, we also need to have also changed columns
			if(_lastException != null && _lastException.Action == DataRowAction.Add)
			{
				// A row-add failure is pinned to column 1.
				_lastColChange = 1;  //if there was an exception, then we had to alter a column in the first column of the grid.
			}

			// _lastRowChange is the owner of the current cell move.  If we did not force or cause it
			// it must be a valid as the current cell thinks it is
			if (_lastRowChange == -1 &&_grid.CurrentCell.RowIndex != -1)
			{
				_lastRowChange = _grid.CurrentCell.RowIndex;
			}
			if (_lastColChange == -1 && _grid.CurrentCell.ColIndex != -1)
			{
				_lastColChange = _grid.CurrentCell.ColIndex;
			}

			if (_lastRowChange == -1 && _lastRowActivated != -1)
			{
				_lastRowChange = _lastRowActivated;
			}
			if (_lastColChange == -1 && _lastColActivated != -1)
			{
				_lastColChange = _lastColActivated;
			}
			
			_offendingRow = _lastRowChange;
			_offendingCol = _lastColChange;
		}

		private void HandleValidation()
		{
			// Reentrancy guard: the focus, edit and refresh calls below can raise grid events that
			// lead back here. The finally block always resets the flag, including on the early
			// return.
			if (_handling == true)
			{
				return;
			}
			try
			{
				_handling = true;
				_grid.Focus();
				HideHoverTip();
				bool lockCell = false;
				// Offending row and column must be settled before the exception is examined,
				// because SetupOffendingCell compares against them and only marks the cell for
				// locking when they differ.
				SetupRowColumnState();
				ClearFormattedState();

				string message = "";
				// Without an error message there is nothing to show, so no tip, lock or refocus
				// happens.
				if (InitializeForValidation(ref message) == false)
				{
					return;
				}

				RowColumnException exceptionData = _lastException;
				hoverTip.IconType = TranslateToIconType(RowColumnException.MessageType.None);
				
				// Row 0 is excluded and rows above RowCount are skipped, so the tip is only placed
				// on a cell that exists in the model.
				if (_offendingRow > 0 && _offendingCol >= 0 && _offendingRow <= _grid.Model.RowCount)
				{
					if (exceptionData != null)
					{
						hoverTip.IconType = TranslateToIconType(exceptionData.TypeOfMessage);
						lockCell = SetupOffendingCell(exceptionData);
					}
					if (lockCell)
					{
						if (_grid.CurrentCell.IsEditing)
						{
							try
							{
								_grid.CurrentCell.EndEdit();
							}
							catch
							{
								// No big deal.  If we reach here, we are attempting to EndEdits
								// on a cell that had its error state set, but which does not really
								// involve an Edit.  This will prove to be harmless. 
							}
						}
						// For a cell that must be locked, the current editor is ended, deactivated
						// and its hosted control hidden before focus moves, so no stale editor is
						// left visible on the old cell.
						_grid.CurrentCell.Deactivate(true);
						if (_grid.CurrentCell.Renderer != null)
						{
							if (_grid.CurrentCell.Renderer.Control != null)
							{
								_grid.CurrentCell.Renderer.Control.Hide();
							}
						}
						_grid.CurrentCell.ResetCurrentCellWithoutDeactivate();
					}
					FocusOnOffendingCell();
					// The exceptionData says you should discontinue further actions until the exception is resolved.
					if (exceptionData.TypeOfMessage != RowColumnException.MessageType.Warning)
					{
						_errorState = ErrorState.LockedDown;
						// _initialLock lets the first button-up after locking be swallowed in
						// clickInvestigator_MouseClickEaten.
						_initialLock = true;
						clickInvestigator.StopMouseClicks(_grid.Handle);
					}
					else
					{
						_errorState = ErrorState.OneTimeError;
					}
					try
					{
						_grid.CurrentCell.BeginEdit();
					}
					catch
					{
						// We are being too aggressive on making a cell look like its having an error without it
						// really having one.  This should be resolved by insuring the cell looks the most error 
						// state it can until an error is really acknowledged.
					}
					if (lockCell)
					{
						try
						{
							// The renderer is pointed at the current cell and given its text so
							// the edit control shows the stored value when it takes focus.
							GridCellRendererBase cr = _grid.GetCellRenderer(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex);
							cr.RowIndex      = _grid.CurrentCell.RowIndex;
							cr.ColIndex      = _grid.CurrentCell.ColIndex;
							cr.ControlText   = _grid[_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex].Text;
							if (cr.SupportsFocusControl && cr.Control != null)
							{
								cr.Control.Focus();
								_grid.CurrentCell.HasControlFocus = true;
							}
						}
						catch
						{
							// We tried, but an error will be thrown in the Sage.Developer.Data interface 
							// if there is no data, we think adding to the datatable will
							// eventually fix this problem 
						}
					}

					// We are going to display the tooltip anchored to the left of the offending cell.
					Rectangle cellSize = _grid.GetCellRenderer(_offendingRow, _offendingCol).GetCellClientRectangle(_offendingRow, _offendingCol, _grid.Model[_offendingRow, _offendingCol], true);
					cellSize = _grid.RectangleToScreen(cellSize);

					DisplayTip(cellSize, hoverTip.IconType, message, (int)_grid.Handle);
					// The tip stays up through key presses until ClickInvestigator raises
					// ResumeNormalKeyProcessing.
					_forceStickMessage = true;

					// This ensures we subscribe to which events we have actually utilized at this point
					WindowsApiToolkit win32Win = new WindowsApiToolkit(_grid.Handle);
					win32Win.PostMessage(1057, 0, 0);
				}
				_grid.Refresh();
				// Clear existing error information, so that GridCell.HasValidationError will not be
				// flipped to true each time a force refresh is done.
				_grid.CurrentCell.ErrorMessage = "";
			}
			finally
			{
				_handling = false;
			}
		}

		/// <summary>
		/// Moves the offending cell to the location named by the exception and returns true only if
		/// that changed the row or column. Grid exceptions carry grid indexes directly; other
		/// exceptions carry a column name and a data-list position, which have to be translated.
		/// </summary>
		private bool SetupOffendingCell(RowColumnException exceptionData)
		{
            bool lockCell = false;
			if (exceptionData is GridRowColumnException)
			{
				GridRowColumnException GridException = exceptionData as GridRowColumnException;
				if (_offendingCol != GridException.ColIndex)
				{
					_offendingCol = GridException.ColIndex;
					_lastColChange = _offendingCol;
					lockCell = true;
				}
				if (_offendingRow != GridException.RowIndex)
				{
					_offendingRow = GridException.RowIndex;
					_lastRowChange = _offendingRow;
					lockCell = true;
				}
			}
			else
			{
				string columnName = exceptionData.BadColumnName;
				if (columnName.Length > 0 && 
					_offendingCol != _grid.DataBoundGridModel.NameToColIndex(columnName))
				{
					_offendingCol = _grid.DataBoundGridModel.NameToColIndex(columnName);
					_lastColChange = _offendingCol;
					lockCell = true;
				}
				// Translate row mapping back to grid during a sort
				if (exceptionData.RowInError >= 0 && _offendingRow != _grid.Binder.PositionToRowIndex(exceptionData.RowInError))
				{
					_offendingRow = _grid.Binder.PositionToRowIndex(exceptionData.RowInError);
					_offendingRow = AdjustRowForSort(_offendingRow, exceptionData);
					_lastRowChange = _offendingRow;
					lockCell = true;
				}
			}
			return lockCell;
		}

		/// <summary>
		/// Collects the message to show, preferring the cell's own error message over the stored
		/// exception's. A bare message with no exception gets a RowColumnException built around it
		/// so later code always has one to work with. Returns false when no message was found; the
		/// display hint is still appended to the message in that case.
		/// </summary>
		private bool InitializeForValidation(ref string message)
		{
			bool returnVal = true;
			message = _grid.CurrentCell.ErrorMessage;
			if (message.Length == 0 && _lastException != null)
			{
				message = _lastException.Message;
			}
			if (_grid.CurrentCell.Exception != null && _grid.CurrentCell.Exception is RowColumnException)
			{
				if (_lastException == null)
				{
					_lastException = (RowColumnException)_grid.CurrentCell.Exception;
					if (message.Length == 0 && _lastException != null)
					{
						message = _lastException.Message;
					}
				}
				((RowColumnException)_grid.CurrentCell.Exception).ClearRowErrors();
			}
			else if (_lastException == null && message.Length > 0)
			{
				_lastException = new RowColumnException(null, "", message, DataRowAction.Nothing);
			}
			if (message.Length == 0)
			{
				returnVal = false;
			}
			if (_lastException != null)
			{
				message = AddDisplayHint(_lastException, message);
			}
			return returnVal;
		}

		private static string AddDisplayHint(RowColumnException exception, string message)
		{
			if (exception != null)
			{
				// The hint is looked up by the name of the DisplayHint value; a null or empty
				// string adds nothing. A found hint is put on its own line below the message.
				string hintString = StringTable.GetString(exception.DisplayHint.ToString());
				if (hintString != null && hintString.Length > 0)
				{
					message = String.Format("{0}\n{1}", message, hintString);
				}
			}
			return message;
		}

		private static Interop.HoverTool.ICON_TYPE TranslateToIconType(RowColumnException.MessageType type)
		{
			Interop.HoverTool.ICON_TYPE iconType = Interop.HoverTool.ICON_TYPE.STANDARD;
			switch (type)
			{
				case RowColumnException.MessageType.Error:
					iconType = Interop.HoverTool.ICON_TYPE.HOME_ROOM;
					break;
				case RowColumnException.MessageType.Save:
					iconType = Interop.HoverTool.ICON_TYPE.PRINCIPALS_OFFICE;
					break;
				default:
				case RowColumnException.MessageType.None:
					iconType = Interop.HoverTool.ICON_TYPE.STANDARD;
					break;
			}
			return iconType;
		}

		/// <summary>
		/// Calls the grid's non-public RaiseValidate by reflection so validation runs now instead
		/// of on the grid's usual schedule. A failed result is turned into a
		/// GridValidationException carrying the cell's message. If the method cannot be found,
		/// nothing happens.
		/// </summary>
		private void AccelerateValidationAndReportError()
		{
			if (_grid != null && _grid.CurrentCell != null && _grid.CurrentCell.Renderer != null)
			{
				Type type = typeof(GridCellRendererBase);
				MethodInfo raiseValidateMethod = type.GetMethod("RaiseValidate", BindingFlags.NonPublic | BindingFlags.Instance);
				if (raiseValidateMethod != null)
				{
					if (!(bool)raiseValidateMethod.Invoke(_grid.CurrentCell.Renderer, null))
					{
						throw new GridValidationException(_grid.CurrentCell.ErrorMessage);
					}
				}
			}
		}

		/// <summary>
		/// A lock also stopped mouse clicks, so clearing it hands IntPtr.Zero to StopMouseClicks; a
		/// one-time error only drops its state. When there is no error, nothing is changed.
		/// </summary>
		private void ClearErrorState()
		{
			if (_errorState == ErrorState.LockedDown)
			{
				_errorState = ErrorState.NoError;
				_lastException = null;
				_grid.CurrentCell.Exception = null;
				clickInvestigator.StopMouseClicks(IntPtr.Zero);
			}
			else if (_errorState == ErrorState.OneTimeError)
			{
				_errorState = ErrorState.NoError;
				_lastException = null;
				_grid.CurrentCell.Exception = null;
			}
		}

		/// <summary>
		/// True for a non-standard icon when the grid is not locked down; such a tip is hidden on
		/// the next key press even when messages are sticky.
		/// </summary>
		private bool SoftWarning()
		{
			return (_errorState != ErrorState.LockedDown && hoverTip.IconType != Interop.HoverTool.ICON_TYPE.STANDARD);
		}
		
		/// <summary>
		/// Created on first use, because the grid is not known until OnActivate.
		/// </summary>
		private GridUtility GridUtility
		{
			get
			{
				if (_gridUtility == null)
				{
					_gridUtility = new GridUtility();
					_gridUtility.Grid = _grid;
					_gridUtility.RebuildColumnNameHash();
				}
				return _gridUtility;
			}
		}
		
		private bool IsMessageSticky
		{
			get { return StickMessages || _forceStickMessage; }
		}

		#endregion

		#region MessageHandlingCallbacks

		public void Warning(IMessageTypeDescriptorReader reader, object args)
		{
			HideHoverTip();
			RowColumnException exceptionData = (RowColumnException)args;
			hoverTip.IconType = TranslateToIconType(exceptionData.TypeOfMessage);
			
			SetupOffendingCell(exceptionData);

			// We are going to display the tooltip anchored to the left of the offending cell.
			Rectangle cellSize = _grid.GetCellRenderer(_offendingRow, _offendingCol).GetCellClientRectangle(_offendingRow, _offendingCol, _grid.Model[_offendingRow, _offendingCol], true);
			cellSize = _grid.RectangleToScreen(cellSize);

			string message = exceptionData.Message;
			string hintString = StringTable.GetString(exceptionData.DisplayHint.ToString());
			if (hintString != null && hintString.Length > 0)
			{
				message += String.Format("\n{0}", hintString);
			}
			DisplayTip(cellSize, hoverTip.IconType, message, (int)_grid.Handle);
		}

		public void Formatted(IMessageTypeDescriptorReader reader, object args)
		{
			if (_grid.CurrentCell.ColIndex < 0)
			{
				// We don't get a change for the column if it is a NewRow,
				// so we are just going to absorb this event. If we don't bypass this change
				// We will end up with a nil display portion of the grid.
				return;
			}

			if (_grid.DataSource == null)
			{
				// This can happen on startup during initialization
				return;
			}

			System.Data.DataColumnChangeEventArgs eventArgs = (System.Data.DataColumnChangeEventArgs)args;

			// The proposed formatted value is kept only when the changed data column is the one
			// bound to the current grid column; SaveCellInfo writes it back later.
			if (_grid.GridBoundColumns[_grid.Binder.ColIndexToField(_grid.CurrentCell.ColIndex)].MappingName == eventArgs.Column.ColumnName)
			{
				_formattedValue = eventArgs.ProposedValue.ToString();
			}

		}

		#endregion

		#region syncfusion grid generated events

		private void _grid_CurrentCellConfirmChangesFailed(object sender, EventArgs e)
		{
			HandleValidation();
		}

		private void ExceptionManager_ExceptionCatched(object sender, ExceptionCatchedEventArgs e)
		{
			// Handles only exceptions raised by this grid, its model or a control that GridUtility
			// treats as related; all others pass through untouched.
			if (sender == _grid ||
				(sender is GridModel && _grid.Model == sender) ||
				(sender is Control && GridUtility.IsRelatedControl((Control)sender)))
			{
				// What we get here is a weaker RowColumnException.  Strongify it.
				if (e.Exception is RowColumnException)
				{
					_lastException = (RowColumnException)e.Exception;
				}
				EventArgs eventArgs = new EventArgs();
				_grid_CurrentCellConfirmChangesFailed(sender, eventArgs);
				// We used to reset the ErrorMessage as we would catch the exceptions here, but
				// this means that we would lose messages like those thrown by the validation engine
				// providing error feedback to the user that real validation errors exist.
				_grid.CurrentCell.ErrorMessage = "";
				if (e.Exception is GridValidationException)
				{
					// Validation exceptions are rethrown after the tip is shown, so the failing
					// validation still stops the action that raised it.
					throw e.Exception;
				}
			}
		}

		private void _grid_CurrentCellRejectedChanges(object sender, EventArgs e)
		{
			if (_lastException != null)
			{
				_lastException.ClearRowErrors();
				_lastException = null;
			}
			HideHoverTip();
			ClearErrorState();
		}

		private void _grid_CurrentCellMoveFailed(object sender, GridCurrentCellMoveFailedEventArgs e)
		{
			_grid_CurrentCellConfirmChangesFailed(sender, e);
			_grid.CurrentCell.ErrorMessage = "";
		}

		private void _grid_CurrentCellKeyDown(object sender, KeyEventArgs e)
		{
			if (IsMessageSticky == false)
			{
				_grid.CurrentCell.Exception = null;
				HideHoverTip();
			}
			if ((char)e.KeyCode == ESC)
			{
				// While locked down on a new row, Escape abandons the pending add as well as
				// clearing the error state.
				if (_grid.Binder.IsAddNew && _errorState == ErrorState.LockedDown)
				{
					_grid.Binder.CancelEdit();
				}
				ClearErrorState();
				HideHoverTip();
			}
		}

		private void _grid_CurrentCellKeyPress(object sender, KeyPressEventArgs e)
		{
			switch (_errorState)
			{
				case ErrorState.LockedDown:
					// Tab is swallowed while locked down so it cannot move the user out of the
					// offending cell.
					if (e.KeyChar == TAB)
					{
						e.Handled = true;
					}
					if (_grid.CurrentCell.IsVisible == false)
					{
						FocusOnOffendingCell();
					}
					break;
				case ErrorState.OneTimeError:
					if (_grid.CurrentCell.IsVisible == false)
					{
						FocusOnOffendingCell();
					}
					break;
				default:
					break;
			}
			if (IsMessageSticky == false || SoftWarning())
			{
				HideHoverTip();
			}
		}

		private void _grid_CurrentCellChanged(object sender, EventArgs e)
		{
			ClearErrorState();
		}
		
		private void TopLevelControl_LocationChanged(object sender, EventArgs e)
		{
		  this.HideHoverTip();
		}

		private void Model_RowsRemoved(object sender, GridRangeRemovedEventArgs e)
		{
			// This is subtle, but if we remove a row of our newRow error on insert, we force the cell we
			// failed on to move to the previous row, for warning purposes.  In the case where we that error
			// at our exact bounds, we can remove the last row, and end up with an addressing error.  So handle
			// that by never allowed the gridRowColumn object to have an invalid address.
			if (_grid.CurrentCell.RowIndex == -1)
			{
				// After a row is removed the current cell can be left with no row. It is put back
				// on the offending cell and stepped up until the row is inside RowCount - 1, so it
				// never points past the last row.
				_grid.CurrentCell.SetCurrentCellNoActivate(_offendingRow, _offendingCol);
				while (_grid.CurrentCell.RowIndex > _grid.Model.RowCount - 1)
				{
					_grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex - 1, _offendingCol);
				}
			}
		}


		private void _grid_ValidateFailed(object sender, GridValidateFailedEventArgs e)
		{
			// We already have messaging, and the syncfusion catch-all was just confusing everyone.
			e.Handled = true;
		}

		#region We don't like Cell Validation

		private void _grid_CurrentCellValidating(object sender, CancelEventArgs e)
		{
			_lastColChange = _grid.CurrentCell.ColIndex;
			_lastRowChange = _grid.CurrentCell.RowIndex;
			AccelerateValidationAndReportError();
		}
		#endregion

		private void _grid_Validating(object sender, CancelEventArgs e)
		{
			HideHoverTip();
			if (clickInvestigator.IsCancelableMessage == true)
			{
				// We do not know what has changed dramatically enough that we have been totally validated,
				// but the gridform.CanClose function has just told us we are not out of the woods, so send
				// a cancel, and clear all state that has forced us here.
				e.Cancel = false;
				// Escape is sent to the grid as a key down and key up so its own cancel handling
				// runs after the changes are rejected.
				if (_grid.CurrentCell.Exception != null || _lastException != null)
				{
					_grid.CurrentCell.ErrorMessage = "";
					_grid.CurrentCell.Exception = null;

					_grid.CurrentCell.RejectChanges();
					SendMessage(_grid.Handle, WM_KEYDOWN, (IntPtr)ESC, IntPtr.Zero);
					SendMessage(_grid.Handle, WM_KEYUP, (IntPtr)ESC, IntPtr.Zero);
				}
			}
			// Normal validation takes place, cancel is false and the control loses focus
		}

		#endregion


		#region application event generated messages

		// The singlemost dangerous trick I have found is to try and perform any operation within the grid
		// that would result in a new notification of change, from an event that is itself currently a notification
		// of change.  This just sets us up for invalid stack nesting. Beware.
		
		protected sealed override void Application_ThreadException(System.Object sender, ThreadExceptionEventArgs e)
		{
			// In a nutshell, the point of this function is to monitor cell validation exceptions, and generate
			// validation tags when cells are added to regular forms (aka forms driven on a
			// keypress instead of a forced validation).  There are a number of clauses to the 
			// following statements; the reason we use App_Thread_Exception is that it is the 
			// only event poker that breaks on the reported error, and doesn't generate tons of
			// false data when we just want to trap an error. Unfortunately, it is also the only
			// place we can get these events centrally where we can start to move without warning
			// the user.  This sucks, as we want the effect of pausing the errant thread until the
			// user is satisfied with his data entry.  
			Control control = null;
			// ActiveForm is null when no form of this application has focus, so control stays null
			// and GridInActiveChain returns false for it.
			if (Form.ActiveForm != null)
			{
				control = Form.ActiveForm.ActiveControl;
			}
			// The exception is claimed only when focus is somewhere inside this grid; exceptions
			// raised while other controls are active are left alone.
			if (GridInActiveChain(control) || _grid.IsActiveControl)
			{
				// This means there is an error in a control on the grid, so gridify the validation state.
				if (e.Exception != null && e.Exception is RowColumnException)
				{
					_lastException = (RowColumnException)e.Exception;
					// And, because is a control validation exception, we have to kill the current transaction.
					if (_grid.Model.CommandStack.InTransaction)
					{
						// The pending grid transaction is committed before the current cell is
						// repositioned, so the cell is not moved while the command stack is still
						// open.
						_grid.Model.CommandStack.CommitTrans();
					}
					// The cell is repositioned only when both row and column were recorded; -1
					// means no edit position has been captured yet.
					if (_lastColChange != -1 && _lastRowChange != -1)
					{
						_grid.CurrentCell.SetCurrentCellNoActivate(_lastRowChange, _lastColChange);
						_grid.CurrentCell.ScrollInView(); 
					}
					// There has to be a better way to do this, but all the constants we would get from sending 
					// asynchronous messages are allready 'taken' by windows. This is the best,
					// which is odd. You would think something like this would be more popular.
					_grid.CurrentCell.ErrorMessage = e.Exception.Message;
					// Storing both the message and the exception on the current cell lets
					// InitializeForValidation pick them up later, when the deferred handling runs.
					_grid.CurrentCell.Exception = e.Exception;
		
					// So we get here with a control validation error
					// (when we have a newrow error, our betters want to cancel cellmoves).  We do 
					// want to get the visual feedback of HandleValidation, and have the cell move occur, 
					// so we have to defer the HandleValidation call.  It 
					// all funnels back to this message, so I have armored it with guard blocks where
					// I know we are a reader, not a writer in the event/message chain.
					WindowsApiToolkit win32Win = new WindowsApiToolkit(_grid.Handle);
					// HandleValidation is not called here; it is deferred through a message posted
					// to the grid window, so the cell move can finish first and the grid is not
					// written to from inside its own change notification.
					win32Win.PostMessage(1056, 0, 0);
				}
			}
		}
		#endregion

		#region ClickInvestigator generated messages
		private void clickInvestigator_ResumeOnError(object sender, System.EventArgs e)
		{
			HandleValidation();
		}

		private void clickInvestigator_ResumeNormalKeyProcessing(object sender, System.EventArgs e)
		{
			_forceStickMessage = false;
		}

		#endregion

		#region Deferred Data Model events
		private void DataBoundGridModel_SaveCellInfo(object sender, GridSaveCellInfoEventArgs e)
		{
			_lastColChange = e.ColIndex;
			_lastRowChange = e.RowIndex;

			// We are pressing exceptions into the workingset, so we are using the
			// GridProcessKeys_OnStart events to always update the grid on a value change
			// We are going to do this via a deferred expression, because we don't want to be
			// writing to the syncfusion grid during a validation handling method, lest we confuse
			// the syncfusion notification mechanisms.  This is in the case the model is telling us it wants
			// to commit a value, but because of the structure of our data, the writeback is the same as the
			// original value, so we get gunked into an event storm, which brick walls us with deferred 
			// transaction handling:  Basically, the 4 conditionals are aimed at converting a no value action
			// into a something value by only changing the value in the first place where is starts to resemble what
			// we expect.

			if (_grid[_lastRowChange, _lastColChange].Text != _formattedValue)
			{
				if (_formattedValue.Length > 0)
				{
					// Set the _formattedValue before we call the 
					// Editor set value thing, what ever it is.
					// This ensures we won't try and rebind a whole mess of cells.
					string setValue = _formattedValue;
					ClearFormattedState();
					if (_grid.Model.CommandStack.Mode != GridCommandMode.Undo)
					{
						// Create an Undo/Redo events event though we are not changing a what the user first entered.
						bool isOn = _grid.Model.CommandStack.Enabled;
						_grid.Model.CommandStack.Enabled = false; //this must be turned off to allow the setValue of the grid.
						_grid[e.RowIndex, e.ColIndex].Text = setValue;
						_grid.Model.CommandStack.Enabled = isOn;
					}
				}
			}
			// Always cleared, so a formatted value never carries over to a later save.
			ClearFormattedState();
		}
		#endregion
	
		#region Grid position cached state
		private void _grid_CurrentCellMoved(object sender, GridCurrentCellMovedEventArgs e)
		{
			if (_grid.CurrentCell.ColIndex != -1)
			{
				_lastColActivated = _grid.CurrentCell.ColIndex;
			}
			if (_grid.CurrentCell.RowIndex != -1)
			{
				_lastRowActivated = _grid.CurrentCell.RowIndex;
			}
			ClearFormattedState();
		}

		#endregion

		#region grid freeze statements
		private void _grid_CurrentCellMoving(object sender, GridCurrentCellMovingEventArgs e)
		{
			// If we are in error state, the user has tried to move from the grid to a new cell.  Deny this, if we
			// are in LockedDown exceptions state.
			if (_errorState == ErrorState.LockedDown)
			{
				e.Cancel = true;
				// Throwing the stored exception, besides setting Cancel, makes the move fail
				// loudly so the grid keeps the user in the offending cell; while locked down,
				// every attempt to leave takes this path until the error state is cleared.
				throw _lastException;
			}
			else if (_errorState == ErrorState.OneTimeError)
			{
				ClearErrorState();
			}
		}

		#endregion

		#region tool tip misc

		private void _grid_Scrolling(object sender, ScrollEventArgs e)
		{
			HideHoverTip();
		}

		private void _grid_CurrentCellActivated(object sender, EventArgs e)
		{
			// This is necessary for soft warnings.  If a soft warning moves the cell focus,
			// the cell this defaults to is not always the editor, and we just want to flush it
			// on cell currency change anyway
			if (_grid.CurrentCell.RowIndex != _offendingRow || _grid.CurrentCell.ColIndex != _offendingCol)
			{
				if (hoverTip.IconType == Interop.HoverTool.ICON_TYPE.STANDARD)
				{
					HideHoverTip();
				}
				// This also wipes our the state of warning errors.
				_grid.CurrentCell.Exception = null;
				_lastException = null;
			}
		}
		#endregion

		#region ClickInvestigator generated messages
		private void clickInvestigator_ClickOrPunch(object sender, EventArgs e)
		{ 
			// Sometimes, we reject changes from a dialog, and expect to see the following behavior:
			// If we still have a validation exception state (_currentCell.Exception != null), then
			// handle validation normally.  If there is no validation problem
			// (_currentCell.Exception == null) roll state back.  The reason we need this is
			// because (from a false start tutorial), if we are on a phone type, and right click
			// in a read only column, we get a text type validation error.  However, when we then 
			// try to roll back the end of transaction activity via any of the AOF or BOF RejectChanges
			// methods, we get incomplete or confusing results

			if (_lastException != null && _lastException.Action == DataRowAction.Add)
			{
				if (_grid.CurrentCell.Renderer != null)
				{
					// This method will result in a vicious ping-pong between appthread, and the ui manager, so take a hiatus
					// from the grid to minimize this.
					_grid.CurrentCell.RejectChanges();
				}
				_grid.CurrentCell.Exception = null;
				// This is probably superfluous, but is left over in case we want to blank out the setError state
				// found in the mouse click event.
			}
		}

		private void clickInvestigator_MouseClickEaten(object sender, MouseEatenEventArgs e)
		{
			// We don't logically need this ugly construction, as any click anywhere in the app
			// will cause a forced re-sink of the grid paint messages to its control, but it is
			// better to detect that a mouse up occurred in a cell we are aware of, encoded as this 
			// innerclick.
			if (clickInvestigator.IsButtonUp(e.Message) && _initialLock == true)
			{
				e.Cancel = true;
				_initialLock = false;
				return;
			}
			_initialLock = false;

			// We are here because forceMessageState, so we have to be a ClickInvestigator Client
			// to turn it off.
			if (_lastException != null && _errorState == ErrorState.LockedDown && _offendingRow >= 0 && _offendingCol >= 0)
			{
				Point location = Cursor.Position;
				string message = _lastException.Message;
				hoverTip.IconType = TranslateToIconType(_lastException.TypeOfMessage);

				// We are going to display the tooltip anchored to the left of the offending cell.
				Rectangle cellSize = _grid.GetCellRenderer(_offendingRow, _offendingCol).GetCellBoundsCore(_offendingRow, _offendingCol, true);
				cellSize = _grid.RectangleToScreen(cellSize);
				Rectangle clientRect =  _grid.RectangleToScreen(_grid.ClientRectangle);
				// Clicks inside the offending cell are let through silently; clicks elsewhere
				// bring the tip back, and a click within the grid's client area also refocuses the
				// grid.
				if (cellSize.Contains(location))
				{
					e.Cancel = true;
					return;
				}
				if (clientRect.Contains(location))
				{
					_grid.Focus();
				}
				string hintString = StringTable.GetString(_lastException.DisplayHint.ToString());
				if (hintString != null && hintString.Length > 0)
				{
					message += String.Format("\n{0}", hintString);
				}
				DisplayTip(cellSize, hoverTip.IconType, message, (int)_grid.Handle);
			}
		}

		#endregion

		/// <summary>
		/// Follows ActiveControl down through nested containers; a control counts as inside the
		/// grid when it is the grid or a direct child of it.
		/// </summary>
		bool GridInActiveChain(Control activeControl)
		{
			if (activeControl == null)
			{
				return false;
			}
			if (activeControl == _grid || activeControl.Parent == _grid)
			{
				return true;
			}
			if (activeControl is ContainerControl)
			{
				return GridInActiveChain(((ContainerControl)(activeControl)).ActiveControl);
			}
			return false;
		}
		
		protected override void Dispose(bool disposing)
		{
			clickInvestigator.ClickOrPunch -= _clickOrPunchEventHandler; 
			ExceptionManager.ExceptionCatched -= _exceptionCatchedEventHandler;

			// ValErrorManAgent is not dependent upon ApplicationFilters in the same way as
			// ClickInvestigator but it absolutely expects to use them,
			// so its handoff of a ProcessMessage can't be too stale.
			UninitializeApplicationFilters();
		}

	}
}
