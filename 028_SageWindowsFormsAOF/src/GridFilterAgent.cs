/*
 * Lets the user build a row filter in FilterManagerDialog and applies it to the data source bound
 * to a grid. Activation fetches the grid, its configuration object, a SettingsCoordinator and,
 * when present, a control-column list from the working set. It adds a Ctrl+L menu item and rejects
 * bound sources other than DataTable, DataView or SortableDataView. The menu item and the Filter
 * message both run OnFilter, which sets the chosen criteria as the source's RowFilter, rebinds the
 * grid and announces the applied filter through Filters.FireFilterApplied.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Windows.Forms;
using System.ComponentModel;

using Sage.AOF;
using Sage.Windows.Forms.AOF.Design;
using Sage.Messaging;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// This agent will present the filter selection manager dialog and apply 
	/// the resultant filter
	/// </summary>
	[CategoryAttribute("Grid"), AgentTargets("Filter"), DescriptionAttribute("Adds filter capability to your grid, including a dialog and the ability to hook up with a filter control.")]
	public class GridFilterAgent : Agent
	{
		public struct Commands
		{
			public const string Filter = "Filter";
		}

		#region Variables
		private string						_gridName = "Grid";
		private string						_controlColumnsName = "ControlColumns";
		private string						_settingsCoordinatorName = "SettingsCoordinator";

		private Syncfusion.Windows.Forms.Grid.GridDataBoundGrid	_grid;
		private IGridFacilities				_gridConfiguration;
		/// <summary>
		/// Stays null when the working set has no entry under the ControlColumns name, and is then
		/// passed to the dialog as null.
		/// </summary>
		private StringCollection			_controlColumns;
		private SettingsCoordinator			_settingsCoordinator;
		#endregion
		
		protected override void OnActivate() 
		{
			// need to check if everything we need is here
			try
			{
				_grid = (Syncfusion.Windows.Forms.Grid.GridDataBoundGrid) this.workingSet.GetValue(_gridName);
				_gridConfiguration = (IGridFacilities)this.workingSet.GetValue(string.Format("{0}_GridConfiguration", this.Grid));
				_gridConfiguration.AddToMenu(GridSelectionState.All, new MenuItem(StringTable.GetString("FilterMenuItem"), new EventHandler(OnFilter), System.Windows.Forms.Shortcut.CtrlL), true);
				_settingsCoordinator = (SettingsCoordinator) workingSet.GetValue(_settingsCoordinatorName);

				if (workingSet.Contains(_controlColumnsName))
				{
					_controlColumns = (StringCollection) workingSet.GetValue(_controlColumnsName);
				}

				// A null data source passes this check, so activation can succeed before any data
				// is bound.
				if (_grid.Binder.DataSource != null &&
					!(_grid.Binder.DataSource is DataView) &&
					!(_grid.Binder.DataSource is DataTable) &&
					!(_grid.Binder.DataSource is SortableDataView))
				{
					throw new ArgumentException(StringTable.GetString("BadGridType"));
				}
			}
			catch (Exception e) // something's missing... don't set any of the properties as we won't work
			{
				// The BadGridType exception thrown above is also caught here, so it surfaces
				// wrapped in the MissingInformation message.
				throw new ArgumentException(string.Format(StringTable.GetString("MissingInformation"), e.Message));
			}
		}

		[Description("The workingset name of the ControlColumns ArrayList"), Category("Agent Properties")]
		public string ControlColumns
		{
			get {return _controlColumnsName;}
			set {_controlColumnsName = value;}
		}
 
		[Description("The name of the grid that will be found in the workingset"), Category("Agent Properties")]
		public string Grid 
		{
			get {return _gridName;}
			set {_gridName = value;}
		}

		[Description("The 'workingset' name of the settings coordinator"), Category("Agent Properties")]
		public string SettingsCoordinator
		{
			get {return _settingsCoordinatorName;}
			set {_settingsCoordinatorName = value;}
		}

		private void OnFilter(object sender, EventArgs e)
		{
			// The agent's InstanceName travels with the coordinator. CurrentFilter is read only
			// after the dialog returns OK; any other result leaves the filter unchanged.
			FilterManagerDialog dialog = new FilterManagerDialog(_settingsCoordinator, this.InstanceName, _controlColumns, _grid);

			if(dialog.ShowDialog() == DialogResult.OK)
			{
				// if we're null, then the Add dialog button wasn't clicked, hence the rowFilter should just be blank
				string rowFilter = "";
				if(dialog.CurrentFilter != null)
				{
					rowFilter = dialog.CurrentFilter.GetSelectionCriteria();
				}

				DataTable dataTable = null;
				object source = _grid.Binder.DataSource;
				
				// For a DataTable the filter goes on its DefaultView, and for a SortableDataView
				// on its UnderlyingDataView. A null or other source type receives no filter.
				if(_grid.Binder.DataSource is DataTable)
				{
					dataTable = (DataTable) _grid.Binder.DataSource;
				}

				if(dataTable != null)
				{
					dataTable.DefaultView.RowFilter = rowFilter;
				}
				else if(_grid.Binder.DataSource is DataView)
				{
					((DataView)_grid.Binder.DataSource).RowFilter = rowFilter;					
				}
				else if(_grid.Binder.DataSource is SortableDataView)
				{
					((SortableDataView)_grid.Binder.DataSource).UnderlyingDataView.RowFilter = rowFilter;					
				}
				// Reassigns the same source object captured before filtering to the binder once
				// its filter has been set.
				_grid.Binder.DataSource = source;

				if(dialog.CurrentFilter != null)
				{
					// Pass in the applied filter object so the controls
					// that rely on the filtering will be updated.
					Filters.FireFilterApplied(dialog.CurrentFilter);
				}
			}
		}
		
		[Sage.AOF.CommandToolTipAttribute("Launches the filter dialog"), CommandShortcutAttribute(Shortcut.CtrlL), Sage.AOF.CommandTextAttribute("Fi&lter")]
		private void Filter(Sage.Messaging.IMessageTypeDescriptorReader reader, object argument)
		{
			// The message argument becomes the sender, which OnFilter ignores.
			this.OnFilter(argument, new EventArgs());
			return;
		}
	}
}
