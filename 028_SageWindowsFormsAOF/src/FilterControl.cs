/*
 * Shows a drop-down of saved filters next to a button that opens a filter manager, and applies the
 * chosen filter as a row filter on a bound grid's data source. The filter list is read from a
 * SettingsCoordinator under the FilterLocation key, and the current filter is kept under
 * "currentFilter" plus that key. Loading waits until EndInit has set a pending flag, then runs
 * whenever FilterLocation or Coordinator is assigned and both a coordinator and a non-empty
 * location are present. The static Filters events either reload the list or switch the current
 * filter, and Dispose unhooks them. Each selection path ends in ApplyFilter.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

using Sage.AOF;

using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	public class FilterControl : System.Windows.Forms.UserControl, ISupportInitialize
    {
        private System.Windows.Forms.ComboBox _filterList;
		private System.Windows.Forms.Button _modifyButton;

        private System.ComponentModel.Container components;

        private SettingsCoordinator _settingsCoordinator = null;
        private GridDataBoundGrid _targetGrid = null;
        private Filter _currentFilter = null;
        private Filters _filters = null;
        private string _fileName = "";
        private StringCollection _controlColumns = new StringCollection();
        /// <summary>
        /// Set to true only by EndInit and never reset, so every later assignment of FilterLocation
        /// or a non-null Coordinator reloads settings.
        /// </summary>
        private bool _pendingLoad = false;

        #region Constructors
        public FilterControl()
        {
            InitializeComponent();

            // These are static events, so the handlers keep this instance reachable until Dispose
            // removes them.
            Filters.FiltersChanged += new Filters.FiltersChangedHandler(Filters_FiltersChanged);
            Filters.FilterApplied +=new Filters.FilterAppliedHandler(Filters_FilterApplied);
        }
        #endregion

        #region Properties
        [Description("The file name to where filters will be saved and loaded.  This should coordinate with the instance name of any filter " +
             "agent whose data you need to coordinate.")]
		public string FilterLocation
		{
			get
			{
				return _fileName;
			}
			set
			{
				_fileName = value;
				// LoadSettings itself does nothing until both a coordinator and a non-empty
				// location exist, so the two properties may be set in either order.
				if (_pendingLoad)
					LoadSettings();
			}
		}

        [Description("The grid on which you are applying these filters")]
        public GridDataBoundGrid TargetGrid
        {
            get
            {
                return _targetGrid;
            }
            set
            {
                _targetGrid = value;
            }
        }

        [Browsable(false)]
        [Description("The set of control columns for this grid (columns you don't want available in any lists or dialogs)")]
        public StringCollection ControlColumns
        {
            get
            {
                return _controlColumns;
            }
            set
            {
                _controlColumns = value;
            }
        }
        
        [Browsable(false)]
        public SettingsCoordinator Coordinator
        {
            get
            {
                return _settingsCoordinator;
            }
            set
            {
                _settingsCoordinator = value;
                if (_settingsCoordinator != null)
                {
                    if (_pendingLoad)
                        LoadSettings();

                    // When the coordinator raises Save, the current filter is stored under
                    // "currentFilter" plus the location.
                    _settingsCoordinator.Save += new SettingsCoordinator.SaveHandler(_settingsCoordinator_Save);
                }
            }
        }
        #endregion

        #region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {
            this._filterList = new System.Windows.Forms.ComboBox();
            this._modifyButton = new System.Windows.Forms.Button();
            this.SuspendLayout();

            this._filterList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this._filterList.Location = new System.Drawing.Point(8, 4);
            this._filterList.Name = "FilterList";
            this._filterList.Size = new System.Drawing.Size(212, 21);
            this._filterList.TabIndex = 0;
            this._filterList.SelectedIndexChanged += new System.EventHandler(this.FilterList_SelectedIndexChanged);
            // 
            // _modifyButton
            // 
            this._modifyButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this._modifyButton.Location = new System.Drawing.Point(224, 4);
            this._modifyButton.Name = "ModifyButton";
            this._modifyButton.Size = new System.Drawing.Size(88, 23);
            this._modifyButton.TabIndex = 1;
            this._modifyButton.Text = "Modify Filters...";
            this._modifyButton.Click += new EventHandler(ModifyButton_Click);

            this.Controls.Add(this._modifyButton);
            this.Controls.Add(this._filterList);
            this.Name = "FilterControl";
            this.Size = new System.Drawing.Size(319, 31);
            this.ResumeLayout(false);
        }
        #endregion

        #region Button Events
        private void ModifyButton_Click(object sender, EventArgs e)
        {
            // The dialog and the reload below both read through the coordinator, so it must be set
            // first.
            if (_settingsCoordinator == null)
                throw new ArgumentException(StringTable.GetString("FilterControlNeedsSettingsCoordinator"));

            FilterManagerDialog dialog = new FilterManagerDialog(_settingsCoordinator, _fileName, _controlColumns, _targetGrid);
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                _currentFilter = dialog.CurrentFilter;
                this.ApplyFilter();
            }
            // reload the list of filters from the settings coordinator
            Filters NewFilters = (Filters)_settingsCoordinator.Load(_fileName, typeof(Filters), true);
            if(NewFilters != null)
                _filters = NewFilters;

            UpdateList();
        }
        #endregion

        #region Event Handlers
        private void FilterList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // An index of -1 occurs while UpdateList has just cleared the items.
            if (_filterList.SelectedIndex == -1)
            {
                return;
            }
            if (_filterList.SelectedIndex == 0)
            {
                _currentFilter = null;
            }
            else
            {
                // Item 0 is the "<<No Filter>>" placeholder, so combo index i maps to FilterList[i
                // - 1]. For example, selecting item 2 picks FilterList[1].
                _currentFilter = (Filter)_filters.FilterList[_filterList.SelectedIndex - 1];
            }
            ApplyFilter();
        }

        private void Filters_FiltersChanged()
        {
            if (_settingsCoordinator == null)
                throw new ArgumentException(StringTable.GetString("FilterControlNeedsSettingsCoordinator"));

            _filters = (Filters)_settingsCoordinator.Load(_fileName, typeof(Filters), true);
            // Falls back to an empty set so that UpdateList can read FilterList.Count.
            if (_filters == null)
                _filters = new Filters();
            UpdateList();
        }

        private void _settingsCoordinator_Save()
        {
            _settingsCoordinator.Store("currentFilter" + _fileName, _currentFilter, true);
        }

        /// <summary>
        /// Adopts a filter applied elsewhere, redraws the list, and refilters this grid.
        /// </summary>
        private void Filters_FilterApplied(Filter filter)
        {
            this._currentFilter = filter;
            this.UpdateList();
            this.ApplyFilter();
        }
        #endregion

        #region Private Methods
        private void UpdateList()
        {
            // Rebuilds the items with the placeholder first and then the names in FilterList
            // order, which keeps the index offset used in FilterList_SelectedIndexChanged valid.
            _filterList.Items.Clear();
            _filterList.Items.Add("<<No Filter>>");
            // With no saved filters, Text is left unset, so nothing ends up selected.
            if (_filters.FilterList.Count == 0)
            {
                return;
            }
            foreach (Filter tempFilter in _filters.FilterList)
            {
                _filterList.Items.Add(tempFilter.Name);
            }
            // On a DropDownList combo, assigning Text selects the item with that text, which can
            // raise SelectedIndexChanged and so reapply the filter.
            if (_currentFilter == null)
            {
                _filterList.Text = "<<No Filter>>";
            }
            else
            {
                _filterList.Text = _currentFilter.Name;
            }
        }

        /// <summary>
        /// Restores the filter list and the last current filter. A null current filter means no
        /// filter.
        /// </summary>
        private void LoadSettings()
        {
            if (this._settingsCoordinator != null && this._fileName.Length > 0)
            {
                // restore
                this._filters = (Filters)this._settingsCoordinator.Load(_fileName, typeof(Filters), true);
                if (this._filters == null)
                    this._filters = new Filters();

                // Uses the same key that _settingsCoordinator_Save writes to.
                _currentFilter = (Filter)this._settingsCoordinator.Load("currentFilter" + this._fileName, typeof(Filter), true);
                this.UpdateList();
            }
        }
        #endregion

        #region Public Methods
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if ( disposing )
            {
                Filters.FiltersChanged -= new Filters.FiltersChangedHandler(Filters_FiltersChanged);
                Filters.FilterApplied -= new Filters.FilterAppliedHandler(Filters_FilterApplied);
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		/// <summary>
		/// Pushes the current filter's selection criteria into the RowFilter of the grid's
		/// underlying view. With no target grid it does nothing.
		/// </summary>
		private void ApplyFilter()
		{
            if (this._targetGrid == null)
                return;

            // Only a null source, a DataTable, a DataView or a SortableDataView is accepted. Any
            // other source type throws.
            if (this._targetGrid.Binder.DataSource != null && !(this._targetGrid.Binder.DataSource is DataTable)
                && !(this._targetGrid.Binder.DataSource is DataView) && !(this._targetGrid.Binder.DataSource is Sage.AOF.SortableDataView))
                throw new ArgumentException(StringTable.GetString("BadGridType"));

            // An empty RowFilter removes any filtering, which is the case when no filter is
            // chosen.
            string filterSQL = "";
            if( _currentFilter != null )
                filterSQL = _currentFilter.GetSelectionCriteria();

            // hack a bit here since the SFGrid doesn't refresh the grid just with this call...

            DataTable dt = null;
            object savedSource = this._targetGrid.Binder.DataSource;

            // For a DataTable the filter goes on its DefaultView.
            if (this._targetGrid.Binder.DataSource is DataTable)
                dt = (DataTable)this._targetGrid.Binder.DataSource;

            if (dt != null)
                dt.DefaultView.RowFilter = filterSQL;
            else
            {
                if (this._targetGrid.Binder.DataSource is DataView)
                    ((DataView)this._targetGrid.Binder.DataSource).RowFilter = filterSQL;
                else if (this._targetGrid.Binder.DataSource is Sage.AOF.SortableDataView)
                    ((Sage.AOF.SortableDataView)this._targetGrid.Binder.DataSource).UnderlyingDataView.RowFilter = filterSQL;
            }

            // The source captured before filtering is assigned back, so the grid is rebound to the
            // same object.
            this._targetGrid.Binder.DataSource = savedSource;
        }
        #endregion

        #region Designer Methods
        public void BeginInit()
        {
            // do nothing - we'll just watch what the settings coordinator wants.
        }

        public void EndInit()
        {
            // Loading does not happen here; it happens on the next assignment of FilterLocation or
            // Coordinator.
            _pendingLoad = true;
        }
        #endregion
    }
}
