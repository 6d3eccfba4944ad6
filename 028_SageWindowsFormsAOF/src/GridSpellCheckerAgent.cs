/*
 * Connects spell checking to a grid that it looks up in the working set by name. OnActivate
 * resolves the grid, its configuration, an optional settings coordinator and an optional
 * control-column list. It then adds an F7 spelling menu item when foreground checking is on, and
 * builds a GridSpellCheckEngine when background checking is on. Grid and model events feed into
 * the engine: they recompute word positions, restart checking after layout changes, or apply
 * auto-corrections. Mouse events run UpdateMenus, which rebuilds the column list passed to the
 * spelling dialog and sets the command state reported to the messaging layer.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Xml.Serialization;

using Syncfusion.Windows.Forms.Grid;
using Sage.AOF;
using Sage.Messaging;
using Sage.Windows.Forms;
using Sage.Windows.Forms.AOF;
using Sage.Windows.Forms.AOF.Design;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Grid agent that handles all aspects of spell checking.
	/// </summary>
	[AgentTargets("SpellingDialog, SpellingDialogUpdateUI")]
	[Description("Adds background and foreground spell checking support to the grid")]
	[Category("Grid")]
	public partial class GridSpellCheckerAgent: Agent
	{
		/// <summary>
		/// Command name constants.
		/// </summary>
		public struct Commands
		{
			/// <summary>
			/// SpellingDialog commands name.
			/// </summary>
			public const string SpellingDialog = "SpellingDialog";
			/// <summary>
			/// SpellingDialogUpdateUI commands name.
			/// </summary>
			public const string SpellingDialogUpdateUI = "SpellingDialogUpdateUI";		
		}

		GridDataBoundGrid _grid;
		IGridFacilities _gridConfiguration;
		GridUtility _gridUtility;
		string _gridName;
		string _controlColumnsName;
		StringCollection _checkOnlyTheseColumns;
		StringCollection _checkOnlyTheseCellTypes;
		GridSpellCheckEngine _spellCheckEngine;
		SpellCheckerCache _spellCheckerCache;
		/// <summary>
		/// Last mouse position recorded by UpdateMenus; _grid_ContextMenuChanged reuses it because
		/// that event carries no coordinates.
		/// </summary>
		Point _lastCursorPos;
		bool _foregroundCheckEnabled;
		bool _backgroundCheckEnabled;	
		/// <summary>
		/// Column names that are stripped from _checkOnlyTheseColumns whenever that list is
		/// assigned or the agent activates.
		/// </summary>
		StringCollection _controlColumns;
		Sage.AOF.SettingsCoordinator _settingsCoordinator;
		string _settingsCoordinatorName;
		/// <summary>
		/// Enabled flag for the spelling command; UpdateMenus sets it and SpellingDialogUpdateUI
		/// serializes it into its response.
		/// </summary>
		CommandState _spellCheckState;
		/// <summary>
		/// The columns the dialog will actually check, rebuilt by UpdateMenus on every mouse move
		/// or press.
		/// </summary>
		StringCollection _checkOnlyTheseColumnsSession;
		
		/// <summary>
		/// Called by Agent framework when we're initialized.
		/// </summary>
		protected override void OnActivate()
		{
			// Any failure during setup, such as a missing working-set entry or a failed cast, is
			// rethrown as an ArgumentException that keeps only the original message.
			try 
			{
				// set up the grid
				_grid = (GridDataBoundGrid) workingSet.GetValue(_gridName);
				_gridUtility.Grid = _grid;

				Disposed += new EventHandler(GridSpellCheckerAgent_Disposed);
				
				// The configuration key is the grid name plus a suffix; for example, a grid named
				// "Orders" is looked up as "Orders_GridConfiguration".
				_gridConfiguration = (IGridFacilities) workingSet.GetValue(Grid + "_GridConfiguration");						

				// The coordinator is optional; without it there is no Save subscription and the
				// settings load further down is skipped.
				if (workingSet.Contains(_settingsCoordinatorName))
				{
					_settingsCoordinator = (Sage.AOF.SettingsCoordinator) workingSet.GetValue(_settingsCoordinatorName);	
					_settingsCoordinator.Save += new Sage.AOF.SettingsCoordinator.SaveHandler(_settingsCoordinator_Save);
				}

				//grab the cell types we support here
				_checkOnlyTheseCellTypes.Add("TextBox");
				_checkOnlyTheseCellTypes.Add("ComboBox");
				_checkOnlyTheseCellTypes.Add("GridListControl");
				_checkOnlyTheseCellTypes.Add("DropDownGrid");
				_checkOnlyTheseCellTypes.Add("MaskEdit");
				_checkOnlyTheseCellTypes.Add("OriginalTextBox");
			
				// The menu item depends on the flag as it stands at this point, before any
				// restored settings are applied, so a restored value does not add or remove the
				// item.
				if(ForegroundCheckEnabled)
				{
					// F7
					_gridConfiguration.AddToMenu(GridSelectionState.All,
												 new MenuItem(StringTable.GetString("SpellingMenuItem"),
															  new EventHandler(OnSpelling), 
															  Shortcut.F7), 
															  true);
				}
												 
				//if we're checking in the background, we set up the engine
				if(BackgroundCheckEnabled)
				{
					// The engine shares the agent's current collections; the property setters
					// later push any replacement collections into it.
					_spellCheckEngine = new GridSpellCheckEngine(_grid, _spellCheckerCache);
					_spellCheckEngine.CheckTheseColumns = this._checkOnlyTheseColumns;
					_spellCheckEngine.CheckTheseCellTypes = this._checkOnlyTheseCellTypes;
				}

				// Handlers are attached whether or not background checking is on; each handler
				// tests BackgroundCheckEnabled before it touches the engine.
				AddEventHandlers();
				// Registers this agent under "SpellCheckProcess" so other components in the
				// working set can reach it.
				workingSet.AddValue("SpellCheckProcess", this);
				
				if(workingSet.Contains(_controlColumnsName))
				{	
					_controlColumns = (StringCollection) workingSet.GetValue(_controlColumnsName);
					RemoveControlColumns();
				}

				// The loaded object is expected to be a GridSpellCheckerAgent; its four settings
				// are copied onto this instance rather than replacing it.
				object obj = _settingsCoordinator != null ? _settingsCoordinator.Load(this.InstanceName, this.GetType(), true) : null;
				
				if (obj != null)
				{
					GridSpellCheckerAgent restored = (GridSpellCheckerAgent)obj; 
					this.BackgroundCheckEnabled = restored.BackgroundCheckEnabled;  
					this.ForegroundCheckEnabled = restored.ForegroundCheckEnabled; 
					// Assigning through the property setters strips control columns again and
					// passes the new lists to the engine if one exists.
					this.CheckOnlyTheseColumns = restored.CheckOnlyTheseColumns;
					this.CheckOnlyTheseCellTypes = restored.CheckOnlyTheseCellTypes;

					// Restored settings can turn background checking on after the earlier check,
					// so the engine is created here if it is still missing.
					if(BackgroundCheckEnabled && _spellCheckEngine == null)
					{
						_spellCheckEngine = new GridSpellCheckEngine(_grid, _spellCheckerCache);
						_spellCheckEngine.CheckTheseColumns = this._checkOnlyTheseColumns;
						_spellCheckEngine.CheckTheseCellTypes = this._checkOnlyTheseCellTypes;
					}
				}
			}
			catch(Exception e)
			{
				throw new ArgumentException(String.Format("SpellChecker: Error attempting to retrieve or connect to grid component: {0}", e.Message));
			}
		}

		/// <summary>
		/// The ControlColumns that we don't want to spell check.
		/// </summary>
		[CategoryAttribute("Agent Properties"),
		Description("The workingset name of the ControlColumns ArrayList")]
		public string ControlColumns
		{
			get {return _controlColumnsName;}
			set {_controlColumnsName = value;}
		}
		
		/// <summary>
		/// True calls for background checking, false for off.
		/// </summary>
		[CategoryAttribute("Agent Properties"),
		DescriptionAttribute("True will enable the background check, false will disable it"),
		XmlAttribute]
		public bool BackgroundCheckEnabled
		{
			get {return _backgroundCheckEnabled;}
			set {_backgroundCheckEnabled = value;}
		}

		/// <summary>
		/// Name in the workingset to retrieve a settings coordinator
		/// </summary>
		[CategoryAttribute("Agent Properties"),
		DescriptionAttribute("The 'workingset' name of the settings coordinator")]
		public string SettingsCoordinator
		{
			get {return _settingsCoordinatorName;}
			set {_settingsCoordinatorName = value;}
		}

		/// <summary>
		/// Working Set instance of grid to use.  (Must be set for either Background or Foreground checking)
		/// </summary>
		[CategoryAttribute("Agent Properties"),
		Description("The name of the grid that will be found in the workingset")]
		public string Grid 
		{
			get {return _gridName;}
			set {_gridName = value;}
		}
		
		/// <summary>
		/// True calls for foreground checking, false for off.
		/// </summary>
		[XmlAttribute]
		[CategoryAttribute("Agent Properties")]
		[DescriptionAttribute("True will enable the foreground UI, false will disable it")]
		public bool ForegroundCheckEnabled
		{
			get {return _foregroundCheckEnabled;}
			set {_foregroundCheckEnabled = value;}
		}
		
		/// <summary>
		/// Columns names of grid columns to spell check.
		/// </summary>
		[CategoryAttribute("Agent Properties")]
		[LocalizableAttribute(true)]  
		[DescriptionAttribute("Sets the column names of the only columns we want to check")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(GridColumnSelectionEditor), typeof(UITypeEditor))]		
		public StringCollection CheckOnlyTheseColumns
		{
			get 
			{
				return _checkOnlyTheseColumns;
			}
			
			set 
			{
				_checkOnlyTheseColumns = value;

				// Removing control columns on every assignment keeps them out of the checked list,
				// whatever list is supplied.
				RemoveControlColumns();

				if(_spellCheckEngine != null)
				{	
					_spellCheckEngine.CheckTheseColumns = this._checkOnlyTheseColumns;
				}
			}
		}

		/// <summary>
		/// List of grid cell types to spell check.
		/// </summary>
		[Browsable(false)]
		public StringCollection CheckOnlyTheseCellTypes
		{
			get 
			{
				return _checkOnlyTheseCellTypes;
			}
			
			set 
			{
				_checkOnlyTheseCellTypes = value;
				
				if(_spellCheckEngine != null)
				{
					_spellCheckEngine.CheckTheseCellTypes = this._checkOnlyTheseCellTypes;
				}
			}
		}

		#region Grid Events
		
		private void _grid_Paint(object sender, PaintEventArgs e)
		{
			if(BackgroundCheckEnabled)
			{
				// Draws the engine's misspelling marks with the grid's Graphics each time the grid
				// paints.
				_spellCheckEngine.RenderMisspelledWords(e.Graphics);
			}
		}
			
		private void _grid_MouseMove(object sender, MouseEventArgs e)
		{
			UpdateMenus(e);						
		}
		
		private void _grid_MouseDown(object sender, MouseEventArgs e)
		{
			UpdateMenus(e);
		}
		
		private void _grid_CurrentCellAcceptedChanges(object sender, CancelEventArgs e)
		{
			if(BackgroundCheckEnabled)
			{
				// Once a cell edit is accepted, the engine applies its pending auto-corrections.
				_spellCheckEngine.ApplyAutoCorrections();
			}
		}
			
		private void _grid_HorizontalScroll(object sender, ScrollEventArgs e)
		{	
			if(BackgroundCheckEnabled)
			{
				_spellCheckEngine.UpdatePoints();
			}
		}
	
		/// <summary>
		/// Unlike the horizontal scroll handler, this path repaints the grid even when background
		/// checking is off.
		/// </summary>
		private void _grid_VerticalScroll(object sender, ScrollEventArgs e)
		{
			UpdatePoints();
		}
		
		private void _grid_SizeChanged(object sender, System.EventArgs e)
		{
			UpdatePoints();
		}
		
		#endregion
		
		#region Model Events
		
		/// <summary>
		/// Hiding, inserting, moving or removing rows or columns shifts cell positions, so the
		/// engine restarts checking and the grid is repainted.
		/// </summary>
		private void Model_RowsColsHidden(object sender, GridRowColHiddenEventArgs e)
		{
			if(BackgroundCheckEnabled)
			{
				_spellCheckEngine.StartOver();
				_grid.Refresh();
			}
		}


		private void Model_RowsColsInserted(object sender, GridRangeInsertedEventArgs e)
		{
			if(BackgroundCheckEnabled)
			{
				_spellCheckEngine.StartOver();
				_grid.Refresh();
			}
		}
		
		private void Model_RowsColsMoved(object sender, GridRangeMovedEventArgs e)
		{
			if(BackgroundCheckEnabled)
			{
				_spellCheckEngine.StartOver();
				_grid.Refresh();
			}
		}
		
		private void Model_RowsColsRemoved(object sender, GridRangeRemovedEventArgs e)
		{
			if(BackgroundCheckEnabled)
			{
				_spellCheckEngine.StartOver();
				_grid.Refresh();
			}
		}  
		
		/// <summary>
		/// Size, merge and cell-content changes only move word positions, so the engine recomputes
		/// points instead of restarting.
		/// </summary>
		private void Model_RowsColSizesChanged(object sender, GridRowColSizeChangedEventArgs e)
		{
			UpdatePoints();
		}
		
		private void Model_MergeCellsChanged(object sender, GridMergeCellsChangedEventArgs e)
		{
			UpdatePoints();
		}
		
		private void Model_CellsChanged(object sender, GridCellsChangedEventArgs e)
		{
			UpdatePoints();
		}
		
		#endregion
		
		#region Other Events
		
		private void _grid_CurrentCellChanged(object sender, System.EventArgs e)
		{
			if(BackgroundCheckEnabled)
			{
				// Uses the engine's UpdatePoints overload with true for a current-cell change,
				// then repaints the grid regardless of the flag.
				_spellCheckEngine.UpdatePoints(true);
			}
			
			_grid.Refresh();
		}
		
		private void UpdatePoints()
		{
			if(BackgroundCheckEnabled)
			{
				_spellCheckEngine.UpdatePoints();
			}
			
			_grid.Refresh();
		}
		
		private void _grid_ContextMenuChanged(object sender, System.EventArgs e)
		{
			// Builds mouse arguments from the stored cursor position, with no button, zero clicks
			// and zero wheel delta, so error detection runs as if the mouse were there.
			MouseEventArgs cursorpos = new MouseEventArgs(MouseButtons.None,0,_lastCursorPos.X,_lastCursorPos.Y,0);
			if(BackgroundCheckEnabled)
			{
				_spellCheckEngine.DetectErrors(cursorpos);
			}
		}
		
		#endregion
		
		#region Foreground Spell Checking
		
		private void OnSpelling(object sender, System.EventArgs e)
		{
			if(ForegroundCheckEnabled)
			{
				SpellCheckerUI SpellChecker = new SpellCheckerUI(_grid, _spellCheckerCache); 
				// The dialog receives the session list rather than the full list, so a column
				// selection limits checking to the selected checkable columns.
				SpellChecker.CheckTheseColumns = _checkOnlyTheseColumnsSession;
				SpellChecker.CheckTheseCellTypes = this._checkOnlyTheseCellTypes;
				SpellChecker.InvokeSpellChecker();
			}
		}
		
		#endregion
		
		[CommandText("&Spelling"),
		CommandShortcut(Shortcut.F7),
		CommandToolTip("Displays the spell check dialog")]
		void SpellingDialog(IMessageTypeDescriptorReader reader, object argument)
		{	
			// Handles the SpellingDialog message by taking the same path as the F7 menu item.
			OnSpelling(argument, new EventArgs());
		}
		
		[CommandState("SpellingDialog")]
		string SpellingDialogUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{				
			// The command state is serialized and returned as the "CommandState" parameter of a
			// success response for the request's message id.
			string serializedCommandState = Sage.AOF.SettingsCoordinator.GenericSerialize(_spellCheckState);

			string msgId = reader.MessageId;
			SuccessResponse response = new SuccessResponse(msgId);
			response.ReturnParams.Add(new ReturnParam("CommandState", serializedCommandState, "Sage.AOF.CommandState"));

			return response.Xml;
		}
		
		private void GridSpellCheckerAgent_Disposed(object sender, System.EventArgs e)
		{
			// The engine exists only when background checking was on at activation or was enabled
			// by restored settings.
			if(_spellCheckEngine != null)
			{
				_spellCheckEngine.Dispose();
			}
		}
		
		private void _settingsCoordinator_Save()
		{
			// Stores the agent itself under its instance name; OnActivate reads this back through
			// Load.
			_settingsCoordinator.Store(this.InstanceName, this, true); 
		}
		
		private void AddEventHandlers()
		{
			_grid.ContextMenuChanged += new System.EventHandler(this._grid_ContextMenuChanged);
			_grid.Paint += new PaintEventHandler(this._grid_Paint);
			_grid.MouseMove += new MouseEventHandler(this._grid_MouseMove);
			_grid.MouseDown += new MouseEventHandler(this._grid_MouseDown);
			_grid.CurrentCellAcceptedChanges += new CancelEventHandler(_grid_CurrentCellAcceptedChanges);
			_grid.HorizontalScroll += new ScrollEventHandler(this._grid_HorizontalScroll);
			_grid.VerticalScroll += new ScrollEventHandler(this._grid_VerticalScroll);
			_grid.SizeChanged += new System.EventHandler(this._grid_SizeChanged);			
			// Each column event and its matching row event go to the same handler, so rows and
			// columns are treated alike.
			_grid.Model.ColsHidden += new GridRowColHiddenEventHandler(Model_RowsColsHidden);
			_grid.Model.ColsInserted += new GridRangeInsertedEventHandler(Model_RowsColsInserted);
			_grid.Model.ColsMoved += new GridRangeMovedEventHandler(Model_RowsColsMoved);
			_grid.Model.ColsRemoved += new GridRangeRemovedEventHandler(Model_RowsColsRemoved);
			_grid.Model.ColWidthsChanged += new GridRowColSizeChangedEventHandler(Model_RowsColSizesChanged);                
			_grid.Model.RowHeightsChanged += new GridRowColSizeChangedEventHandler(Model_RowsColSizesChanged);
			_grid.Model.RowsHidden += new GridRowColHiddenEventHandler(Model_RowsColsHidden);
			_grid.Model.RowsInserted += new GridRangeInsertedEventHandler(Model_RowsColsInserted);
			_grid.Model.RowsMoved += new GridRangeMovedEventHandler(Model_RowsColsMoved);
			_grid.Model.RowsRemoved += new GridRangeRemovedEventHandler(Model_RowsColsRemoved);
			_grid.Model.MergeCellsChanged += new GridMergeCellsChangedEventHandler(this.Model_MergeCellsChanged);
			_grid.Model.CellsChanged += new GridCellsChangedEventHandler(this.Model_CellsChanged);
			_grid.CurrentCellChanged += new System.EventHandler(_grid_CurrentCellChanged);
		}
		
		private void RemoveControlColumns()
		{
			// StringCollection.Remove does nothing for names that are not in the list, so control
			// columns that are not checked cause no error.
			foreach(string name in _controlColumns)
			{
				_checkOnlyTheseColumns.Remove(name);
			}
		}

		private void UpdateMenus(MouseEventArgs e)
		{
			_lastCursorPos.X = e.X;
			_lastCursorPos.Y = e.Y;

			if(BackgroundCheckEnabled)
			{
				_spellCheckEngine.DetectErrors(e);
			}
									
			// The command starts disabled on every call and is enabled again below only when there
			// is something to check.
			_spellCheckState.Enabled = false;

			//foreground checking
			if(ForegroundCheckEnabled)
			{
				// With columns selected, only the selected columns that are in the checked list go
				// into the session. For example, if columns 2 and 5 are selected and only 5 is
				// checkable, the session holds column 5's name and the command is enabled.
				if(_gridUtility.CheckState() == GridSelectionState.OneColumn || 
					_gridUtility.CheckState() == GridSelectionState.MultipleColumns)
				{
					_checkOnlyTheseColumnsSession.Clear();

					ArrayList selectedColumns = _gridUtility.GetSelectedColumns();

					foreach(int id in selectedColumns)
					{
						if(_gridUtility.IsInCollection(id, _checkOnlyTheseColumns))
						{	
							_spellCheckState.Enabled = true;
							_checkOnlyTheseColumnsSession.Add(_gridUtility.GetNameForId(id, _checkOnlyTheseColumns));
						}
					}
				}
				else
				{
					// Without a column selection, the session is a copy of the full checked list
					// and the command is enabled.
					_spellCheckState.Enabled = true;	
					_checkOnlyTheseColumnsSession.Clear();

					foreach(string str in _checkOnlyTheseColumns)
					{
						_checkOnlyTheseColumnsSession.Add(str);
					}
				}
			
				// The menu item is found by its localized text, which must match the text used
				// when the item was added in OnActivate.
				_gridConfiguration.SetEnabledState(StringTable.GetString("SpellingMenuItem"), _spellCheckState.Enabled, GridSelectionState.All);
			}
		}
	}
}
