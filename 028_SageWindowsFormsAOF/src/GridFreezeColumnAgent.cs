/*
 * Lets the user freeze (lock) grid columns from the left edge up to a selected column, and
 * unfreeze them all. Activation fetches the grid, hooks mouse move and key press, then fetches the
 * grid configuration and adds Lock and Unlock All menu items for one-column and multiple-column
 * selections. Each hook and each UnlockColumn status request recomputes whether unlocking is
 * possible from the grid's frozen column count, updating both the menu items and a CommandState.
 * Locking always unfreezes first, then selects columns 1 through the rightmost selected column and
 * freezes that selection.
 */
using System;
using System.Collections;
using System.ComponentModel;
using Syncfusion.Windows.Forms.Grid;
using System.Windows.Forms;
using System.Xml;
using Sage.AOF;
using Sage.Messaging;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for FreezeColumnAgent.
	/// </summary>
	[CategoryAttribute("Grid"), AgentTargets("LockColumn, UnlockColumn, LockColumnUpdateUI, UnlockColumnUpdateUI"), DescriptionAttribute("Adds freeze column capabilities to the grid, including a menu item in the column header")]
	public class GridFreezeColumnAgent : Agent
	{
	    public struct Commands
	    {
	        public const string LockColumn = "LockColumn";
	        public const string UnlockColumn = "UnlockColumn";
	        public const string UnlockColumnUpdateUI = "UnlockColumnUpdateUI";
	        public const string LockColumnUpdateUI = "LockColumnUpdateUI";
	    }
	
		#region Variables
		private string						_gridName			= "Grid";

		private GridDataBoundGrid			_grid;
		/// <summary>
		/// Gets the grid at activation; CheckState and the selected-column helpers read that grid's
		/// current selection.
		/// </summary>
		private GridUtility					_gridUtility		= new GridUtility();
		private IGridFacilities				_gridConfiguration;
		/// <summary>
		/// States reported by the UpdateUI handlers: _unlockCommand is rewritten by
		/// CheckUnlockColumnEligibility, and _lockCommand by LockColumnUpdateUI.
		/// </summary>
		private CommandState				_unlockCommand = new Sage.AOF.CommandState();
		private CommandState				_lockCommand = new Sage.AOF.CommandState();
		#endregion
		protected override void OnActivate() 
		{
			try
			{
				_grid = (GridDataBoundGrid) this.workingSet.GetValue(_gridName);
				_gridUtility.Grid = _grid;
				
				// Handlers are hooked before AddMenuItems sets _gridConfiguration. An event
				// arriving in between is harmless, because CheckUnlockColumnEligibility returns
				// while the configuration is null.
				AddEventHandlers();
				AddMenuItems();
			}
			catch (Exception e) 
			{
				// Any failure while fetching the grid or configuration or while hooking events is
				// rethrown as an ArgumentException with the original message.
				throw new ArgumentException(string.Format("GridFreezeColumn: Error attempting to retrieve or connect to grid component or the grid configuration component: {0}", e.Message));
			}
		}

		[Description("The name of the grid that will be found in the workingset"), Category("Agent Properties")]
		public string Grid 
		{
			get {return _gridName;}
			set {_gridName = value;}
		}

		[CommandTextAttribute("&Lock Column"), CommandToolTipAttribute("Locks the selected column(s) and all columns to the left of the rightmost selected column.")]
		void LockColumn(IMessageTypeDescriptorReader reader, object argument)
		{
			// The message argument becomes the sender, which OnLockColumn ignores.
			this.OnLockColumn(argument, new EventArgs());
			return;
		}
		
		[CommandTextAttribute("&Unlock Column(s)"), CommandToolTipAttribute("Unlocks all locked columns")]
		void UnlockColumn(IMessageTypeDescriptorReader reader, object argument)
		{
			this.OnUnlockColumn(argument, new EventArgs());
			return;
		}
		
		[CommandState("UnlockColumn")]
		private string UnlockColumnUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			// Recomputes the unlock state from the frozen count before serializing, so the reply
			// is current even without a recent mouse or key event.
			this.CheckUnlockColumnEligibility();

			// We could have serialized our state but doing this may cause problems
			// when dealing with command targets that are in a different versioned 
			// assemblies
			string serializedState = SettingsCoordinator.GenericSerialize(this._unlockCommand);

			// Create a success response and send it back
			string messageId = reader.MessageId;
			SuccessResponse res = new SuccessResponse(messageId);
		
			res.ReturnParams.Add(new ReturnParam("CommandState", serializedState, "Sage.AOF.CommandState"));

			return res.Xml;
		}
		
		[CommandState("LockColumn")]
		private string LockColumnUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			// Lock is enabled only when one or more whole columns are selected.
			GridSelectionState state = _gridUtility.CheckState();
			
			this._lockCommand.Enabled = (state == GridSelectionState.MultipleColumns || state == GridSelectionState.OneColumn);
			
			// We could have serialized our state but doing this may cause problems
			// when dealing with command targets that are in a different versioned 
			// assemblies
			string serializedState = SettingsCoordinator.GenericSerialize(this._lockCommand);

			// Create a success response and send it back
			string messageId = reader.MessageId;
			SuccessResponse res = new SuccessResponse(messageId);
		
			res.ReturnParams.Add(new ReturnParam("CommandState", serializedState, "Sage.AOF.CommandState"));

			return res.Xml;
		}
		
		private void OnLockColumn(object sender, EventArgs e)
		{
			if (_grid == null)
				return;

			// Unfreezing first means a new lock replaces the current frozen set instead of
			// extending it.
			this.OnUnlockColumn(sender, e);

			if (_gridUtility.CheckState() == GridSelectionState.OneColumn || _gridUtility.CheckState() == GridSelectionState.MultipleColumns)
			{
				if (_gridUtility.CheckState() == GridSelectionState.OneColumn)
				{
					// Example: with column 4 selected, the range Cols(1, 4) is added, so columns 1
					// through 4 end up frozen.
					_grid.Model.SelectedRanges.Add(GridRangeInfo.Cols(1, _gridUtility.GetSelectedColumn()));
				}
				else if (_gridUtility.CheckState() == GridSelectionState.MultipleColumns)
				{
					ArrayList al = _gridUtility.GetSelectedColumns();
					// The last entry returned by GetSelectedColumns is taken as the right end of
					// the range to freeze.
					int col = (int) al[al.Count - 1];
					_grid.Model.SelectedRanges.Add(GridRangeInfo.Cols(1, col));
				}

				// FreezeSelection acts on the range just added. The helper selection is then
				// cleared and the grid redrawn.
				_grid.Model.Cols.FreezeSelection();
				
				_grid.Model.SelectedRanges.Clear();
				_grid.Refresh();
			}
		}

		private void OnUnlockColumn(object sender, EventArgs e)
		{
			if (_grid == null)
				return;
			// A frozen count of zero unfreezes every column. OnLockColumn also calls this before
			// freezing.
			_grid.Model.Cols.SetFrozenCount(0, true);
		}

		private void _grid_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.CheckUnlockColumnEligibility();
		}

		private void _grid_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			this.CheckUnlockColumnEligibility();
		}

		private void UpdateUI(object sender, EventArgs e)
		{
			this.CheckUnlockColumnEligibility();
		}

		private void CheckUnlockColumnEligibility()
		{
			if (_grid == null)
				return;

			if (_gridConfiguration == null)
				return;

			// Unlock All was added under both column states, and each copy is addressed by its
			// localized caption, so both are updated together.
			if (_grid.Model.Cols.FrozenCount > 0)
			{
				_gridConfiguration.SetEnabledState(StringTable.GetString("UnlockAllColumns"), true, GridSelectionState.OneColumn);
				_gridConfiguration.SetEnabledState(StringTable.GetString("UnlockAllColumns"), true, GridSelectionState.MultipleColumns);
				this._unlockCommand.Enabled = true;
			}
			else
			{
				_gridConfiguration.SetEnabledState(StringTable.GetString("UnlockAllColumns"), false, GridSelectionState.OneColumn);
				_gridConfiguration.SetEnabledState(StringTable.GetString("UnlockAllColumns"), false, GridSelectionState.MultipleColumns);
				this._unlockCommand.Enabled = false;
			}
		}

		private void AddMenuItems()
		{
			// Storing the configuration here is what lets CheckUnlockColumnEligibility proceed
			// past its null check.
			_gridConfiguration = (IGridFacilities)this.workingSet.GetValue(string.Format("{0}_GridConfiguration", this.Grid));

			_gridConfiguration.AddToMenu(GridSelectionState.OneColumn, new MenuItem(StringTable.GetString("LockColumn"), new EventHandler(this.OnLockColumn)), true);
			_gridConfiguration.AddToMenu(GridSelectionState.OneColumn, new MenuItem(StringTable.GetString("UnlockAllColumns"), new EventHandler(this.OnUnlockColumn)), false);
			_gridConfiguration.AddToMenu(GridSelectionState.MultipleColumns, new MenuItem(StringTable.GetString("LockColumns"), new EventHandler(OnLockColumn)), true);
			_gridConfiguration.AddToMenu(GridSelectionState.MultipleColumns, new MenuItem(StringTable.GetString("UnlockAllColumns"), new EventHandler(OnUnlockColumn)), false);
		}
	
		private void AddEventHandlers()
		{
			_grid.MouseMove += new MouseEventHandler(this._grid_MouseMove);
			_grid.KeyPress += new KeyPressEventHandler(this._grid_KeyPress);
		}
		
	}
}
