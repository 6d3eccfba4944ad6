/*
 * Adds a fill-down command to a data-bound grid taken from the working set. Activation fetches the
 * grid and its companion configuration object, hooks mouse movement and registers a Ctrl+D menu
 * item for the cells-in-a-column selection state. Each mouse move recomputes whether fill down is
 * enabled and stores the flag both in the configuration's menu state and in a CommandState, which
 * FillDownUpdateUI serializes for messaging clients. Running the command, from the menu or the
 * FillDown message, copies the first selected cell's text into later selected cells on the same
 * record level inside one undoable transaction.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using System.Xml;
using Sage.Data.AOF;
using Sage.Windows.Forms.AOF.Design;
using Sage.AOF;
using Sage.Messaging;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for FillDownAgent.
	/// </summary>
	[CategoryAttribute("Grid"), Description("Adds fill down functionality to your grid."), AgentTargets("FillDown, FillDownUpdateUI")]
	public class GridFillDownAgent : Agent
	{
		#region Variables
		private string						_gridName						= "Grid";
		/// <summary>
		/// Column names consulted on mouse move; the command is enabled only when
		/// GridUtility.IsInCollection matches the current cell's column against this collection.
		/// </summary>
		private StringCollection			_enabledForColumns				= new StringCollection();

		private GridDataBoundGrid			_grid;
		private IGridFacilities				_configuration;
		/// <summary>
		/// Holds the flag from the most recent mouse move; FillDownUpdateUI reports whatever was
		/// last stored here.
		/// </summary>
		private CommandState				_filldownState = new Sage.AOF.CommandState();
	
		#endregion
	
		protected override void OnActivate() 
		{
			// need to check if everything we need is here
			try
			{
				_grid = (GridDataBoundGrid)this.workingSet.GetValue(_gridName);
				// The configuration entry's name is the Grid property plus "_GridConfiguration",
				// for example "Grid_GridConfiguration" with the default, so both working-set
				// entries must use matching names.
				_configuration = (IGridFacilities)this.workingSet.GetValue(string.Format("{0}_GridConfiguration", this.Grid));
				
				_grid.MouseMove += new System.Windows.Forms.MouseEventHandler(this._grid_MouseMove);
				AddMenuItems();
			}
			catch (Exception e) // something's missing... don't set any of the properties as we won't work
			{
				// Any failure, such as a missing entry or a failed cast, is rethrown as an
				// ArgumentException that carries only the original message.
				throw new ArgumentException(string.Format(StringTable.GetString("MissingInformation"), e.Message));
			}
		}

		[CategoryAttribute("Agent Properties"), LocalizableAttribute(true), EditorAttribute(typeof(GridColumnSelectionEditor), typeof(UITypeEditor)), DescriptionAttribute("Allows the developer to modify the behavior of the fill down support to only work on certain columns"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content), RefreshProperties(RefreshProperties.All)]
		public StringCollection EnabledForColumns
		{
			get {return _enabledForColumns;}
			set {_enabledForColumns = value;}
		}
 
		[Description("The name of the grid that will be found in the workingset"), Category("Agent Properties")]
		public string Grid
		{
			get {return _gridName;}
			set {_gridName = value;}
		}

		private void AddMenuItems()
		{
			_configuration.AddToMenu(GridSelectionState.CellsInColumn, new MenuItem(StringTable.GetString("FillDown"), new EventHandler(OnFillDown), System.Windows.Forms.Shortcut.CtrlD), true);
		}

		private void OnFillDown(object sender, EventArgs e)
		{			
			GridSelectionState state = _configuration.GetSelectionState();

			if (state == GridSelectionState.CellsInColumn)
			{
				// The first cell visited in the selection supplies both the text to copy and the
				// record level. Later cells are written only when their row is on that same level.
				string constValue = "";
				bool _constSet = false;
				int currentLevel = 0;

				_grid.Model.CommandStack.BeginTrans("Fill Down");
                
				foreach (GridRangeInfo range in _grid.Selections.Ranges)
				{
					int row, col;
					if (range.GetFirstCell(out row, out col))
					{
						if (!_constSet)
						{
							constValue = _grid.Model[row, col].Text;
							currentLevel = _grid.Binder.GetRecordStateAtRowIndex(row).LevelIndex;
							_constSet = true;
						}
						else if (currentLevel == _grid.Binder.GetRecordStateAtRowIndex(row).LevelIndex)
						{
							_grid.Model[row, col].Text = constValue;
						}
					}

					// The walk continues from the first cell's position. Example: for rows 3 to 6
					// of one column, row 3's text goes to rows 4, 5 and 6 when they share row 3's
					// level. Rows at or beyond RowCount are not written.
					while (range.GetNextCell(ref row, ref col , true))
						if ((currentLevel == _grid.Binder.GetRecordStateAtRowIndex(row).LevelIndex) &&
							(_grid.Model.RowCount > row))
							_grid.Model[row, col].Text = constValue;
				}
				
				// Committing closes the "Fill Down" transaction, so all the writes form one undo
				// step.
				_grid.Model.CommandStack.CommitTrans();

			}
		}

		private void _grid_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			bool fdValue = false;
			GridUtility _util = new GridUtility();
			_util.Grid = _grid;

			GridSelectionState state = _configuration.GetSelectionState();

			// Both conditions are required: a cells-in-one-column selection and a current cell
			// column listed in EnabledForColumns.
			if ( (state == GridSelectionState.CellsInColumn) && (   _util.IsInCollection( _grid.CurrentCell.ColIndex, _enabledForColumns)   ) )
				fdValue = true;
            _filldownState.Enabled = fdValue;
			// The same flag reaches the menu item, which is identified by its localized caption.
			_configuration.SetEnabledState(StringTable.GetString("FillDown"), fdValue, GridSelectionState.CellsInColumn);
		}

		public struct Commands
		{
			public const string FillDown = "FillDown";
			public const string FillDownUpdateUI = "FillDownUpdateUI";
		}

		[CommandShortcutAttribute(System.Windows.Forms.Shortcut.CtrlD), CommandToolTipAttribute("Fills down the cells in the column"), CommandText("Fill &down")]
		void FillDown(IMessageTypeDescriptorReader reader, object argument)
		{
			// The message argument becomes the sender, which OnFillDown ignores; the
			// selection-state check still applies.
			this.OnFillDown(argument, new EventArgs());
			return;
		}


		[CommandStateAttribute("FillDown")]
		private string FillDownUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			// Returns the state last set by _grid_MouseMove inside a success response keyed to the
			// incoming message id.
			string serializedState = SettingsCoordinator.GenericSerialize(this._filldownState);

			// Create a success response and send it back
			string messageId = reader.MessageId;
			SuccessResponse res = new SuccessResponse(messageId);
		
			res.ReturnParams.Add(new ReturnParam("CommandState", serializedState, "Sage.AOF.CommandState"));

			return res.Xml;
		}	
	}
}
