namespace Sage.Windows.Forms.AOF
{
	using System;
	using System.Collections;
	using System.Drawing.Design;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.ComponentModel.Design.Serialization;

	using Sage.AOF;
	using Sage.Windows.Forms.AOF;

	using Syncfusion.Windows.Forms.Grid;
 

	/// <summary>
	/// This agent uses the settings coordinator to save the state of a grid.  It has the capability
	/// to save the column hide/show state, column order, and column widths.  
	/// </summary>
	/// <remarks>
	/// There are a few prerequisites that must be met in order to use the GridColumnSaverAgent. Here
	/// is a list of those prerequisites:
	/// 1. Every GridBoundColumn must have a unique MappingName in the GridBoundColumnCollection.
	/// 2. This agent must have a unique name - in that it may not share an instance name with
	/// any other agent.
	/// </remarks>
	[Category("Grid"), 
	Description("Saves and loads: column width, position, and hide/show/frozen state")]
    public class GridColumnSaverAgent : Agent
	{
		/// <summary>
		/// Determines what will be saved and loaded
		/// </summary>
		[FlagsAttribute()]
		public enum StoreFlags 
		{
			Width = 0x1,
			SortOrder = 0x2,
			Position = 0x4,
			HideShowState = 0x08,
			FrozenState = 0x0010,
			/// <summary>
			/// All is the union of the five flags above: 0x1 | 0x2 | 0x4 | 0x8 | 0x10 = 0x1f.
			/// </summary>
			All= 0x1f
		}

		// ***************************************************************
		// Protected Instance Methods
		protected override void OnActivate()
		{
			try
			{
				_grid = (GridDataBoundGrid)this.workingSet.GetValue(_gridName);
				_settingsCoordinator = (SettingsCoordinator)this.workingSet.GetValue(_settingsCoordinatorName);
				_settingsCoordinator.Save += new SettingsCoordinator.SaveHandler(coordinator_Save);
                // Layout is restored before the Validated handler is attached, so the grid changes
                // made while loading do not trigger a store of a half-restored layout.
                LoadStyles();
				_grid.Validated += new EventHandler(_grid_Validated);
			}
			catch (Exception e)
			{
				// Any failure during activation, including a missing working set entry or a failed
				// cast, is rethrown as an ArgumentException carrying only the inner message.
				throw new ArgumentException(String.Format("GridColumnSaverAgent: Failed to activate: {0}", e.Message));
			}
		}

		#region Public Instance Properties

		[LocalizableAttribute(true), Category("Agent Properties"), 
		Description("Use this property to determine which properties of the grid you would like to persist"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), RefreshProperties(RefreshProperties.All)]
		public StoreFlags Storage
		{
			get
			{
				return _storeFlags;
			}
			set
			{
				_storeFlags = value;
			}
		}

		[Category("Agent Properties"),
		Description("The name of the grid that will be found in the workingset")]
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

		[Category("Agent Properties"),
		Description("The 'workingset' name of the settings coordinator")]
		public string SettingsCoordinator
		{
			get
			{
				return _settingsCoordinatorName;
			}
			set
			{
				_settingsCoordinatorName = value;
			}
		}
		#endregion

		#region Private Instance Methods
		private void StoreStyles()
		{
			// this can happen if the grid is validated during load - a grid will validate 
			// itself if any button is clicked - This is natural behavior in the grid.
			if (_loading)
				return;

			GridState state = new GridState();			
			state.FrozenCount = _grid.Model.Cols.FrozenCount;
			state.RowHeaderHeight = _grid.Model.RowHeights[0];
			
			for (int i=0;i<_grid.GridBoundColumns.Count;i++)
			{
				// Grid column indices are 1-based because column 0 is the row header, so bound
				// column i sits at grid column i+1.
				if (_grid[0,i+1].Tag is ListSortDirection)
				{
					state.SortColumn = i+1;
					state.SortDirection = (ListSortDirection)_grid[0,i+1].Tag;
				}

				GridBoundColumn col = _grid.GridBoundColumns[i];
				// The current grid position is looked up by MappingName, which is why mapping
				// names must be unique in the collection.
				int index = _grid.DataBoundGridModel.NameToColIndex(col.MappingName);

				ColState cs = new ColState();
				cs.DataName = col.MappingName;
				cs.Hidden = _grid.GetColHidden(index);
			
				int[] width = _grid.Model.ColWidths.GetRange(index, index);
				cs.Width = width[0];
				cs.Location = index;
				state.Columns.Add(cs);
			}

			_settingsCoordinator.Store(this.InstanceName, state, true);
		}

