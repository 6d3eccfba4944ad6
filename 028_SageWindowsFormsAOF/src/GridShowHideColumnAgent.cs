using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;
using Sage.Messaging;
using Sage.AOF;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// This agent Adds show/hide column functionality to the grid.  
	/// Sets up the menu items for showing and hiding columns and
	/// provides a dialog
	/// </summary>
	[Description("Adds show/hide column functionality to the grid.  Sets up the menu items for showing and hiding columns and provides a dialog"), Category("Grid")]
	[AgentTargets("HideColumns, ShowColumns, HideColumnsUpdateUI, ShowColumnsUpdateUI, HideShowColumnsDialog")]
	public class GridShowHideColumnAgent : Agent
	{
		public struct Commands
		{
			public const string HideColumns = "HideColumns";
			public const string ShowColumns = "ShowColumns";
			public const string HideColumnsUpdateUI = "HideColumnsUpdateUI";
			public const string ShowColumnsUpdateUI = "ShowColumnsUpdateUI";
			public const string HideShowColumnsDialog = "HideShowColumnsDialog";
		}

		private string _gridName = "Grid";
		private Syncfusion.Windows.Forms.Grid.GridDataBoundGrid _grid;
		private IGridFacilities _gridConfiguration;
		private string _controlColumnsName = "ControlColumns";
		private StringCollection _controlColumns;
		private string _requiredColumnsName = "RequiredColumns";
		private StringCollection _requiredColumns;
		private GridUtility _gridUtility = new GridUtility();
		private CommandState _showColumnCommand = new CommandState();
		private CommandState _hideColumnCommand = new CommandState();

		protected override void OnActivate()
		{
			try
			{
				_grid = (Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)workingSet.GetValue(_gridName);
				// The configuration key is built from the Grid property, so setting Grid changes
				// both lookups.
				_gridConfiguration = (IGridFacilities)workingSet.GetValue(Grid + "_" + "GridConfiguration");

				// Control and required column collections are optional. When the key is absent the
				// field stays null.
				if(workingSet.Contains(_controlColumnsName))
				{
					_controlColumns = (StringCollection)workingSet.GetValue(_controlColumnsName);
				}
				if(workingSet.Contains(_requiredColumnsName))
				{
					_requiredColumns = (StringCollection)workingSet.GetValue(_requiredColumnsName);
				}
				_gridUtility.Grid = _grid;
				AddMenuItems();
				AddEventHandlers();
			}
			catch(Exception e)
			{
				// Any failure while getting the grid, configuration or collections is rethrown as
				// ArgumentException, keeping only the inner message.
				throw new ArgumentException("GridShowHideColumn: Error attempting to retrieve or connect to grid component or the grid configuration component: " + e.Message);
			}
		}

		#region Commands

		[CommandText("Hide/Show Columns"), CommandToolTip("Displays the hide/show columns dialog")]
		protected void HideShowColumnsDialog(IMessageTypeDescriptorReader reader, object argument)
		{
			// Reset first, so the flag ends up reflecting only the current selection.
			_hideColumnCommand.Enabled = false;
			CheckHideColumnEligibility();
			
			OnHideShowColumns(argument, new EventArgs());
		}

		[CommandText("&Hide Column(s)"), CommandToolTip("Hides the selected columns")]
		protected void HideColumns(IMessageTypeDescriptorReader reader, object argument)
		{
			OnHideColumns(argument, new EventArgs());
		}

		[CommandText("&Show Column(s)"), CommandToolTip("Shows the hidden columns within the current selection")]
		protected void ShowColumns(IMessageTypeDescriptorReader reader, object argument)
		{
			OnShowColumns(argument, new EventArgs());
		}

		[CommandState("ShowColumns")]
		protected string ShowColumnsUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			_showColumnCommand.Enabled = false;
			CheckShowColumnEligibility();

			// The command state is serialized into the response XML under the parameter name
			// "CommandState".
			string serializedCommand = SettingsCoordinator.GenericSerialize(_showColumnCommand);
			string messageId = reader.MessageId;
			SuccessResponse response = new SuccessResponse(messageId);
			response.ReturnParams.Add(new ReturnParam("CommandState", serializedCommand, "Sage.AOF.CommandState"));
			return response.Xml;
		}

		[CommandState("HideColumns")]
		protected string HideColumnsUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			GridSelectionState gridSelectionState = _gridUtility.CheckState();
			// Enabled whenever one or more columns are selected. Required columns are not checked
			// here, unlike CheckHideColumnEligibility.
			if(gridSelectionState == GridSelectionState.OneColumn || gridSelectionState == GridSelectionState.MultipleColumns) 
				_hideColumnCommand.Enabled = true;
			else 
				_hideColumnCommand.Enabled = false;	
			string serializedCommand = SettingsCoordinator.GenericSerialize(_hideColumnCommand);
			string messageId = reader.MessageId;
			SuccessResponse response = new SuccessResponse(messageId);
			response.ReturnParams.Add(new ReturnParam("CommandState", serializedCommand, "Sage.AOF.CommandState"));
			return response.Xml;
		}
		#endregion

		#region Properties
		[Description("The name of the grid that will be found in the workingset"), Category("Agent Properties")]
		public string Grid
		{
			get{return _gridName;}
			set{_gridName = value;}
		}

		[Description("The workingset name of the ControlColumns ArrayList"), Category("Agent Properties")]
		public string ControlColumns
		{
			get{return _controlColumnsName;}
			set{_controlColumnsName = value;}
		}
		
		[Description("The workingset name of the RequiredColumns ArrayList"), Category("Agent Properties")]
		public string RequiredColumns
		{
			get{return _requiredColumnsName;}
			set{_requiredColumnsName  = value;}
		}
		#endregion

		#region Event Handlers
		private void OnHideColumns(object sender, EventArgs e)
		{
			if(_grid == null) return;
			try
			{
				// Begin and commit always come in pairs. The commit sits in the finally block so
				// an exception cannot leave the transaction open.
				_grid.Model.CommandStack.BeginTrans("Hide columns");				

				if(_gridUtility.CheckState() == GridSelectionState.OneColumn)
				{
					// Only required columns are skipped when exactly one column is selected.
					if(!_gridUtility.IsInCollection(_gridUtility.GetSelectedColumn(), _requiredColumns))
					{
						_grid.Model.HideCols.SetRange(_gridUtility.GetSelectedColumn(), _gridUtility.GetSelectedColumn(), true);
						_grid.Refresh();
					}
				}
				else if(_gridUtility.CheckState() == GridSelectionState.MultipleColumns)
				{
					// Hidden flags are read as one array, edited, then written back with one
					// SetRange, so the whole change is a single undoable step.
					bool[] hiddenColumns = _grid.Model.HideCols.GetRange(0, _grid.Model.ColCount);
					ArrayList columnIndexArray = _gridUtility.GetSelectedColumns();
					foreach(int index in columnIndexArray)
					{
						// Unlike the single-column branch, this branch also skips control columns.
						if(! _gridUtility.IsInCollection(index, _controlColumns) && ! _gridUtility.IsInCollection(index, _requiredColumns))
						{
							hiddenColumns[index] = true;
						}
					}
					_grid.Model.HideCols.SetRange(0, _grid.Model.ColCount, hiddenColumns, false);
					_grid.Refresh();
					_grid.Update();
				}
			}
			finally
			{
				_grid.Model.CommandStack.CommitTrans();
			}
		}

		private void OnShowColumns(object sender, EventArgs e)
		{
			if(_grid == null) return;
			try
			{
				_grid.Model.CommandStack.BeginTrans("Show columns");				
				bool[] hiddenColumns = _grid.Model.HideCols.GetRange(0, _grid.Model.ColCount);
				ArrayList columnIndexArray = _gridUtility.GetSelectedColumns();
				foreach(int index in columnIndexArray)
				{
					// Control columns stay hidden even when they fall inside the selection being
					// shown.
					if(! _gridUtility.IsInCollection(index, _controlColumns))
					{
						hiddenColumns[index] = false;
					}
				}
				_grid.Model.HideCols.SetRange(0, _grid.Model.ColCount, hiddenColumns, false);
				_grid.Refresh();
				_grid.Update();
			}
			finally
			{
				_grid.Model.CommandStack.CommitTrans();
			}
		}

		/// <summary>
		/// Enabled states are recomputed on every mouse move, mouse down and key press, so the
		/// context menu matches the current selection.
		/// </summary>
		private void _grid_MouseMove(object sender, MouseEventArgs e)
		{
			CheckShowAndHideColumnEligibility();
		}
		
		private void _grid_MouseDown(object sender, MouseEventArgs e)
		{
			CheckShowAndHideColumnEligibility();
		}

		private void _grid_KeyPress(object sender, KeyPressEventArgs e)
		{
			CheckShowAndHideColumnEligibility();
		}

		/// <summary>
		/// This method creates the dialog and initializes it based on the
		/// state of the grid and calls the ProcessDialog method
		/// if the user Presses the OK button.
		/// </summary>
		/// <param name="sender">The object that raised this event</param>
		/// <param name="e">The event arguments</param>
		private void OnHideShowColumns(object sender, EventArgs e)
		{
			if(_grid == null) return;
			ShowHideColumnsDialog dialog = new ShowHideColumnsDialog();	
			SetupDialog(dialog);

			if(dialog.ShowDialog() == DialogResult.OK)
			{
				ProcessDialog(dialog);
			}
		}
		#endregion

		#region Misc Methods
		/// <summary>
		/// This method adds the grid show hide menu item to the 
		/// menu of the grid.
		/// </summary>
		private void AddMenuItems()
		{ 
			MenuItem hideColumnOneMenuItem = new MenuItem(StringTable.GetString("HideColumn"), new EventHandler(OnHideColumns));
			MenuItem hideColumnMenuItem = new MenuItem(StringTable.GetString("HideColumns"), new EventHandler(OnHideColumns));
			MenuItem showColumnMenuItem = new MenuItem(StringTable.GetString("ShowHiddenColumns"), new EventHandler(OnShowColumns));
			MenuItem hideMenuItem = new MenuItem(StringTable.GetString("HideShowColumns"), new EventHandler(OnHideShowColumns));

			// The last argument differs for the MultipleColumns Hide item, which is passed false
			// while the others pass true.
			_gridConfiguration.AddToMenu(GridSelectionState.OneColumn, hideColumnOneMenuItem, true);
			_gridConfiguration.AddToMenu(GridSelectionState.OneColumn, hideMenuItem, true);
			_gridConfiguration.AddToMenu(GridSelectionState.MultipleColumns, showColumnMenuItem, true);
			_gridConfiguration.AddToMenu(GridSelectionState.MultipleColumns, hideColumnMenuItem, false);
			_gridConfiguration.AddToMenu(GridSelectionState.MultipleColumns, hideMenuItem, true);
			_gridConfiguration.AddToMenu(GridSelectionState.EntireTable, showColumnMenuItem, true);
			_gridConfiguration.AddToMenu(GridSelectionState.EntireTable, hideMenuItem, true);
		}

		private void AddEventHandlers()
		{
			_grid.MouseDown += new MouseEventHandler(_grid_MouseDown);
			_grid.MouseMove += new MouseEventHandler(_grid_MouseMove);
			_grid.KeyPress += new KeyPressEventHandler(_grid_KeyPress);
		}
		
		/// <summary>
		/// This method initializes the dialog based on the
		/// current state of the grid.
		/// </summary>
		/// <param name="dialog">The show/hide column dialog</param>
		private void SetupDialog(ShowHideColumnsDialog dialog)
		{
			if(_grid == null)
			{
				return;
			}
				
			ArrayList visibleIndexes = _gridUtility.GetVisibleColumnIndexes();
			StringCollection fullList = new StringCollection();
			StringCollection checkList = new StringCollection();

			// Columns are 1-based here; column 0 is the row header.
			for(int i = 1; i < _grid.Model.ColCount+1; i++)
			{
				string columnName = _grid.Model[0,i].Text;
				// Columns with an empty header, control columns and required columns are left out
				// of the dialog, so the user can never toggle them there.
				if(columnName.Length != 0 && ! _gridUtility.IsInCollection(i, _controlColumns) && ! _gridUtility.IsInCollection(i, _requiredColumns))
				{
					if(visibleIndexes.Contains(i))
					{
						checkList.Add(columnName);
					}
					fullList.Add(columnName);
				}
			}

			dialog.FullList = fullList;
			dialog.CheckedList = checkList;
			dialog.UpdateUIList();
		}

		/// <summary>
		/// This method processes the dialog after the use Presses
		/// the OK button and makes all the unchecked items in the dialog
		/// phantom'd.
		/// </summary>
		/// <param name="dialog">The show/hide column dialog</param>
		private void ProcessDialog(ShowHideColumnsDialog dialog)
		{
			if(_grid == null)
			{
				return;
			}
			try
			{
				// Every change the dialog makes goes into one undo step, committed in the finally
				// block even if an exception is thrown.
				_grid.Model.CommandStack.BeginTrans("Show columns");				
				// The name-to-index lookup is rebuilt first because columns may have been moved or
				// renamed since it was last built.
				_gridUtility.RebuildColumnNameHash();
				
				// Takes ColCount + 1 entries because header names are read from columns 1 to
				// ColCount and index 0 is the row header column. For example, with 5 data columns
				// the array has 6 flags.
				bool[] phantomList = _grid.Model.HideCols.GetRange(0, _grid.Model.ColCount + 1);
				foreach(string column in dialog.FullList)
				{
					int index = _gridUtility.GetColumnIndex(column);
					// A column that is unchecked in the dialog becomes hidden. Columns left out of
					// FullList keep their current flag.
					bool hidden = (! dialog.CheckedList.Contains(column));
					phantomList[index] = hidden;
				}
				_grid.Model.HideCols.SetRange(0, _grid.Model.ColCount + 1, phantomList, false);
				_grid.Refresh();
			}
			finally
			{
				_grid.Model.CommandStack.CommitTrans();
			}
		}

		private void CheckShowAndHideColumnEligibility()
		{
			CheckShowColumnEligibility();
			CheckHideColumnEligibility();
		}

		private void CheckHideColumnEligibility()
		{
			if(_grid == null)
			{
				return;
			}
			
			bool anyHideableCells = false;
			GridSelectionState state = _gridConfiguration.GetSelectionState();
			if(state == GridSelectionState.MultipleColumns || state == GridSelectionState.OneColumn)
			{
				//we are here only if the state of the grid is in multiple columns state or one column state
				//iterate through all selected columns and if all of them are not present in the required column list
				//then we set the anyHideableCells to true
				GridRangeInfoList selectedCols = _grid.Selections.GetSelectedCols(true, true);
				foreach(GridRangeInfo range in selectedCols)
				{
					if(range.IsCols)
					{
						int top;
						int ptrColumn;
						bool found = range.GetFirstCell(out top, out ptrColumn);
						// Stops as soon as one selected column is not required; the enabled flag
						// then holds the answer for this selection.
						while(found)
						{
							anyHideableCells = ! _gridUtility.IsInCollection(ptrColumn, _requiredColumns);
							if(anyHideableCells)
							{
								break;
							}
							int currentPtrColumn = ptrColumn;
							found = range.GetNextCell(ref top, ref ptrColumn); 
							// Stops when the column pointer does not move forward, so a cell
							// iterator that stays on one column cannot loop forever.
							if(currentPtrColumn >= ptrColumn) break;
						}
						if(anyHideableCells) break;
					}
					 
				}
			}
			_hideColumnCommand.Enabled = anyHideableCells;
			_gridConfiguration.SetEnabledState(StringTable.GetString("HideColumns"), anyHideableCells, GridSelectionState.MultipleColumns);
			_gridConfiguration.SetEnabledState(StringTable.GetString("HideColumn"), anyHideableCells, GridSelectionState.OneColumn);
		}

		private void CheckShowColumnEligibility()
		{
			if(_grid == null)
			{
				return;
			}
			
			bool anyHiddenCells = false;
			GridSelectionState state = _gridConfiguration.GetSelectionState();
			if(state == GridSelectionState.MultipleColumns || state == GridSelectionState.EntireTable)
			{
				//for any column selection, we repeatedly examine GridRangeInfo
				//for each column selection, check whether atleast one cell in the column is hidden
				foreach(GridRangeInfo range in _grid.Selections)
				{
					if(range.IsCols || range.IsTable)
					{
						int left = range.Left;
						int right = range.Right;

						// A whole-table selection gives no usable column bounds, so columns 1
						// through ColCount are checked instead.
						if(range.IsTable)
						{
							//if it is a table range, define our left and right col boundaries
							//as the entire column range
							left = 1;
							right = _grid.Model.ColCount;
						}
						// Snapshot of the hidden flags from left to right; the list is indexed by
						// col - left, so left maps to position 0.
						ArrayList columnsList = new ArrayList(_grid.Model.HideCols.GetRange(left, right));
						if(columnsList.Contains(true))
						{
							//atleast one hidden column in this GridRangeInfo
							//set our flag to true
							anyHiddenCells = true;

							//we must check whether
							//the entire range contains only control columns that are hidden
							//if this happens, we donot enable "show hidden columns"
							int totalHiddenCells = 0;
							int totalHiddenControlCells = 0;
							// The loop runs from left through right, so the column at index
							// right is counted too.
							for(int col=left;col <= right;col++)
							{
								if((bool)columnsList[col - left] == true && _gridUtility.IsInCollection(col, _controlColumns))
								{
									totalHiddenControlCells++;
								}
								if((bool)columnsList[col - left] == true)
								{
									totalHiddenCells++;
								}
							}
							// When every hidden column in this range is a control column, "show
							// hidden columns" is not enabled for that range.
							if(totalHiddenCells == totalHiddenControlCells)
							{
								//all our hidden cells happen to be control cells
								//so lets just deselect the anyHiddenCells flag
								anyHiddenCells = false;
							}
						}
					}
				}
			}
			_showColumnCommand.Enabled = anyHiddenCells;
			_gridConfiguration.SetEnabledState(StringTable.GetString("ShowHiddenColumns"), anyHiddenCells, GridSelectionState.MultipleColumns);
			_gridConfiguration.SetEnabledState(StringTable.GetString("ShowHiddenColumns"), anyHiddenCells, GridSelectionState.EntireTable);
		}
		#endregion
	}
}
