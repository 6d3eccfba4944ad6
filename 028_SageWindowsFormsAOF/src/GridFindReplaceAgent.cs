/*
 * Provides find and replace for a grid from the working set through one modeless dialog.
 * Activation fetches the grid and, when present, a control-column list, then adds Find (Ctrl+F)
 * and Replace (Ctrl+R) menu items for whichever capabilities are enabled. The menu items and the
 * GridFind and GridReplace messages create the dialog through FindReplaceDialogFactory on first
 * use and afterwards only bring the existing dialog forward. The dialog's Closed event clears the
 * reference, so the next request builds a fresh one. The UpdateUI handlers report the EnableFind
 * and EnableReplace settings as a serialized CommandState.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.Data;
using System.Xml;
using System.ComponentModel;

using Sage.AOF;
using Sage.Windows.Forms.AOF.Design;
using Sage.Messaging;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for FindReplaceAgent.
	/// </summary>
	[CategoryAttribute("Grid"), Description("Adds find/replace functionality to your grid."), AgentTargets("GridFind, GridReplace, GridFindUpdateUI, GridReplaceUpdateUI")]
	public class GridFindReplaceAgent : Agent
	{
	    public struct Commands
	    {
	        public const string GridFind = "GridFind";
	        public const string GridReplace = "GridReplace";
	        public const string GridFindUpdateUI = "GridFindUpdateUI";
	        public const string GridReplaceUpdateUI = "GridReplaceUpdateUI";
	    }
	
		#region Variables
		private bool						_replaceEnabled = true;
		private bool						_findEnabled = true;
		private string						_gridName = "Grid";
		private string						_controlColumnsName = "ControlColumns";
		/// <summary>
		/// The single open find/replace dialog, or null. Find and Replace share it, so whichever
		/// request creates it fixes its mode (the factory's last argument) until it is closed.
		/// </summary>
		private Form						_activeDialog;
		private StringCollection			_controlColumns;
		private Syncfusion.Windows.Forms.Grid.GridDataBoundGrid	_grid;
		#endregion

		protected override void OnActivate() 
		{
			try
			{
				_grid = (Syncfusion.Windows.Forms.Grid.GridDataBoundGrid) this.workingSet.GetValue(_gridName);
				
				if(workingSet.Contains(_controlColumnsName))
				{
					_controlColumns = (StringCollection) workingSet.GetValue(_controlColumnsName);
				}

				AddMenuItems();
			}
			catch (Exception e) // something's missing... don't set any of the properties as we won't work
			{
				// Any failure while fetching the grid, the column list or the configuration is
				// rethrown as an ArgumentException carrying the original message.
				throw new ArgumentException(string.Format("GridFindReplace: Error attempting to retrieve or connect to grid component or the grid configuration component: {0}", e.Message));
			}
		}

		private void OnFind(object sender, EventArgs e)
		{
			// Example: calling Find and then Replace while the dialog is open reuses the find-mode
			// dialog instead of creating a replace-mode one.
			if(_activeDialog == null)
			{
				_activeDialog = FindReplaceDialogFactory.CreateFindReplaceDialog(EnableFind, EnableReplace, _grid, _controlColumns, false);
				_activeDialog.Closed += new EventHandler(this._activeDialog_Closed);
			}
			
			// Owner is reset on every call. The cast fails unless the grid's top-level control is
			// a Form or null.
			_activeDialog.Owner = (Form)_grid.TopLevelControl;
			_activeDialog.Show();
			_activeDialog.Activate();
			
		}

		private void OnReplace(object sender, EventArgs e)
		{
			if(_activeDialog == null)
			{
				_activeDialog = FindReplaceDialogFactory.CreateFindReplaceDialog(EnableFind, EnableReplace, _grid, _controlColumns, true);
				_activeDialog.Closed += new EventHandler(this._activeDialog_Closed);
			}
			
			_activeDialog.Owner = (Form)_grid.TopLevelControl;
			_activeDialog.Show();
			_activeDialog.Activate();
		}

		/// <summary>
		/// Clearing the reference lets the next Find or Replace create a new dialog in the
		/// requested mode.
		/// </summary>
		private void _activeDialog_Closed(object sender, EventArgs e)
		{
			_activeDialog = null;
		}

		[Category("Agent Properties"), Description("The workingset name of the ControlColumns ArrayList")]
		public string ControlColumns
		{
			get {return _controlColumnsName;}
			set {_controlColumnsName = value;}
		}

		[Category("Agent Properties"), Description("Enables the find capability - the find tab, menu items, shortcuts, etc")]
		public bool EnableFind
		{
			get {return _findEnabled;}
			set {_findEnabled = value;}
		}

		[Category("Agent Properties"), Description("Enables the replace capability - the replace tab, menu items, shortcuts, etc")]
		public bool EnableReplace
		{
			get {return _replaceEnabled;}
			set {_replaceEnabled = value;}
		}


		[Description("The name of the grid that will be found in the workingset"), Category("Agent Properties")]
		public string Grid 
		{
			get {return _gridName;}
			set {_gridName = value;}
		}

		private void AddMenuItems()
		{
			// The configuration is fetched here instead of being kept in a field, using the grid
			// name plus "_GridConfiguration".
			IGridFacilities gridConfiguration = (IGridFacilities)this.workingSet.GetValue(string.Format("{0}_GridConfiguration", this.Grid));

			// Menu items are added only for the capabilities enabled at activation; changing
			// EnableFind or EnableReplace later does not add or remove them.
			if(EnableFind)
			{
				// The final argument is true for whichever item is added first: Find when it is
				// enabled, otherwise Replace.
				gridConfiguration.AddToMenu(GridSelectionState.All, new MenuItem(StringTable.GetString("FindMenuItem"), new EventHandler(this.OnFind), Shortcut.CtrlF), EnableFind);
			}

			if(EnableReplace)
			{
				gridConfiguration.AddToMenu(GridSelectionState.All, new MenuItem(StringTable.GetString("ReplaceMenuItem"), new EventHandler(OnReplace), Shortcut.CtrlR), !EnableFind);
			}
		}

		[CommandTextAttribute("&Find"), CommandToolTipAttribute("Launches the find dialog"), CommandShortcutAttribute(Shortcut.CtrlF)]
		void GridFind(IMessageTypeDescriptorReader reader, object argument)
		{
			this.OnFind(argument, new EventArgs());
			return;
		}
		
		[CommandToolTipAttribute("Launches the replace dialog"), CommandTextAttribute("&Replace"), CommandShortcutAttribute(Shortcut.CtrlR)]
		void GridReplace(IMessageTypeDescriptorReader reader, object argument)
		{
			this.OnReplace(argument, new EventArgs());
			return;
		}	
		
		[CommandState("GridFind")]
		private string GridFindUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			// A fresh CommandState is built for each request, so the reported flag mirrors the
			// current EnableFind value.
			CommandState commandState = new CommandState();
			commandState.Enabled = _findEnabled;

			// We could have serialized our state but doing this may cause problems
			// when dealing with command targets that are in a different versioned 
			// assemblies
			string serializedState = SettingsCoordinator.GenericSerialize(commandState);

			// Create a success response and send it back
			string messageId = reader.MessageId;
			SuccessResponse res = new SuccessResponse(messageId);
		
			res.ReturnParams.Add(new ReturnParam("CommandState", serializedState, "Sage.AOF.CommandState"));
			return res.Xml;
		}
		
		[CommandState("GridReplace")]
		private string GridReplaceUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			// Mirrors EnableReplace the same way; whether a dialog is open does not affect the
			// reported state.
			CommandState commandState = new CommandState();			
			commandState.Enabled = _replaceEnabled;

			// We could have serialized our state but doing this may cause problems
			// when dealing with command targets that are in a different versioned 
			// assemblies
			string serializedState = SettingsCoordinator.GenericSerialize(commandState);

			// Create a success response and send it back
			string messageId = reader.MessageId;
			SuccessResponse res = new SuccessResponse(messageId);
		
			res.ReturnParams.Add(new ReturnParam("CommandState", serializedState, "Sage.AOF.CommandState"));
			return res.Xml;
		}	
	}
}
