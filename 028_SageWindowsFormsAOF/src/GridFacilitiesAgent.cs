/*
 * Attaches to a data-bound grid held in a shared working set and gives it default behavior: hidden
 * control columns, protected required columns, content-fitted column widths and one column
 * stretched to fill spare width. On activation it reads the grid, the optional help and the column
 * lists from the working set, wires grid and model events, registers itself as an application
 * message filter and starts a 100 ms timer. Selection state is read through a helper utility and
 * mapped to one of ten context menus, and the grid's ContextMenu is switched as the state changes.
 * F1 presses, caught by key events or by the message filter, set a flag that the help handler
 * reads to pick between the current cell and the column under the mouse. Dispose removes the
 * filter, stops the timer and disposes the menus.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.ComponentModel;
using Sage.AOF;
using Syncfusion.Windows.Forms.Grid;
using Sage.UI.Help;

using Sage.Business.CRE;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for GridFacilitiesAgent.
	/// </summary>
	[Designer(typeof(Sage.Windows.Forms.AOF.Design.GridHelpDesigner))]
    [DescriptionAttribute("Sets up the grid with a default configuration and provides a host of services for downstream presentation processes")]
    [CategoryAttribute("Grid")]
	public class GridFacilitiesAgent : Agent, IGridFacilities, IMessageFilter
    {
        /// <summary>
        /// Windows key-down message id, compared with Message.Msg in PreFilterMessage.
        /// </summary>
        public const int WM_KEYDOWN = 0x0100;
        /// <summary>
        /// Virtual key code of F1; cast to Keys in the key handlers and compared with WParam in the
        /// message filter.
        /// </summary>
        public const int F1 = 112;


        /// <summary>
        /// Set in OnActivate; the handlers assume it is non-null because they are only wired after
        /// it is set.
        /// </summary>
        private GridDataBoundGrid _grid;
		/// <summary>
		/// Mapping names of columns hidden once, during activation.
		/// </summary>
		private StringCollection _controlColumns;
		/// <summary>
		/// Mapping names of columns whose single-column hide is cancelled in Model_ColsHiding;
		/// stays null when the working set has no such entry.
		/// </summary>
		private StringCollection _requiredColumns;
		/// <summary>
		/// Optional help definitions; while null, help requests are ignored.
		/// </summary>
		private GridHelp _gridHelp;
		/// <summary>
		/// Set by F1 through any of three key paths and cleared in _grid_HelpRequested after its
		/// value is captured.
		/// </summary>
		private bool _f1Pressed = false;
		/// <summary>
		/// Holds the most recent popup; replaced on each custom help request.
		/// </summary>
		private PopupHelpWindow _window;

		/// <summary>
		/// Copy of the selection ranges taken on every mouse move, restored on right-button down
		/// and up when the clicked cell is inside one of them.
		/// </summary>
		private GridRangeInfoList _list = new GridRangeInfoList();
		/// <summary>
		/// Sort behavior saved before a right click sets it to None, restored on the next other
		/// click.
		/// </summary>
		private GridSortBehavior _sorting = GridSortBehavior.DoubleClick;
		/// <summary>
		/// True while None is in force, so the saved value is not overwritten by None on a second
		/// right click.
		/// </summary>
		private bool _sortingSet = false;
		/// <summary>
		/// Re-entrancy guard, so the width reads inside Model_QueryColWidth do not start the same
		/// calculation again.
		/// </summary>
		private bool _inQueryColumnWidth = false;
		/// <summary>
		/// Floor for the fill column width, taken from the grid's DefaultColWidth on activation.
		/// </summary>
		private int _extraCapacityColumnMinimum = 0;
		private bool _fillLastColumn = true;
		private string _bufferColumn = "";

		//default names
		private string _gridName = "Grid";
		/// <summary>
		/// Working-set keys used only in OnActivate; changed through the matching properties.
		/// </summary>
		private string _gridHelpName = "GridHelp";
		private string _controlColumnsName = "ControlColumns";
		private string _requiredColumnsName = "RequiredColumns";

        /// <summary>
        /// Polls the selection state every 100 ms once started in OnActivate.
        /// </summary>
        private Timer _selectionTimer = new Timer();
        /// <summary>
        /// One ContextMenu per selection state, keyed by GridSelectionState; All has no entry.
        /// </summary>
        private Hashtable _contextMenus = new Hashtable();
        /// <summary>
        /// Last state applied by UpdateContextMenu.
        /// </summary>
        private GridSelectionState _currentGridState = GridSelectionState.Nothing;
        /// <summary>
        /// Reads selection state and translates column names to ids; given the grid in OnActivate.
        /// </summary>
        private GridUtility _gridUtility = new GridUtility();
        private bool _resized = false;

        /// <summary>
        /// Applied to column 0 only when row headers are shown.
        /// </summary>
        private int _rowHeaderWidth = 20;
        private bool _selectAll = true;
		#region Agent overrides and Dispose pattern
		/// <summary>
		/// Creates an empty menu for ten selection states so AddToMenu and StateMenu can index
		/// them; All has no menu and instead means all of them in AddToMenu and SetEnabledState.
		/// </summary>
		public GridFacilitiesAgent()
		{
            _contextMenus.Add(GridSelectionState.Nothing, new ContextMenu());
            _contextMenus.Add(GridSelectionState.SingleCell, new ContextMenu());
            _contextMenus.Add(GridSelectionState.MultipleRows, new ContextMenu());
            _contextMenus.Add(GridSelectionState.OneRow, new ContextMenu());
            _contextMenus.Add(GridSelectionState.GridSection, new ContextMenu());
            _contextMenus.Add(GridSelectionState.MultipleColumns, new ContextMenu());
            _contextMenus.Add(GridSelectionState.OneColumn, new ContextMenu());
            _contextMenus.Add(GridSelectionState.CellsInColumn, new ContextMenu());
            _contextMenus.Add(GridSelectionState.Editing, new ContextMenu());
            _contextMenus.Add(GridSelectionState.EntireTable, new ContextMenu());

		}



		/// <summary>
		/// Order matters: the grid is read first, control columns are hidden before columns are
		/// sized, and events are wired after the grid is configured. Any failure is rethrown as
		/// ArgumentException carrying only the original message text.
		/// </summary>
		protected override void OnActivate()
		{
			try
			{
				_grid = (GridDataBoundGrid)workingSet.GetValue(_gridName);
                _gridUtility.Grid = _grid;

				//get the default grid width to use for the extra space column
				_extraCapacityColumnMinimum = _grid.DefaultColWidth;


				//Add the help
				if (workingSet.Contains(_gridHelpName))
				{
					_gridHelp = (GridHelp)workingSet.GetValue(_gridHelpName);
				}


                //we need to Resolve the headers now in order to cache exposed properties
                try
                {
                    // A failure while rewriting headers is swallowed, so activation goes on with
                    // the raw header text.
                    FormattingService service = new FormattingService();
                    foreach (GridBoundColumn column in _grid.GridBoundColumns)
                    {
                        column.HeaderText = service.ReplaceRawDescriptions(column.HeaderText);
                    }
                }
                catch { }
                
                if (workingSet.Contains(_controlColumnsName))
				{
					_controlColumns = (StringCollection)workingSet.GetValue(_controlColumnsName);
					HideControlColumns();
				}

				if (workingSet.Contains(_requiredColumnsName))
				{
					_requiredColumns = (StringCollection)workingSet.GetValue(_requiredColumnsName);
				}


                // Wrapped cells grow the row height to fit their content.
                _grid.Model.Options.WrapCell = true;
                _grid.Model.Options.WrapCellBehavior = GridWrapCellBehavior.ContentAutoHeight;
				AddEventHandlers();

				// Key is the grid's working-set name plus "_GridConfiguration", e.g.
				// "Grid_GridConfiguration" with the default name.
				workingSet.AddValue(String.Format("{0}_GridConfiguration", Grid), this);	//Indicates to other agents that this is the grid configuration agent for that particular grid
                #region Setting this code
                _selectionTimer.Tick += new EventHandler(_selectionTimer_Tick);
                _selectionTimer.Interval = 100; //tenth of a second
                _selectionTimer.Start();
#endregion
                // Columns are sized to content before any fill-column width is computed on later
                // resizes and width queries.
                ResizeColumnsToFit();
				ExtraCapacityVisibleColumn();

                //cr## uncheck this with select button on grid will not function proprerly
                if (_grid.Properties.RowHeaders)
                {
                    // Column 0 is then forced to RowHeaderWidth, 20 pixels by default.
                    _grid.AllowResizeToFit = false; //save a little time
                    _grid.Model.ColWidths[0] = _rowHeaderWidth;
                }

			}
			catch (Exception err)
			{
				throw new ArgumentException(String.Format("GridFacilities: Error attempting to retrieve or connect to grid component: {0}", err.Message));
			}
		}
        #endregion

        #region Properties

        /// <summary>
        /// Read in _grid_KeyDown; only affects Ctrl+A when the current cell is not editing.
        /// </summary>
        [CategoryAttribute("Agent Properties"),DescriptionAttribute("Set this to false if you do NOT want Ctrl+A to select All rows in the grid.  Set this to true if you do want this behavior.")]
        public bool SelectAll
        {
            get { return _selectAll; }
            set { _selectAll = value; }
        }

        /// <summary>
        /// Read only in OnActivate, so a change after activation has no effect.
        /// </summary>
        [CategoryAttribute("Agent Properties"), DescriptionAttribute("Gets or sets the width of the row header (default is 20 pixels)")]
        public int RowHeaderWidth
        {
            get { return _rowHeaderWidth; }
            set { _rowHeaderWidth = value; }
        }

        /// <summary>
        /// When false, the resize, width-query, width-changed and scroll handlers do nothing.
        /// </summary>
        [DescriptionAttribute("Gets or sets the fill last column value"),CategoryAttribute("Agent Properties")]
        public bool FillLastColumn
        {
            get { return _fillLastColumn; }
            set { _fillLastColumn = value; }
        }

        /// <summary>
        /// Looked up with NameToColIndex; if the name is not found the last visible column is used,
        /// and if the column is hidden the nearest visible column to its left is used.
        /// </summary>
        [CategoryAttribute("Agent Properties"), DescriptionAttribute("The MAPPINGNAME of the column to use when taking up extra space at the end of the grid.\r\nIf this is empty or the column is hidden, the last column will be used.")]
        public string BufferColumn
        {
            get { return _bufferColumn; }
            set { _bufferColumn = value; }
        }

        [DescriptionAttribute("The workingset name of the ControlColumns StringCollection"), CategoryAttribute("Agent Properties")]
        public string ControlColumns
        {
            get { return _controlColumnsName; }
            set { _controlColumnsName = value; }
        }

        [DescriptionAttribute("The workingset name of the RequiredColumns StringCollection"), CategoryAttribute("Agent Properties")]
        public string RequiredColumns
        {
            get { return _requiredColumnsName; }
            set { _requiredColumnsName = value; }
        }

        [DescriptionAttribute("The name of the grid that will be found in the workingset"), CategoryAttribute("Agent Properties")]
        public string Grid
        {
            get { return _gridName; }
            set { _gridName = value; }
        }

        [CategoryAttribute("Agent Properties"), DescriptionAttribute("The workingset name of the GridHelp object")]
        public string GridHelp
        {
            get { return _gridHelpName; }
            set { _gridHelpName = value; }
        }

        #endregion

        #region IGridFacilities Members

        /// <summary>
        /// Returns the state recorded by the last UpdateContextMenu, which can trail the real
        /// selection by up to one timer tick.
        /// </summary>
        public GridSelectionState GetSelectionState()
        {
            return _currentGridState;
        }

        /// <summary>
        /// All has no menu and returns null; a state with no entry also gives null from the
        /// Hashtable.
        /// </summary>
        public ContextMenu StateMenu(GridSelectionState state)
        {
            if (state == GridSelectionState.All) return null;
            return (ContextMenu)_contextMenus[state];
        }

        #region Setting this code
        /// <summary>
        /// Each target menu gets its own clone, so one item instance is never shared among menus. A
        /// separator is added only when the menu already has items, so no menu starts with one.
        /// </summary>
        public void AddToMenu(GridSelectionState state, MenuItem item, bool addSeparator)
        {
            if (item == null) return;

            if (state == GridSelectionState.All)
            {
                foreach (ContextMenu menu in _contextMenus.Values)
                {
                    MenuItem newItem = item.CloneMenu();
                    if (menu.MenuItems.Count > 0)
                    {
                        if (addSeparator)
                        {
                            menu.MenuItems.Add(new MenuItem("-"));
                        }
                    }

                    menu.MenuItems.Add(newItem);
                }
            }
            else
            {
                MenuItem newItem = item.CloneMenu();
                ContextMenu menu = (ContextMenu)_contextMenus[state];
                if (menu.MenuItems.Count > 0)
                {
                    if (addSeparator)
                    {
                        menu.MenuItems.Add(new MenuItem("-"));
                    }
                }

                menu.MenuItems.Add(newItem);
            }
        }

        /// <summary>
        /// Matches items by exact Text; only the first match in each menu changes.
        /// </summary>
        public void SetEnabledState(string text, bool state, GridSelectionState type)
        {
            if (type == GridSelectionState.All)
            {
                foreach (ContextMenu menu in _contextMenus.Values)
                {
                    SetEnabledState(menu, text, state);
                }
            }
            else
            {
                SetEnabledState(StateMenu(type), text, state);
            }
        }

        #endregion
        #region Agent Members
        /// <summary>
        /// The filter is removed first so PreFilterMessage stops being called; menus are disposed
        /// and the table cleared.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            
            if (disposing)
            {
                Application.RemoveMessageFilter(this);

                #region Setting this code
                _selectionTimer.Stop();
                _selectionTimer.Dispose();
#endregion
                if (_contextMenus != null && _contextMenus.Count > 0)
                {
                    foreach (ContextMenu menu in _contextMenus.Values)
                    {
                        menu.Dispose();
                    }
                    _contextMenus.Clear();
                }
            }
        }
        #endregion
        #endregion
        #region Event Handlers
        /// <summary>
        /// Only single-column hides (From == To) are checked; the grid column index goes through
        /// Binder.ColIndexToField to index GridBoundColumns.
        /// </summary>
        private void Model_ColsHiding(object sender, GridRowColHidingEventArgs e)
		{
			//don't allow hiding of required columns
			if (e.From == e.To)
			{
				int column = _grid.Binder.ColIndexToField(e.From);
				if (_requiredColumns != null && _requiredColumns.Contains(_grid.GridBoundColumns[column].MappingName))
				{
					e.Cancel = true;
				}
			}
		}

		/// <summary>
		/// Every row hide is cancelled.
		/// </summary>
		private void Model_RowsHiding(object sender, GridRowColHidingEventArgs e)
		{
			//don't allow hiding of rows at all
			e.Cancel = true;
		}

		/// <summary>
		/// Only a change starting at column 0 is clamped; a width of 12 there is raised to 20.
		/// </summary>
		private void Model_ColWidthsChanging(object sender, GridRowColSizeChangingEventArgs e)
		{
			//occurs when column widths are being changed, so this can be used to ensure that we don't allow column widths to go below a certain threshold
			if (e.From == 0 &&
				e.Values[e.From] < 20)
			{
                e.Values[e.From] = 20;
			}
		}

		/// <summary>
		/// With the fill column last: sums columns 0 through LastVisibleColumn()-1 and gives the
		/// fill column the rest plus half the default width, e.g. 800 client, 600 summed, default
		/// 64 gives 232. Otherwise: sums from start through the last visible column, removes the
		/// fill column's own width and gives it the remainder. Both results are floored at
		/// _extraCapacityColumnMinimum.
		/// </summary>
		private void _grid_Resize(object sender, System.EventArgs e)
		{
			//Keep the extra space column the correct width.

			if(_fillLastColumn && this.ExtraCapacityVisibleColumn() == this.LastVisibleColumn())
			{
                int totalWidth = (_grid.Model.ColCount <= 0) ? 0 : _grid.Model.ColWidths.GetTotal(0, _grid.Model.ColCount - (_grid.Model.ColCount - (this.LastVisibleColumn() - 1)));

				_grid.Model.ColWidths[this.ExtraCapacityVisibleColumn()] = _grid.ClientRectangle.Width - totalWidth + (_grid.DefaultColWidth / 2);	

				if(_grid.Model.ColWidths[this.ExtraCapacityVisibleColumn()] < _extraCapacityColumnMinimum)
				{
					_grid.Model.ColWidths[this.ExtraCapacityVisibleColumn()] = _extraCapacityColumnMinimum;
				}

				_grid.Refresh();
			}

			else if(_fillLastColumn && this.ExtraCapacityVisibleColumn() != this.LastVisibleColumn())
			{
				int	currExtraCapacityWidth = _grid.Model.ColWidths[this.ExtraCapacityVisibleColumn()];
				int start			= _grid.Properties.RowHeaders ? 0 : 1;
				int end				= _grid.Model.ColCount - (_grid.Model.ColCount - this.LastVisibleColumn());
                int totalWidth = (_grid.Model.ColCount <= 0) ? 0 : _grid.Model.ColWidths.GetTotal(start, end);
				totalWidth		   -= currExtraCapacityWidth;
				
				_grid.Model.ColWidths[this.ExtraCapacityVisibleColumn()] = _grid.ClientRectangle.Width - totalWidth;

				if(_grid.Model.ColWidths[this.ExtraCapacityVisibleColumn()] < _extraCapacityColumnMinimum)
				{
					_grid.Model.ColWidths[this.ExtraCapacityVisibleColumn()] = _extraCapacityColumnMinimum;
				}
			}
		}

		/// <summary>
		/// Same two calculations as _grid_Resize, but returned through e.Size with Handled set
		/// instead of stored, and the last-column case adds no half-width padding. Example: 800
		/// client with 750 in the other columns gives 50, then raised to a 64 floor.
		/// </summary>
		private void Model_QueryColWidth(object sender, GridRowColSizeEventArgs e)
		{
			if(_inQueryColumnWidth) return;
			_inQueryColumnWidth = true;

			if(_fillLastColumn && e.Index == this.ExtraCapacityVisibleColumn() && this.ExtraCapacityVisibleColumn() == this.LastVisibleColumn())
			{
                int totalWidth = (_grid.Model.ColCount <= 0) ? 0 : _grid.Model.ColWidths.GetTotal((_grid.Properties.RowHeaders ? 0 : 1 ), _grid.Model.ColCount - (_grid.Model.ColCount - (this.LastVisibleColumn() - 1)));
	
				e.Size = _grid.ClientRectangle.Width - totalWidth;

				if(e.Size < _extraCapacityColumnMinimum)
				{
					e.Size = _extraCapacityColumnMinimum;
				}

				e.Handled = true;
			}

			else if(_fillLastColumn && e.Index == this.ExtraCapacityVisibleColumn() && this.ExtraCapacityVisibleColumn() != this.LastVisibleColumn())
			{
				int	currExtraCapacityWidth = _grid.Model.ColWidths[this.ExtraCapacityVisibleColumn()];
				int start			= _grid.Properties.RowHeaders ? 0 : 1;
				int end				= _grid.Model.ColCount - (_grid.Model.ColCount - this.LastVisibleColumn());
                int totalWidth = (_grid.Model.ColCount <= 0) ? 0 : _grid.Model.ColWidths.GetTotal(start, end);
				totalWidth		   -= currExtraCapacityWidth;
				
				e.Size = _grid.ClientRectangle.Width - totalWidth;

				if(e.Size < _extraCapacityColumnMinimum)
				{
					e.Size = _extraCapacityColumnMinimum;
				}

				e.Handled = true;
			}

			_inQueryColumnWidth = false;
		}

        #region Setting this code
        /// <summary>
        /// Catches selection changes that do not pass through the mouse handlers, such as keyboard
        /// selection; UpdateContextMenu reads the state again and records it.
        /// </summary>
        private void _selectionTimer_Tick(object sender, EventArgs e)
        {
            GridSelectionState newState = _gridUtility.CheckState();
            if (_currentGridState != newState)
            {
                UpdateContextMenu();
            }

            if (!_resized)
            {
                _resized = true;
            }
        }

        /// <summary>
        /// A right click inside the selection saved on the last mouse move puts those ranges back,
        /// so the click does not collapse a multi-selection, then picks the menu for the resulting
        /// state.
        /// </summary>
        private void _grid_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                int row = 0;
                int col = 0;
                _grid.PointToRowCol(new Point(e.X, e.Y), out row, out col);

                GridRangeInfo cell = GridRangeInfo.Cell(row, col);

                bool active = false;
                foreach (GridRangeInfo range in _list)
                {
                    if (range.Contains(cell))
                    {
                        active = true;
                        break;
                    }
                }
                if (active)
                {
                    _grid.Selections.Ranges.Clear();
                    foreach (GridRangeInfo range in _list)
                    {
                        _grid.Selections.Ranges.Add(range);
                    }
                }

                UpdateContextMenu();
            }
        }

        /// <summary>
        /// The copy is refreshed on every move, so it holds the selection as it was just before a
        /// click.
        /// </summary>
        private void _grid_MouseMove(object sender, MouseEventArgs e)
        {
            if (_grid == null) return;
            _list.Clear();

            foreach (GridRangeInfo range in _grid.Selections.Ranges)
            {
                _list.Add(range);
            }

            UpdateContextMenu();
        }

        /// <summary>
        /// Restores the saved ranges again on release, without changing the menu.
        /// </summary>
        private void _grid_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                int row = 0;
                int col = 0;
                _grid.PointToRowCol(new Point(e.X, e.Y), out row, out col);

                GridRangeInfo cell = GridRangeInfo.Cell(row, col);

                bool active = false;
                foreach (GridRangeInfo range in _list)
                {
                    if (range.Contains(cell))
                    {
                        active = true;
                        break;
                    }
                }
                if (active)
                {
                    _grid.Selections.Ranges.Clear();
                    foreach (GridRangeInfo range in _list)
                    {
                        _grid.Selections.Ranges.Add(range);
                    }
                }
            }
        }

#endregion

        /// <summary>
        /// Gives the editing control the grid's current state menu, so a right click inside the
        /// editor shows the same menu.
        /// </summary>
        private void _grid_CurrentCellStartEditing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			if (_grid != null && _grid.CurrentCell != null && _grid.CurrentCell.Renderer != null && _grid.CurrentCell.Renderer.Control != null)
			{
				_grid.CurrentCell.Renderer.Control.ContextMenu = _grid.ContextMenu;
			}
		}
        /// <summary>
        /// Repaints so the fill column is redrawn at its computed width.
        /// </summary>
        private void Model_ColWidthsChanged(object sender, GridRowColSizeChangedEventArgs e)
        {
            if (_fillLastColumn)
            {
                _grid.Refresh();
            }
        }

		private void _grid_HorizontalScroll(object sender, System.Windows.Forms.ScrollEventArgs e)
		{
			if(_fillLastColumn)
			{
				 _grid.Refresh();
			}
		}

		/// <summary>
		/// Ctrl+A selects rows 1 through RowCount+1, only in the two multi-select list box modes.
		/// While editing, Ctrl+A instead sets SelectionStart 0 and a very large SelectionLength
		/// through reflection, for any editor that has both properties, so the whole text is
		/// selected.
		/// </summary>
		private void _grid_KeyDown(object sender, KeyEventArgs e)
		{
			if(e.KeyCode == (Keys)F1)
			{
				_f1Pressed = true;
			}

			else if(e.KeyCode == Keys.A && e.Control && _selectAll && !_grid.CurrentCell.IsEditing)
			{
				if(_grid.ListBoxSelectionMode == SelectionMode.MultiSimple || _grid.ListBoxSelectionMode == SelectionMode.MultiExtended)
				{
					_grid.Selections.Clear();
					_grid.Selections.Add(GridRangeInfo.Rows(1,_grid.Model.RowCount + 1));
					_grid.Refresh();
				}
			}
			else if(e.KeyCode == Keys.A && e.Control && _grid.CurrentCell.IsEditing && _grid.CurrentCell.Renderer != null)
			{
				Control c = _grid.CurrentCell.Renderer.Control;
				System.Reflection.PropertyInfo selectionStartProperty	= c.GetType().GetProperty("SelectionStart");
				System.Reflection.PropertyInfo selectionLengthProperty	= c.GetType().GetProperty("SelectionLength");
				if(selectionStartProperty != null && selectionLengthProperty != null)
				{
					selectionStartProperty.SetValue(c, 0, null);
					selectionLengthProperty.SetValue(c, 10000000, null);
				}
			}
		}

		/// <summary>
		/// Key events sent to the current cell also set the F1 flag.
		/// </summary>
		private void _grid_CurrentCellKeyDown(object sender, KeyEventArgs e)
		{
			if(e.KeyCode == (Keys)F1)
			{
				_f1Pressed = true;
			}
		}


		/// <summary>
		/// Delete is swallowed in a currency box while editing; on a check box cell it sets the
		/// value to false.
		/// </summary>
		private void _grid_CurrentCellKeyDownHandleDeleteKey(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete && (_grid.CurrentCell.Renderer != null))
			{
				if (_grid.CurrentCell.Renderer.Control is GridCurrencyTextBox && _grid.CurrentCell.IsEditing)
				{
					e.Handled = true;
				}
				else if(_grid.CurrentCell.Renderer is GridCheckBoxCellRenderer)
				{
					e.Handled = true;
					_grid.Model[_grid.CurrentCell.RowIndex,_grid.CurrentCell.ColIndex].CellValue = false;
				}
			}
		}


        /// <summary>
        /// F1 uses the current cell's column, any other request uses the column under the mouse.
        /// The flag is captured and cleared before the -1 early return, so an old F1 cannot steer a
        /// later request. Every ColumnHelp entry whose name maps to the column is shown, with no
        /// break after the first match.
        /// </summary>
        private void _grid_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			//show the help window for the selected cell

			if(_gridHelp != null)
			{
				int colIndex = -1;

				if(_f1Pressed)
				{
					colIndex = _grid.CurrentCell.ColIndex;
				}
				else
				{
					colIndex = this.GetColumnIndex(hlpevent.MousePos);
				}

                bool f1wasPressed = _f1Pressed;
                _f1Pressed = false;

				if(colIndex == -1) return;
				
				foreach(ColumnHelp help in _gridHelp.ColumnHelp)
				{
					if(colIndex == _grid.DataBoundGridModel.NameToColIndex(help.ColumnName))
					{
						//We could conceivably cache these because theoretically we may reference the same object over and over again.  

						//BUT the downside of that is that we won't be able to refresh any changed content including queries with a reference to a view service if that is possible.  This api is most appropriate for applications operating within the desktop

						if(help.HelpType == Sage.Windows.Forms.AOF.GridHelp.HelpFileType.CustomHelpWindow)
						{
							_window = new PopupHelpWindow(hlpevent.MousePos, help.HelpFile, help.HelpPage);
							_window.Show();
						}
						else
						{
                            WinHelpProvider wh = new WinHelpProvider(_grid, help.HelpFile, false);
							if(f1wasPressed)
							{	
                                // With F1, the popup is placed at the center of the current row's
                                // cell in that column, in screen coordinates.
                                Rectangle rect = _grid.GetCellRenderer(_grid.CurrentCell.RowIndex, colIndex).GetCellClientRectangle(_grid.CurrentCell.RowIndex, colIndex, _grid.Model[_grid.CurrentCell.RowIndex,colIndex], true);
								Point cellCenter = new Point((rect.Left + rect.Right) / 2, (rect.Top + rect.Bottom) / 2);
                                cellCenter = _grid.PointToScreen(cellCenter);

								wh.SetPopupPos((ushort)(cellCenter.X), (ushort)(cellCenter.Y));
							}

							wh.MajorID = Convert.ToUInt16(help.MajorID);
							wh.ShowPopupHelp(Convert.ToUInt16(help.MinorID));
						}
					
						hlpevent.Handled = true;
                    }
				}
			}
		}

		
		//reset column widths when the datasource changes
		private void Binder_DataSourceChanged(object sender, EventArgs e)
		{
			this.ResizeColumnsToFit();
		}


		/// <summary>
		/// A right click sets SortBehavior to None so it does not sort. The original value is saved
		/// only when not already suppressed, and the next other click restores it.
		/// </summary>
		private void _grid_CellClick(object sender, GridCellClickEventArgs e)
		{
			//suppress sorting if the column is right-clicked on

			if(!_sortingSet)
			{
				_sorting = _grid.SortBehavior;
			}

			if(e.MouseEventArgs.Button == MouseButtons.Right)
			{
				_grid.SortBehavior = GridSortBehavior.None;
				_sortingSet = true;
			}
			else
			{
				_grid.SortBehavior = _sorting;
				_sortingSet = false;
			}
		}

        #endregion
        #region Methods
        #region Setting this code
        /// <summary>
        /// Uses as, so a state with no menu sets the grid's ContextMenu to null.
        /// </summary>
        private void UpdateContextMenu()
        {
            GridSelectionState state = _gridUtility.CheckState();
            if (_grid != null)
            {
                _currentGridState = state;
                _grid.ContextMenu = _contextMenus[_currentGridState] as ContextMenu;
            }
        }

        /// <summary>
        /// Stops at the first item whose Text equals the given text exactly.
        /// </summary>
        private static void SetEnabledState(ContextMenu menu, string text, bool state)
        {
            foreach (MenuItem item in menu.MenuItems)
            {
                if (item.Text == text)
                {
                    item.Enabled = state;
                    break;
                }
            }
        }
#endregion
        /// <summary>
        /// NoShrinkSize only widens columns and IncludeHeaders counts header text; also runs each
        /// time the data source changes.
        /// </summary>
        private void ResizeColumnsToFit()
		{
			//resize all columns to fit their contents

			if(_grid == null) return;

			_grid.Model.Cols.Size.ResizeToFit(GridRangeInfo.Table(), GridResizeToFitOptions.NoShrinkSize | GridResizeToFitOptions.IncludeHeaders);

			_grid.Refresh();

         }


		/// <summary>
		/// Scans down from ColCount and stops before 0. With ColCount 5 and columns 5 and 4 hidden
		/// it returns 3; if none from 1 up is visible it returns ColCount.
		/// </summary>
		private int LastVisibleColumn()
		{
			//return the index of the last visible column

			int last = _grid.Model.ColCount;
            bool[] hidden = _grid.Model.HideCols.GetRange(0, _grid.Model.ColCount);

			for(int i = _grid.Model.ColCount; i != 0; i--)
			{
				if(!hidden[i])
				{
					last = i;
					break;
				}
			}

			return last;
		}



		/// <summary>
		/// Starts at the BufferColumn index, or ColCount when BufferColumn is empty. A name not
		/// found (-1) falls back to LastVisibleColumn; otherwise it walks left to the first visible
		/// column, e.g. buffer at 4 hidden and 3 visible gives 3.
		/// </summary>
		private int ExtraCapacityVisibleColumn()
		{
			//return the index of the column that takes up the extra space

			int last = _grid.Model.ColCount;

			//lets see if we can find the filler column
			if(_bufferColumn.Length != 0)
			{
				last = _grid.DataBoundGridModel.NameToColIndex(_bufferColumn);
			}

			int ret = last;
			if(ret == -1)	return LastVisibleColumn();
            bool[] hidden = _grid.Model.HideCols.GetRange(0, _grid.Model.ColCount);

			for(int i = last; i != 0; i--)
			{
				if(!hidden[i])
				{
					ret = i;
					break;
				}
			}

			return ret;
		}



		/// <summary>
		/// Reads the current hide flags, sets the translated control columns and writes everything
		/// back in one SetRange, so columns already hidden stay hidden.
		/// </summary>
		private void HideControlColumns()
		{
			//hide the given control columns
            bool[] hideCols = _grid.Model.HideCols.GetRange(0, _grid.Model.ColCount);
			ArrayList colList = _gridUtility.TranslateNamesToIds(_controlColumns);
			foreach(int i in colList)
			{
				hideCols[i] = true;
			}

            _grid.Model.HideCols.SetRange(0, _grid.Model.ColCount, hideCols, true);
			_grid.Refresh();
            _grid.Update();
		}


		/// <summary>
		/// Y is forced to 1 so the test hits the header row; each header cell from 0 through
		/// ColCount is tested, and -1 means the point is over no column.
		/// </summary>
		private int GetColumnIndex(Point pt)
		{
			//translate a screen point to a grid column

			Point pointToCell = _grid.GridPointToClient(pt);

			pointToCell.Y = 1;


			for(int i = 0; i < _grid.Model.ColCount + 1; i++)
			{
				GridStyleInfo style = _grid.Model.ColStyles[i];

				Rectangle rect = _grid.GetCellRenderer(0, i).GetCellClientRectangle(0, i, style, true);

				if(rect.Contains(pointToCell))
				{
					return i;
				}
			}


			return -1;
		}
		#region Setting This Code
		/// <summary>
		/// Two handlers share CurrentCellKeyDown: one sets the F1 flag, the other handles Delete.
		/// The message filter sees keys sent to the grid's child controls.
		/// </summary>
		private void AddEventHandlers()
        {

            _grid.CellClick += new GridCellClickEventHandler(_grid_CellClick);
			_grid.CurrentCellStartEditing += new System.ComponentModel.CancelEventHandler(_grid_CurrentCellStartEditing);
			_grid.MouseDown += new MouseEventHandler(_grid_MouseDown);
			_grid.MouseUp += new MouseEventHandler(_grid_MouseUp);
			_grid.MouseMove += new MouseEventHandler(_grid_MouseMove);
			_grid.HelpRequested += new System.Windows.Forms.HelpEventHandler(_grid_HelpRequested);
			_grid.KeyDown += new KeyEventHandler(_grid_KeyDown);
			_grid.CurrentCellKeyDown += new KeyEventHandler(_grid_CurrentCellKeyDown);
			_grid.CurrentCellKeyDown += new KeyEventHandler(_grid_CurrentCellKeyDownHandleDeleteKey);
			_grid.Binder.DataSourceChanged += new EventHandler(Binder_DataSourceChanged);
			_grid.Model.QueryColWidth += new GridRowColSizeEventHandler(Model_QueryColWidth); 
			_grid.Model.ColWidthsChanging +=new GridRowColSizeChangingEventHandler(Model_ColWidthsChanging);
			_grid.Resize += new EventHandler(_grid_Resize);
			_grid.Model.ColWidthsChanged +=new GridRowColSizeChangedEventHandler(Model_ColWidthsChanged);
			_grid.HorizontalScroll +=new ScrollEventHandler(_grid_HorizontalScroll);
			_grid.Model.ColsHiding += new GridRowColHidingEventHandler(Model_ColsHiding);
			_grid.Model.RowsHiding += new GridRowColHidingEventHandler(Model_RowsHiding);
            Application.AddMessageFilter(this);
        }
		#endregion
		#endregion
        #region Setting this code
        /// <summary>
        /// Sets the F1 flag for key-down on any window whose parent control is the grid. Any
        /// exception, including for a handle with no Control, is swallowed, and false lets every
        /// message continue normal dispatch.
        /// </summary>
        public bool PreFilterMessage(ref Message m)
        {
            try
            {
                Control control = Control.FromHandle(m.HWnd);
                if (m.Msg == WM_KEYDOWN && control.Parent == _grid)
                {
                    if ((int)m.WParam == F1)
                    {
                        _f1Pressed = true;
                    }
                }
            }
            catch { }
            return false;
        }

        #endregion
    }
}
