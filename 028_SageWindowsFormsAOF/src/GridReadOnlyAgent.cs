/*
 * Turns a data-bound grid from the working set into a read-only list that selects whole rows, with
 * best-fit sizing. OnActivate switches off adding, editing, grid lines and current-cell
 * activation. It then chooses single or extended row selection from MultipleRowSelect. Next it
 * registers a best-fit adapter under the grid name plus "_BestFitAdapter" and activates a best-fit
 * agent that refers to that name. Grid, BestFitInterval and ControlExtender are stored on those
 * two helper objects rather than in fields here.
 */
using System.Windows.Forms;
using System.Reflection;
using System.ComponentModel;
using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;

using Sage.AOF;
using Sage.Messaging;

namespace Sage.Windows.Forms.AOF
{
	[Category("Grid"), 
	Description("Makes your grid read-only with best fit capability on the sort column.")]
	public class GridReadOnlyAgent : Agent
	{
		private string _gridName = "";
		private GridDataBoundGrid _grid;
        /// <summary>
        /// Created together with the agent, so the Grid and ControlExtender setters can forward to
        /// it before OnActivate runs.
        /// </summary>
        private GridBestFitAdapterAgent _bestFitAdapter = new GridBestFitAdapterAgent();
        private BestFitAgent _bestFitAgent = new BestFitAgent();
        private bool _multipleRowSelect = true;

		protected override void OnActivate()
		{
			_grid = (GridDataBoundGrid)this.workingSet.GetValue(this.Grid);
			_grid.Binder.EnableAddNew = false;
			_grid.Model.ReadOnly = true;
			_grid.EnableEdit = false;
			_grid.Properties.DisplayHorzLines = false;
			_grid.Properties.DisplayVertLines = false;

            _grid.Model.Options.EnterKeyBehavior = GridDirectionType.None;
            _grid.Model.Options.WrapCellBehavior = GridWrapCellBehavior.None;
            _grid.Model.Options.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.GrayWhenLostFocus;

            _grid.CurrentCellKeyDown += new KeyEventHandler(_grid_CurrentCellKeyDown);
            _grid.CurrentCellActivating+=new GridCurrentCellActivatingEventHandler(_grid_CurrentCellActivating);

            // No cell enters edit mode on click; together with the activating handler below, this
            // keeps the current cell in the row header column.
            _grid.DataBoundGridModel.Options.ActivateCurrentCellBehavior = GridCellActivateAction.None;

            if (_multipleRowSelect == true)
            {
                // Multiple mode allows Shift-extended row selection and shows row headers;
                // otherwise one row is selected at a time and the headers are hidden.
                _grid.DataBoundGridModel.Options.AllowSelection = GridSelectionFlags.Row | GridSelectionFlags.Multiple | GridSelectionFlags.Shift;
                _grid.Properties.RowHeaders = true;
                _grid.ListBoxSelectionMode = SelectionMode.MultiExtended;
            }
            else
            {
                _grid.DataBoundGridModel.Options.AllowSelection = GridSelectionFlags.Row;
                _grid.Properties.RowHeaders = false;
                _grid.ListBoxSelectionMode = SelectionMode.One;
            }

            string bestFitAdapterName = this.Grid + "_BestFitAdapter";
            // The adapter is stored in the working set and activated before the best-fit agent,
            // which is given only its working set name.
            this.workingSet.SetValue(bestFitAdapterName, _bestFitAdapter);
            _bestFitAdapter.Activate(this.workingSet);

            _bestFitAgent.BestFitAdapterName = bestFitAdapterName;
            _bestFitAgent.Activate(this.workingSet);

            // Starts on the first record, in the row header column.
            _grid.CurrentCell.SetCurrentCellNoActivate(1, 0);
		}

        [CategoryAttribute("Agent Properties"),
        Description("The name of the grid that will be found in the workingset")]
		public string Grid
		{
			get{return this._gridName;}
			set
			{
				this._gridName = value;
				// Keeps the adapter's grid name in step with this agent's.
				this._bestFitAdapter.GridName = value;
			}
		}

        [CategoryAttribute("Agent Properties"),
        Description("Time allowed for best-fit")]
        public int BestFitInterval
        {
            get { return this._bestFitAgent.BestFitInterval; }
            set { this._bestFitAgent.BestFitInterval = value; }
        }

        [Description("Multiple row select flag"),
        CategoryAttribute("Agent Properties")]
        public bool MultipleRowSelect
        {
            get{return this._multipleRowSelect;}
            set{this._multipleRowSelect = value;}
        }

        [CategoryAttribute("Agent Properties"),
        Description("The name of the control extender as it appears in the working set.  Required for best fit on formatted fields")]
        public string ControlExtender
        {
            get { return this._bestFitAdapter.ControlExtender; }
            set { this._bestFitAdapter.ControlExtender = value; }
        }

        protected override void Dispose(bool disposing)
        {
        }

        private void _grid_CurrentCellKeyDown(object sender, KeyEventArgs e)
        {
            // Tab and Shift+Tab move focus to the next or previous control in the parent's tab
            // order, wrapping around, instead of moving between cells; marking them handled stops
            // the grid acting on them.
            if (e.KeyCode == Keys.Tab && e.Shift == false)
            {
                Control parent = _grid.Parent;
                parent.SelectNextControl(_grid, true, true, true, true);
                e.Handled = true;
            }
            else if (e.KeyCode == Keys.Tab && e.Shift == true)
            {
                Control parent = _grid.Parent;
                parent.SelectNextControl(_grid, false, true, true, true);
                e.Handled = true;
            }
            else if (e.KeyCode == Keys.F2)
            {
                // F2 is swallowed so that it has no effect on the grid.
                e.Handled = true;
            }
        }

        private void _grid_CurrentCellActivating(object sender, GridCurrentCellActivatingEventArgs e)
        {
            // Every activation is redirected to column 0, the row header column, of the same row.
            e.ColIndex = 0;
        }
	}
}