		private void LoadStyles()
		{
			try
			{
				// Set before anything is changed and cleared in finally, so validation events
				// raised during load never store a partial state.
				_loading = true;
				
				GridState state = (GridState)_settingsCoordinator.Load(this.InstanceName, typeof(GridState), true);
			
				// exit here if there is nothing to load
				if (state == null)
					return;
				
				ColumnManager cm = new ColumnManager(state.Columns);
			
				ArrayList columnCollection = new ArrayList();
			
				foreach (GridBoundColumn col in _grid.GridBoundColumns)
					columnCollection.Add(col);
			
				// Columns are reordered by the saved state before widths and hidden flags are
				// applied, so each saved Location refers to the new order.
				columnCollection.Sort(cm);

				_grid.GridBoundColumns.Clear();
				_grid.GridBoundColumns.AddRange((GridBoundColumn[])columnCollection.ToArray(typeof(GridBoundColumn)));
				// Resize-to-fit is switched off so it does not overwrite the restored widths.
				_grid.AllowResizeToFit = false;

				int pos;

				foreach (GridBoundColumn col in _grid.GridBoundColumns)
				{
					pos = cm.GetState(col.MappingName).Location;
					_grid.Model.ColWidths[pos] = cm.GetState(col.MappingName).Width;
					
					// A saved width of zero resets the column to its default size instead of
					// leaving it with no width.
					if (_grid.Model.ColWidths[pos] == 0)
						_grid.Model.ColWidths.ResetSize(pos);

					_grid.Model.HideCols[pos]  = cm.GetState(col.MappingName).Hidden;
				}

				if (state.FrozenCount > 0)
					_grid.Model.Cols.FreezeRange(1, state.FrozenCount);

				if (state.SortColumn > 0)
				{
					// SortColumn toggles direction on each call: the first call sorts ascending
					// and a second call flips it to descending.
					_grid.SortColumn(state.SortColumn);

					if (state.SortDirection == ListSortDirection.Descending)
						_grid.SortColumn(state.SortColumn);

					// The header cell Tag is how StoreStyles finds the sort column, so it must be
					// restored here or the sort is lost at the next save.
					_grid[0, state.SortColumn].Tag = state.SortDirection;
				}

				if (state.RowHeaderHeight > 0)
					_grid.Model.RowHeights[0] = state.RowHeaderHeight;

				_grid.Refresh();
			}
			catch (Exception)
			{
				// Any failure while applying a saved layout clears the stored state, so a corrupt
				// or stale layout is dropped instead of failing on every activation.
				_settingsCoordinator.Store(this.InstanceName, null, true);
			}
			finally
			{
				_loading = false;
			}
		}
		#endregion

		#region Private Instance Event Handlers
		private void coordinator_Save()
		{
			StoreStyles();
		}

		private void _grid_Validated(object sender, System.EventArgs e)
		{
			StoreStyles();
		}
		#endregion

		#region Private Instance Fields
        private StoreFlags _storeFlags = StoreFlags.All;		
        private bool _loading = false;
		private GridDataBoundGrid _grid = null;
		private string _gridName = "Grid";
		private string _settingsCoordinatorName = "SettingsCoordinator";
		private SettingsCoordinator _settingsCoordinator = null;
		#endregion

	}
}
