/*
 * Wires cut, copy and paste on a data-bound Syncfusion grid into the agent framework. Activation
 * looks up the grid and its configuration in the working set, hooks the grid model's clipboard and
 * clearing events and adds context-menu items. Cut and copy first strip hidden columns from the
 * selected ranges. Paste takes over the grid's own paste: it parses clipboard text into a table
 * and writes it cell by cell inside one undoable transaction. New rows are appended through the
 * binder when the paste runs past the last row. Mouse events refresh three command states, which
 * the UpdateUI message handlers serialize back to the host.
 */
using System;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.Reflection;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using Syncfusion.ComponentModel;
using Syncfusion.Windows.Forms.Grid;
using Sage.AOF;
using Sage.Data.AOF;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// This agent handles the Cut/Copy/Paste operations on the grids.
	/// </summary>
	[AgentTargets("GridCut, GridCopy, GridPaste, GridCutUpdateUI, GridCopyUpdateUI, GridPasteUpdateUI")]
	[Category("Grid")]
    [Description("Provides Cut/Copy/Paste menus and adjusts the functionality of these tasks according to agent properties.")]
	public class GridCutCopyPasteAgent : Agent
	{
       
        #region PrivateMembers
        /// <summary>
        /// Bit tested against the paste event's ClipboardFlags with GridUtil.IsSet; only when it is
        /// set does Paste read and parse clipboard text.
        /// </summary>
        private const int TextClipboardFlag = 8;

		/// <summary>
		/// Working-set key for the grid; OnActivate also derives the facilities key from it by
		/// appending "_GridConfiguration".
		/// </summary>
		private string _gridName = "Grid";

        /// <summary>
        /// Cached enabled states for the three commands, refreshed on mouse events and serialized
        /// by the matching UpdateUI handlers.
        /// </summary>
        CommandState _cutState = new CommandState();
        CommandState _copyState = new CommandState();
        CommandState _pasteState = new CommandState();
		
        /// <summary>
        /// Count of rows appended through the binder during the current paste; reset by
        /// Model_ClipboardPaste and raised by Model_PasteCellText.
        /// </summary>
        private int _newRowsPasted = 0;
        /// <summary>
        /// When false, hidden columns are removed from cut and copy ranges and skipped while
        /// pasting.
        /// </summary>
        private bool _includeHiddenCols = false;
        private GridDataBoundGrid _grid;
        /// <summary>
        /// Configuration object for the grid, used for the context menu, menu enabled states and
        /// the current selection state.
        /// </summary>
        private IGridFacilities _gridFacilities;
        /// <summary>
        /// True only while Paste runs; cleared in its outer finally.
        /// </summary>
        private bool _isPasting = false;
        /// <summary>
        /// Current cell column and row captured in Model_ClipboardCanPaste; used to place the
        /// current cell after a paste.
        /// </summary>
        private int _lastColumn = 0;
        private int _lastRow = 0;
        /// <summary>
        /// Row that receives the current cell when a paste ends: the top of the pasted range, the
        /// last grid row if rows were appended, or the captured row plus the pasted row count minus
        /// one.
        /// </summary>
        private int _newRow = 0;
        /// <summary>
        /// Pasted row count above which the user is asked to confirm; zero or a negative value
        /// turns the prompt off.
        /// </summary>
        private int _pasteWarningRowCountThreshold = 10;

        /// <summary>
        /// Options objects exposed as content-serialized properties; they decide menu visibility
        /// and whether each operation is allowed.
        /// </summary>
        private GridPasteOptions _pasteOptions = new GridPasteOptions();
        private GridCutCopyOptions _copyOptions = new GridCutCopyOptions();
        private GridCutCopyOptions _cutOptions = new GridCutCopyOptions();
        #endregion

        #region Overridden methods

		/// <summary>
		/// Performs initialization.
		/// </summary>
        protected override void OnActivate()
        {
            // Any failure below, such as a missing or wrongly typed working-set entry, is rethrown
            // as an ArgumentException carrying the original message.
            try
            {
                _grid = (GridDataBoundGrid) workingSet.GetValue(_gridName);
                // With the default grid name the facilities key is "Grid_GridConfiguration".
                _gridFacilities = (IGridFacilities)workingSet.GetValue(string.Format("{0}_GridConfiguration", Grid));

                // Mouse events re-evaluate command states so the menu and UpdateUI answers follow
                // the grid's current selection.
                _grid.MouseMove += new MouseEventHandler(_grid_MouseMove);
                _grid.MouseDown += new MouseEventHandler(_grid_MouseDown);

                // The Can* handlers apply the options objects, ClipboardPaste replaces the grid's
                // paste with Paste, and ClearingCells replaces the grid's clearing.
                _grid.Model.ClipboardCanPaste += new GridCutPasteEventHandler(Model_ClipboardCanPaste);
                _grid.Model.ClipboardCanCut += new GridCutPasteEventHandler(Model_ClipboardCanCut);
                _grid.Model.ClipboardCanCopy += new GridCutPasteEventHandler(Model_ClipboardCanCopy);
                _grid.Model.ClipboardPaste += new GridCutPasteEventHandler(Model_ClipboardPaste);

                // ClipboardPasted finishes appended rows, PasteCellText appends rows, and
                // ClipboardCut and ClipboardCopy strip hidden columns.
                _grid.Model.ClipboardPasted += new GridCutPasteEventHandler(Model_ClipboardPasted);
                _grid.Model.ClipboardCut += new GridCutPasteEventHandler(Model_ClipboardCut);
                _grid.Model.ClipboardCopy += new GridCutPasteEventHandler(Model_ClipboardCopy);
                _grid.Model.PasteCellText += new GridPasteCellTextEventHandler(Model_PasteCellText);
                _grid.Model.ClearingCells += new GridClearingCellsEventHandler(Model_ClearingCells);

                // Menu items are added once here, so the options' Show flags are read only at
                // activation.
                AddMenuItems();
            }
            catch (Exception e)
            {
                throw new ArgumentException(string.Format(StringTable.GetString("AgentFailedToInitialize"), "GridCutCopyPasteAgent", e.Message));
            }
        }

		/// <summary>
		/// Name of the grid found in the workingset.
		/// </summary>
        [Description("The name of the grid that will be found in the workingset")]
        [Category("Agent Properties")]
        public string Grid
        {
            // Only read at activation, so a change after OnActivate does not rebind the agent.
            get { return _gridName; }
            set { _gridName = value; }
        }
		
		/// <summary>
		/// Determines whether hidden columns should be included in clipboard operations.
		/// </summary>
        [Category("Agent Properties")]
        [Description("Indicates whether or not hidden columns should be included in clipboard operations")]
        public bool IncludeHiddenColumns
        {
            // Read by both the cut and copy range preparation and by column skipping during paste.
            get { return _includeHiddenCols; }
            set { _includeHiddenCols = value; }
        }

		/// <summary>
		/// Specifies whether paste operations are enabled or disabled and whether to prompt users when completing paste operations.
		/// </summary>
        [Category("Agent Properties")]
        [Description("Configure paste operations")] 
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridPasteOptions PasteOptions
        {
            // Read-only; the designer serializes the options object's content instead of replacing
            // it.
            get { return _pasteOptions; }
        }
		
		/// <summary>
		/// Specifies whether copy operations are enabled or disabled and whether to prompt users when completing copy operations.
		/// </summary>
        [Category("Agent Properties")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Description("Configure copy operations")]
        public GridCutCopyOptions CopyOptions
        {
            get { return _copyOptions; }
        }
		
		/// <summary>
		/// Specifies whether cut operations are enabled or disabled and whether to prompt users when completing copy operations.
		/// </summary>
        [Category("Agent Properties")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Description("Configure cut operations")]
        public GridCutCopyOptions CutOptions
        {
            get { return _cutOptions; }
        }

        /// <summary>
        /// Hidden from the property grid because it reports runtime state, not configuration.
        /// </summary>
        [Browsable(false)]
        public bool IsPasting
        {
            // Lets other code tell whether grid changes come from a paste that is under way.
            get { return _isPasting; }
        }

		/// <summary>
		/// A number representing the number of rows pasted into the grid that will trigger a confirmation dialog
		/// prior to completing the paste operation.
		/// </summary>
        [Category("Agent Properties")]
        [Description("Get/Set the threshold for performance warning on paste")]
        public int PasteWarningRowCountThreshold
        {
            // For example, with the default of 10 an 11-row paste prompts and a 10-row paste does
            // not.
            get { return _pasteWarningRowCountThreshold; }
            set { _pasteWarningRowCountThreshold = value; }
        }
        #endregion

        #region Private methods
		/// <summary>
		/// Adds menu items to the context menu.
		/// </summary>
        private void AddMenuItems()
        {
            // Each item is added for every selection state and wired to the same handler as its
            // agent command; only the cut item passes true as the last argument.
            if (CutOptions.Show) _gridFacilities.AddToMenu(GridSelectionState.All, new MenuItem(StringTable.GetString("CutMenuItem"), new EventHandler(OnCut)), true);
            if (CopyOptions.Show) _gridFacilities.AddToMenu(GridSelectionState.All, new MenuItem(StringTable.GetString("CopyMenuItem"), new EventHandler(OnCopy)), false); 
            if (PasteOptions.Show) _gridFacilities.AddToMenu(GridSelectionState.All, new MenuItem(StringTable.GetString("PasteMenuItem"), new EventHandler(OnPaste)), false);
        }

        /// <summary>
        /// Rewrites the event's range list so that no range covers a hidden column, which keeps
        /// hidden data out of cut and copy.
        /// </summary>
        private void PrepareRowRangeForClipboardCutCopyOperation(GridCutPasteEventArgs e)
        {
            //In the event that the grid does not include hidden columns for clipboard operations
            //we need to clean up the ranges so that when we perform the operation, it won't include the hidden columns
            if(!IncludeHiddenColumns)
            {
                // One flag per column, indexed by column number, used below to find hidden data
                // columns.
                bool[] hidden = _grid.Model.Cols.Hidden.GetRange(0, _grid.Model.ColCount - 1);

                // Header columns are never examined; each hidden data column is handled in turn,
                // so later passes further split ranges made by earlier ones.
                for (int i = _grid.Model.Cols.HeaderCount + 1; i < _grid.Model.ColCount; i++)
                {
                    if (hidden[i])
                    {
                        //We have found a hidden column.
                        //Now we have to find any ranges that may contain this range and remove it.
                        //We have to remove all references to the hidden columns.
                        GridRangeInfo colHiddenRange = GridRangeInfo.Col(i);
                        // Every selected range touching this column is replaced by the pieces that
                        // lie on either side of it.
                        GridRangeInfoList overLappingRangesList = e.RangeList.GetRangesIntersecting(colHiddenRange);
                        // Changes are collected first and applied after the loop so the range list
                        // is not altered while its intersection result is being read.
                        GridRangeInfoList rangesToRemove = new GridRangeInfoList();
                        GridRangeInfoList rangesToAdd = new GridRangeInfoList();
                        
                        foreach (GridRangeInfo overlapRange in overLappingRangesList)
                        {
                            // The original range is always dropped; only its non-hidden parts are
                            // added back.
                            rangesToRemove.Add(overlapRange);

                            // A whole-row range has no usable column bounds, so its pieces are
                            // built from the first data column up to the hidden one and from just
                            // past it to the last column.
                            if(overlapRange.IsRows)
                            {
                                //Add the left section
                                if (colHiddenRange.Left > _grid.Model.Cols.HeaderCount + 1)
                                {
                                    // For example, with one header column and column 4 hidden,
                                    // rows 2 to 3 become cells in columns 2 to 3 here.
                                    rangesToAdd.Add(
                                        GridRangeInfo.Cells(
                                        overlapRange.Top,
                                        _grid.Model.Cols.HeaderCount + 1,
                                        overlapRange.Bottom,
                                        colHiddenRange.Left - 1)
                                    );
                                }
                                
                                //Add the right section
                                if (overlapRange.Right < _grid.Model.ColCount)
                                {
                                    // The right piece for a row range runs from the column after
                                    // the hidden one to ColCount.
                                    rangesToAdd.Add(
                                        GridRangeInfo.Cells(
                                        overlapRange.Top,
                                        colHiddenRange.Right + 1,
                                        overlapRange.Bottom,
                                        _grid.Model.ColCount)
                                    );
                                }
                            }
                            else
                            {
                                //Add the range that lies to the left of the hidden column
                                if (overlapRange.Left < colHiddenRange.Left)
                                {
                                    // For a cell range spanning columns 2 to 6 with column 4
                                    // hidden, this adds columns 2 to 3.
                                    rangesToAdd.Add(
                                        GridRangeInfo.Cells(
                                        overlapRange.Top,
                                        overlapRange.Left,
                                        overlapRange.Bottom,
                                        colHiddenRange.Left - 1)
                                    );
                                }

                                //Add the range that lies to the right of the hidden column
                                if (overlapRange.Right > colHiddenRange.Right)
                                {
                                    // And this adds columns 5 to 6, so the cut or copy skips
                                    // column 4.
                                    rangesToAdd.Add(
                                        GridRangeInfo.Cells(
                                        overlapRange.Top,
                                        colHiddenRange.Right + 1,
                                        overlapRange.Bottom,
                                        overlapRange.Right)
                                    );
                                }
                            }
                        }

                        //Remove the ranges which include the hidden columns
                        foreach (GridRangeInfo removeRange in rangesToRemove)
                        {
                            // Removal and addition go through the event's own list, which the grid
                            // then uses for the operation.
                            e.RangeList.Remove(removeRange); 
                        }

                        //Add the ranges which do not include the hidden columns
                        foreach (GridRangeInfo addRange in rangesToAdd)
                        {
                            e.RangeList.Add(addRange);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Raised per cell while pasting; appends a new record when the target row lies past the
        /// grid's rows and the binder allows adding.
        /// </summary>
        void Model_PasteCellText(object sender, GridPasteCellTextEventArgs e)
        {
            // A cell of the same new row has a row index below RowCount once that row exists, so
            // only the first cell of each new row appends a record.
            if (e.RowIndex >= _grid.Model.RowCount && _grid.Binder.AllowAddNew) 
            {
                // From the second appended row on, the previous new record is committed and the
                // binder moves on before the next one is added.
                if (_newRowsPasted > 0)
                {
                    _grid.Binder.EndEdit();
                    _grid.Binder.CurrentPosition += 1;
                }

                // The new record is left in edit mode so the following cells fill it;
                // Model_ClipboardPasted or Paste ends that edit.
                _grid.Binder.AddNew();
                _grid.Binder.BeginEdit();

                // Pushing a removal command lets undo drop the appended row together with the rest
                // of the paste transaction.
                if (_grid.Model.CommandStack.ShouldGenerateUndoInfo)
                {
                    _grid.Model.CommandStack.Push(new GridDataBoundGridRemovePastedRowCommand(_grid, e.RowIndex));
                }

                _newRowsPasted++;
            }
        }

        /// <summary>
        /// Runs after the grid's paste finishes and places the current cell at the row and column
        /// Paste worked out.
        /// </summary>
        void Model_ClipboardPasted(object sender, GridCutPasteEventArgs e)
        {
            try
            {
                if (_newRowsPasted > 0)
                {
                    // Commits the last appended record, which Model_PasteCellText left in edit
                    // mode.
                    _grid.Binder.EndEdit();
                }
            }
            finally
            {
                // Done in finally so the current cell, selection and scroll position are restored
                // even if ending the edit throws.
                _grid.CurrentCell.SetCurrentCellNoActivate(_newRow, _lastColumn);
                // An empty range with reason SetCurrentCell tells listeners the selection changed
                // without naming a new range.
                _grid.Model.RaiseSelectionChanged(new GridSelectionChangedEventArgs(
                  GridRangeInfo.Empty, null, GridSelectionReason.SetCurrentCell));
                _grid.CurrentCell.ScrollInView();
                _grid.Refresh();
            }
        }

        /// <summary>
        /// Writes clipboard text into the grid from the top-left of the active selection, one
        /// clipboard row per grid row.
        /// </summary>
        private void Paste(GridCutPasteEventArgs e)
        {
            // The event is marked handled and unsuccessful first, so every early return below
            // reports a handled paste that did nothing.
            e.Handled = true;
            e.Result = false;
            
			// Read-only grids and binders with editing turned off accept no paste at all.
			if (_grid.Model.ReadOnly || !_grid.Binder.EnableEdit)
				return;

            GridRangeInfoList rangeList;
            // Nothing is pasted when there is no selection.
            if (!_grid.Selections.GetSelectedRanges(out rangeList, true))
                return;

			// The previous cursor is kept so the outer finally can restore it on every exit path.
			Cursor cursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
            
            _isPasting = true;
            try
            {
                IDataObject dataObject = Clipboard.GetDataObject();
                int clipBoardFlags = e.ClipboardFlags;

                // First data row and column, which bound the expansion of the selection below.
                int startRow = _grid.Model.Rows.HeaderCount + 1;
                int startCol = _grid.Model.Cols.HeaderCount + 1;

                // Gives the active selection concrete cell bounds within the data area, so a
                // whole-row or whole-column selection still has a usable Top and Left.
                GridRangeInfo outerRange = rangeList.GetOuterRange(rangeList.ActiveRange).ExpandRange(startRow, startCol, _grid.Model.RowCount, _grid.Model.ColCount);
                // Default position for the current cell after the paste; changed in the inner
                // finally when rows were added or several rows pasted.
                _newRow = outerRange.Top;
                
                if (GridUtil.IsSet(clipBoardFlags, TextClipboardFlag))
                {
                    string s = null;
                    // Unicode text is preferred, with plain text as the fallback; any other
                    // clipboard content leaves s null and nothing is pasted.
                    if (dataObject.GetDataPresent(DataFormats.UnicodeText))
                        s = dataObject.GetData(DataFormats.UnicodeText) as string;
                    else if (dataObject.GetDataPresent(DataFormats.Text))
                        s = dataObject.GetData(DataFormats.Text) as string;

                    if (s != null)
                    {
                        bool hasError = false;
                        bool updateBegun = false;
                        int rowCount = 0;
                        int colCount = 0;

                        // Shows progress, allows cancelling and offers rollback for the paste
                        // transaction.
                        OperationFeedback feedback = new OperationFeedback(_grid.Model);

                        try
                        {
                            int r = outerRange.Top;
                            int j = outerRange.Left;

                            feedback.AllowRollback = true;
                            feedback.Description = "Pasting Data";
                            feedback.AllowNestedProgress = false;

                            // Splits the buffer into a list of rows, each a list of cell strings,
                            // and reports the row and column counts through the out parameters.
                            ArrayList rowList = _grid.Model.TextDataExchange.CreateTableFromCVSBuffer(s, out rowCount, out colCount, feedback);
                            // 1-cell buffer whose row and col counts are each 1 was copied from an editable grid cell
                            if (rowCount == 1 && colCount == 1 && e != null && !e.IgnoreCurrentCell)
                            {
                                // When a single value is pasted into a cell being edited, the cell
                                // renderer pastes it into its own edit control and the grid is
                                // left untouched.
                                GridCellRendererBase cellRenderer = _grid.Model.CurrentCellRenderer;
                                if (cellRenderer != null && cellRenderer.HasFocusControl && cellRenderer.CurrentCell.IsEditing)
                                {
                                    if (cellRenderer.CanPaste() && cellRenderer.Paste())
                                    {
                                        e.Result = true;
                                        // Returning here skips the transaction and BeginUpdate, so
                                        // the finally block only closes the feedback.
                                        return;
                                    }
                                }
                            }
                            
                            if (PasteWarningRowCountThreshold > 0 && rowCount > PasteWarningRowCountThreshold)
                            {
                                // Answering No leaves the grid unchanged; no update or transaction
                                // has begun yet.
                                if (DialogResult.No == MessageBox.Show(StringTable.GetString("PasteMayTakeAwhileWarning"),
                                    StringTable.GetString("PasteMessageCaption"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning))
                                {
                                    return;
                                }

                                // The wait cursor is set again after the dialog closes.
                                Cursor.Current = Cursors.WaitCursor;
                            }

                            int progressCount = 0;
                            // For example, 3 rows of 4 values give 12 cells; after the sixth cell
                            // progress is 5 * 100 / 12, which is 41 in integer division.
                            int cellCount = rowCount * colCount;

                            // Repainting is held back until EndUpdate in the finally block;
                            // updateBegun tells that block to release it.
                            _grid.Model.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate);
                            updateBegun = true;

                            // The active current cell is deactivated and pending changes confirmed
                            // before any cell is written.
                            if (_grid.CurrentCell.HasCurrentCell && _grid.CurrentCell.IsActive)
                                _grid.CurrentCell.Deactivate(false);

                            _grid.Model.ConfirmChanges();

                            // For multi-row pastes the binder's current edit is ended first so
                            // pasted rows do not mix with an open edit.
                            if (rowCount > 1) _grid.Binder.EndEdit();

                            // All cell writes and row additions go into one transaction, committed
                            // or rolled back in the finally block.
                            _grid.Model.CommandStack.BeginTrans("Paste");

                            // Undo: remove added row when clipboard confined to one row
                            if (rowCount == 1 && _grid.Binder.IsAddNew && _grid.Model.CommandStack.ShouldGenerateUndoInfo)
                            {
                                // With a single pasted row on a record being added, undo can
                                // remove that row as a whole.
                                _grid.Model.CommandStack.Push(new GridDataBoundGridRemovePastedRowCommand(_grid, r));
                            }

                            // The outer loop stops as soon as an error or cancel sets hasError.
                            for (int i = 0; !hasError && i < rowList.Count; i++)
                            {
                                ArrayList colList = rowList[i] as ArrayList;
                                if (colList != null)
                                {
                                    // Each clipboard row starts again at the selection's left
                                    // column, moved right past any hidden columns.
                                    j = outerRange.Left;
                                    _SkipHiddenColumns(ref j);

                                    string errorString = "";

                                    for (int m = 0; !hasError && m < colList.Count; m++)
                                    {
                                        object oldCellValue = null;
                                        // The previous value is kept so an ArgumentException can
                                        // restore it; failure to read it is ignored.
                                        try { oldCellValue = _grid.Model[r, j].CellValue; }
                                        catch { }
                                        try
                                        {
                                            GridStyleInfo gridStyleInfo = _grid.Model[r, j];

                                            string pasteText = colList[m] as string;
                                            // Read-only or disabled cells take no value; blank
                                            // text or text equal to the cell's raw or formatted
                                            // text is passed over silently.
                                            if (gridStyleInfo.ReadOnly || !gridStyleInfo.Enabled)
                                            {
                                                if (pasteText != null && pasteText.Trim().Length > 0)
                                                {
                                                    string paste = pasteText.Trim();
                                                    if (paste != gridStyleInfo.Text && paste != gridStyleInfo.FormattedText)
                                                    {
                                                        // Any other value aimed at such a cell stops the
                                                        // paste with an error for that row and column.
                                                        throw new GridRowColumnException(r, j, StringTable.GetString("CannotPasteToReadOnlyCell"), Sage.Data.AOF.RowColumnException.MessageType.Error);
                                                    }
                                                }
                                            }
                                            else
                                                hasError = !_grid.Model.TextDataExchange.PasteTextRowCol(r, j, pasteText);
                                        }
                                        catch (FormatException formatExc)
                                        {
                                            // The exception's own message is kept only when its
                                            // source starts with "Sage"; otherwise a generic
                                            // message is built further down.
                                            if (formatExc.Source.StartsWith("Sage"))
                                                errorString = formatExc.Message;

                                            hasError = true;
                                        }
                                        catch (ArgumentException)
                                        {
                                            try 
                                            {
                                                if (oldCellValue != null)
                                                {
                                                    // Puts back the value read before the write so a
                                                    // rejected value does not leave a half-written cell.
                                                    _grid.Model[r, j].CellValue = oldCellValue;
                                                }
                                            } 
                                            catch { }

                                            hasError = true;
                                        }
                                        catch
                                        {
                                            hasError = true; 
                                            // Other exceptions propagate after hasError is set, so
                                            // the finally block can still roll back.
                                            throw;
                                        }
                                        
                                        if (hasError)
                                        {
                                            // Maps the grid column to its bound column; for
                                            // example, with one header column grid column 2 maps
                                            // to index 0.
                                            GridBoundColumn boundColumn = _grid.GridBoundColumns[j - 1 - _grid.Model.Cols.HeaderCount];

                                            // Column has no informative FormatException message, produce error message with column header
                                            if (errorString.Length == 0)
                                            {
                                                errorString = string.Format(StringTable.GetString("PasteFailed"), colList[m] as string, boundColumn.HeaderText);
                                            }

                                            // Throwing leaves both loops at once and hands control
                                            // to the finally block with hasError set.
                                            throw new GridRowColumnException(r, j, errorString, Sage.Data.AOF.RowColumnException.MessageType.Error);
                                        }

                                        // Update progress every cell
                                        feedback.PercentComplete = progressCount++ * 100 / cellCount;
                                        
                                        // Check if user Cancelled
                                        if (feedback.ShouldCancel)
                                        {
                                            // A cancel ends the loops through their conditions
                                            // without throwing, and the paste then reports
                                            // failure.
                                            hasError = true;
                                        }

                                        // Moves to the next visible column so values land only in
                                        // columns the user can see when hidden columns are
                                        // excluded.
                                        j++;
                                        _SkipHiddenColumns(ref j);
                                    }
                                    // Only clipboard rows that parsed as lists advance the target
                                    // row.
                                    r++;
                                }
                            }

                            _grid.Model.Refresh();
                            // Reached only without a thrown error; a cancel still gives a false
                            // result here.
                            e.Result = !hasError;
                        }
                        finally
                        {
                            if(_grid.Model.CommandStack.InTransaction)
                            {
                                // Rollback happens only on an error the user agreed to roll back;
                                // otherwise changes made so far, including those before a cancel,
                                // are committed.
                                if (hasError && feedback.RollbackConfirmed)
                                    _grid.Model.CommandStack.Rollback();
                                else
                                    _grid.Model.CommandStack.CommitTrans();
                            }
                            
                            feedback.Close();
                            if (updateBegun)
                            {
                                // When rows were appended the current cell goes to the last grid
                                // row; for a multi-row paste into existing rows it goes to the
                                // captured row plus rowCount minus one, so row 5 and 3 pasted rows
                                // give row 7.
                                if (_newRowsPasted > 0)
                                {
                                    _newRow = _grid.Model.RowCount - 1;
                                }
                                else if (rowCount > 1)
                                {
                                    _newRow = _lastRow + rowCount - 1;
                                }

                                _grid.CurrentCell.SetCurrentCellNoActivate(_newRow, _lastColumn);
                                _grid.Model.RaiseSelectionChanged(new GridSelectionChangedEventArgs(GridRangeInfo.Empty, null, GridSelectionReason.SetCurrentCell));
                                _grid.Refresh();

                                
                                // The inner try keeps EndUpdate running even if ending the edit
                                // throws.
                                try
                                {
                                    // Multi-Row paste always ends edit, just like a single-cell paste
                                    if (rowCount > 1 && !hasError && _grid.Binder.IsEditing)
                                    {
                                        _grid.Binder.EndEdit();
                                    }
                                }
                                finally
                                {
                                    // Pairs with BeginUpdate above; it runs only when updateBegun
                                    // is true.
                                    _grid.Model.EndUpdate();
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                // Runs on every exit from Paste, including early returns and exceptions.
                _isPasting = false;
                Cursor.Current = cursor;
            }

        }

        /// <summary>
        /// Advances colIndex past consecutive hidden columns, stopping at ColCount; with columns 3
        /// and 4 hidden, 3 becomes 5.
        /// </summary>
        private void _SkipHiddenColumns(ref int colIndex)
        {
            if (!IncludeHiddenColumns)
            {
                while (colIndex < _grid.Model.ColCount && _grid.Model.Cols.Hidden[colIndex])
                    colIndex++;
            }
        }

        /// <summary>
        /// Asks the grid whether each operation is possible now and pushes the answers both to the
        /// cached command states and to the menu items.
        /// </summary>
        private void EnableClipboardCommandsFromGridState()
        {
            // These cached states are what the UpdateUI handlers serialize, so the menu and
            // external command UI agree.
            _cutState.Enabled = _grid.Model.CutPaste.CanCut();
            _pasteState.Enabled = _grid.Model.CutPaste.CanPaste();
            _copyState.Enabled = _grid.Model.CutPaste.CanCopy();

            _gridFacilities.SetEnabledState(StringTable.GetString("CopyMenuItem"), _copyState.Enabled, GridSelectionState.All);
            _gridFacilities.SetEnabledState(StringTable.GetString("CutMenuItem"), _cutState.Enabled, GridSelectionState.All);
            _gridFacilities.SetEnabledState(StringTable.GetString("PasteMenuItem"), _pasteState.Enabled, GridSelectionState.All);
        }

	
		#endregion

        #region Agent Message handlers

        /// <summary>
        /// Handles the GridCut command by performing the cut operation.
        /// </summary>
        /// <remarks>
        /// This method accepts a message of following type and returns a
        /// success response:
        /// <code>
        /// <Message MessageId="0" Target="GridCutCopyPasteAgent" Name="GridCut" />
        /// </code>
        /// </remarks>
        [CommandIcon("Sage.Windows.Forms.AOF.Cut.ico")]
        [CommandText("Cu&t")]
        [CommandShortcut(Shortcut.CtrlX)]
        [CommandToolTip("Cuts the selected cells")]
        private void GridCut(Sage.Messaging.IMessageTypeDescriptorReader reader, object argument)
        {
            // The message argument is passed as the sender; OnCut uses neither sender nor event
            // arguments.
            this.OnCut(argument, new System.EventArgs());
        }
		
		/// <summary>
		/// Handles the GridCopy command by performing the copy operation.
		/// </summary>
		/// <remarks>
		/// This method accepts a message of following type and returns a
		/// success response:
		/// <code>
		/// <Message MessageId="0" Target="GridCutCopyPasteAgent" Name="GridCopy" />
		/// </code>
		/// </remarks>
        [CommandIcon("Sage.Windows.Forms.AOF.Copy.ico")]
        [CommandText("&Copy")]
        [CommandShortcut(Shortcut.CtrlC)]
        [CommandToolTip("Copies the selected cells")]
        private void GridCopy(Sage.Messaging.IMessageTypeDescriptorReader reader, object argument)
        {
            // Shares OnCopy with the context-menu item.
            this.OnCopy(argument, new System.EventArgs());
        }
		
		/// <summary>
		/// Handles the GridPaste command by performing the paste operation.
		/// </summary>
		/// <remarks>
		/// This method accepts a message of following type and returns a
		/// success response:
		/// <code>
		/// <Message MessageId="0" Target="GridCutCopyPasteAgent" Name="GridPaste" />
		/// </code>
		/// </remarks>
        [CommandIcon("Sage.Windows.Forms.AOF.Paste.ico")]
        [CommandText("&Paste")]
        [CommandShortcut(Shortcut.CtrlV)]
        [CommandToolTip("Pastes cells from the clipboard")]
        private void GridPaste(Sage.Messaging.IMessageTypeDescriptorReader reader, object argument)
        {
            // Shares OnPaste with the context-menu item.
            this.OnPaste(argument, new System.EventArgs());
        }
		
		/// <summary>
		/// Handles the GridPasteUpdateUI command answering the state of whether paste should be enabled or disabled.
		/// </summary>
		/// <remarks>
		/// This method accepts a message of following type and returns a
		/// success response:
		/// <code>
		/// <Message MessageId="0" Target="GridCutCopyPasteAgent" Name="GridPasteUpdateUI" />
		/// </code>
		/// </remarks>
        [CommandState("GridPaste")]
        private string GridPasteUpdateUI(Sage.Messaging.IMessageTypeDescriptorReader reader, object argument)
        {
            // The cached state, last refreshed by a mouse event, is serialized rather than
            // computed again here.
            string state = Sage.AOF.SettingsCoordinator.GenericSerialize(_pasteState);
            string messageID = reader.MessageId;
            Sage.Messaging.SuccessResponse response = new Sage.Messaging.SuccessResponse(messageID);
            // The serialized state goes back as one return parameter named "CommandState" together
            // with its type name.
            response.ReturnParams.Add(new Sage.Messaging.ReturnParam("CommandState", state, "Sage.AOF.CommandState"));
            return response.Xml;
        }
		
		/// <summary>
		/// Handles the GridCopyUpdateUI command answering the state of whether copy should be enabled or disabled.
		/// </summary>
		/// <remarks>
		/// This method accepts a message of following type and returns a
		/// success response:
		/// <code>
		/// <Message MessageId="0" Target="GridCutCopyPasteAgent" Name="GridCopyUpdateUI" />
		/// </code>
		/// </remarks>
        [CommandState("GridCopy")]
        private string GridCopyUpdateUI(Sage.Messaging.IMessageTypeDescriptorReader reader, object argument)
        {
            // Same reply shape as the paste handler, built from the copy state.
            string state = Sage.AOF.SettingsCoordinator.GenericSerialize(_copyState);
            string messageID = reader.MessageId;
            Sage.Messaging.SuccessResponse response = new Sage.Messaging.SuccessResponse(messageID);
            response.ReturnParams.Add(new Sage.Messaging.ReturnParam("CommandState", state, "Sage.AOF.CommandState"));
            return response.Xml;
        }
		
		/// <summary>
		/// Handles the GridCutUpdateUI command answering the state of whether cut should be enabled or disabled.
		/// </summary>
		/// <remarks>
		/// This method accepts a message of following type and returns a
		/// success response:
		/// <code>
		/// <Message MessageId="0" Target="GridCutCopyPasteAgent" Name="GridCutUpdateUI" />
		/// </code>
		/// </remarks>
        [CommandState("GridCut")]
        private string GridCutUpdateUI(Sage.Messaging.IMessageTypeDescriptorReader reader, object argument)
        {
            // Same reply shape as the paste handler, built from the cut state.
            string state = Sage.AOF.SettingsCoordinator.GenericSerialize(_cutState);
            string messageID = reader.MessageId;
            Sage.Messaging.SuccessResponse response = new Sage.Messaging.SuccessResponse(messageID);
            response.ReturnParams.Add(new Sage.Messaging.ReturnParam("CommandState", state, "Sage.AOF.CommandState"));
            return response.Xml;
        }

      

		/// <summary>
		/// Event handler for cut operations.
		/// </summary>
		private void OnCut(object sender, System.EventArgs e)
		{
			// The wait cursor is shown for the cut and always restored in finally.
			Cursor cursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			
			try
			{
				// Starts the grid's cut, which raises ClipboardCanCut and ClipboardCut, both
				// handled by this agent.
				_grid.Model.CutPaste.Cut();
			}
			finally
			{
				Cursor.Current = cursor;
			}
		}
		
		/// <summary>
		/// Event handler for copy operations.
		/// </summary>
		private void OnCopy(object sender, System.EventArgs e)
		{
			Cursor cursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			
			try
			{
				// Raises ClipboardCanCopy and ClipboardCopy, so hidden columns are removed before
				// copying.
				_grid.Model.CutPaste.Copy();
			}
			finally
			{
				Cursor.Current = cursor;
			}
		}
		
		/// <summary>
		/// Event handler for paste operations.
		/// </summary>
		private void OnPaste(object sender, System.EventArgs e)
		{
            // No cursor handling is needed here because Paste sets and restores the wait cursor
            // itself.
            _grid.Model.CutPaste.Paste();
		}

        #endregion Agent Message handlers

        #region Clipboard Event Handlers
        /// <summary>
        /// The current cell is recorded before paste so Paste and Model_ClipboardPasted can return
        /// it to the same column.
        /// </summary>
        void Model_ClipboardCanPaste(object sender, GridCutPasteEventArgs e)
        {
            _lastColumn = _grid.CurrentCell.ColIndex;
            _lastRow = _grid.CurrentCell.RowIndex;

            // The paste options decide, for the current selection state, whether the grid may
            // paste.
            PasteOptions.EnableClipboardOperation(_grid, _gridFacilities.GetSelectionState(), e);
        }

        void Model_ClipboardCanCut(object sender, GridCutPasteEventArgs e)
        {
            // The cut options decide, for the current selection state, whether the grid may cut.
            CutOptions.EnableClipboardOperation(_grid, _gridFacilities.GetSelectionState(), e);
        }

        void Model_ClipboardCanCopy(object sender, GridCutPasteEventArgs e)
        {
            // The copy options decide, for the current selection state, whether the grid may copy.
            CopyOptions.EnableClipboardOperation(_grid, _gridFacilities.GetSelectionState(), e);
        }

        void Model_ClipboardPaste(object sender, GridCutPasteEventArgs e)
        {
            // Resets the appended-row counter so each paste counts its own new rows.
            _newRowsPasted = 0;
            
            if (!e.Handled)
            {
                // A copy of the arguments with no range list is checked, so applying the paste
                // options cannot change the event the grid is handling.
                GridCutPasteEventArgs args = new GridCutPasteEventArgs(e.IgnoreCurrentCell, e.Result, e.ClipboardFlags, null);
                PasteOptions.EnableClipboardOperation(_grid, _gridFacilities.GetSelectionState(), args);

                //stop if cannot paste
                if (args.Result && !e.Handled)
                {
                    // Paste always marks the event handled, so the grid's own paste does not run
                    // after it.
                    Paste(e);
                }
            }
        }

        void Model_ClipboardCut(object sender, GridCutPasteEventArgs e)
        {
            // Hidden columns are stripped before any cut logic, so every path below works on
            // visible cells only.
            PrepareRowRangeForClipboardCutCopyOperation(e);

            if(!e.Handled) 
            { // When performing a Ctrl+X on the grid, we do not want to yield control to the hosted cell renderer,
                // which causes problems w/ editable grid cells. Instead, we want to do a grid cut on the entire grid, so we have to stop the cell
                // just like we do with PasteOptions above
                if (!_grid.Model.ReadOnly && _grid.Binder.EnableEdit && !e.IgnoreCurrentCell)
                { // For dropdownlist or textbox, do not handle clipboard cut if we are in text edit mode
                    GridRangeInfoList rangeList = null;
                    // False means no range is selected, only a current cell.
                    bool isRange = _grid.Model.Selections.GetSelectedRanges(out rangeList, false);
                    GridTextBoxCellRenderer gridTextBoxCellRenderer = _grid.Model.CurrentCellRenderer as GridTextBoxCellRenderer;
                    // A focused text box with no selected text and no range selection leaves
                    // nothing to cut, so the event is marked handled and nothing happens.
                    if (!isRange && gridTextBoxCellRenderer != null && gridTextBoxCellRenderer.HasFocusControl && gridTextBoxCellRenderer.TextBox.SelectionLength == 0)
                        e.Handled = true;
                }
            }

            if(!e.Handled) 
            { // The code below handles the cut event. But we don't want to be called back by the grid, so we
                // turn the inClipboardCut method off.
                System.Reflection.FieldInfo memberInfo = typeof (GridDataBoundGridModel).GetField("inClipboardCut", BindingFlags.Instance | BindingFlags.NonPublic);
                if (memberInfo != null) 
                {
                    try 
                    {
                        // The flag is set before the nested Cut call and cleared in finally, even
                        // on the read-only early return.
                        memberInfo.SetValue(_grid.Model, true);
                        e.Handled = true;

                        // The event is already marked handled, so a read-only grid or a binder
                        // with editing off ends up with no cut at all.
                        if (_grid.Model.ReadOnly || !_grid.Binder.EnableEdit)
                            return;

                        _grid.Model.CutPaste.Cut();
                    } 
                    finally 
                    {
                        memberInfo.SetValue(_grid.Model, false);
                    }
                }
            }
        }

        void Model_ClipboardCopy(object sender, GridCutPasteEventArgs e)
        {
            // Copy needs only the hidden-column removal; the grid then copies the adjusted ranges.
            PrepareRowRangeForClipboardCutCopyOperation(e);
        }

        void _grid_MouseMove(object sender, MouseEventArgs e)
        {
            GridSelectionState selectionState = _gridFacilities.GetSelectionState();
            // In single-cell and editing states a read-only current cell turns off cut and paste
            // whatever the grid reports.
            if (selectionState == GridSelectionState.SingleCell || selectionState == GridSelectionState.Editing)
            {
                GridStyleInfo gridStyleInfo = _grid.Model[_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex];
                if (gridStyleInfo.ReadOnly)
                {
                    _gridFacilities.SetEnabledState(StringTable.GetString("CutMenuItem"), false, GridSelectionState.All);
                    _gridFacilities.SetEnabledState(StringTable.GetString("PasteMenuItem"), false, GridSelectionState.All);

                    _cutState.Enabled = false;
                    _pasteState.Enabled = false;

                    // Copy still follows the grid, since reading a read-only cell is allowed.
                    _copyState.Enabled = _grid.Model.CutPaste.CanCopy();
                    _gridFacilities.SetEnabledState(StringTable.GetString("CopyMenuItem"), _copyState.Enabled, GridSelectionState.All);
                    return;
                }

                // Editable single cells fall back to the grid's own answers, as every other
                // selection state does below.
                EnableClipboardCommandsFromGridState();
            }
            else
            {
                EnableClipboardCommandsFromGridState();
            }
        }

        void _grid_MouseDown(object sender, MouseEventArgs e)
        {
            // Refreshes states on every mouse press so the context menu opened by that press shows
            // current values.
            EnableClipboardCommandsFromGridState();
        }

        void Model_ClearingCells(object sender, GridClearingCellsEventArgs e)
        {
            // Same pattern as the cut handler: a non-public model flag is set around the call and
            // always cleared in finally.
            if(!e.Handled)
            {
                System.Reflection.FieldInfo memberInfo = typeof(GridDataBoundGridModel).GetField("inClearingCells", BindingFlags.Instance | BindingFlags.NonPublic);

                if (memberInfo != null)
                {
                    try
                    {
                        memberInfo.SetValue(_grid.Model, true);
                        // Marked handled before the read-only check, so a read-only grid or a
                        // binder with editing off clears nothing.
                        e.Handled = true;

                        if (_grid.Model.ReadOnly || !_grid.Binder.EnableEdit)
                        {
                            return;
                        }

                        // Clears the requested ranges directly and reports the grid's result back
                        // through the event.
                        e.Result = _grid.Model.ClearCells(e.RangeList, e.ClearStyle);
                    }
                    finally
                    {
                        memberInfo.SetValue(_grid.Model, false);
                    }
                }
            }
        }

        #endregion Clipboard Event Handlers

        /// <summary>
        /// Struct for naming all the supported Command names
        /// by this agent
        /// </summary>
        public struct Commands
        {
            /// <summary>
            /// Names match the AgentTargets list and the message handler method names.
            /// </summary>
            public const string GridCut = "GridCut";
            public const string GridCopy = "GridCopy";
            public const string GridPaste = "GridPaste";

            /// <summary>
            /// Names of the state queries, each answered with the serialized CommandState of its
            /// command.
            /// </summary>
            public const string GridCutUpdateUI = "GridCutUpdateUI";
            public const string GridCopyUpdateUI = "GridCopyUpdateUI";
            public const string GridPasteUpdateUI = "GridPasteUpdateUI";
        }
    }
}
