/*
 * Presents a modal editor for a single filter, shown as rows of And/Or, column, test and criteria
 * cells in a grid. Editing happens on a copy whose column names are converted from the target
 * grid's mapping names to header texts, so columns are chosen by caption. Columns listed in
 * controlColumns are left out of the choices. On OK, the copy is copied again, its names are
 * converted back to mapping names, CleanFilter is run on it, and the result is exposed through
 * CurrentFilter.
 */
using System;
using System.Drawing;
using System.Collections.Specialized;
using System.Collections;
using System.Windows.Forms;

using Sage.AOF;

using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.AOF
{
	internal class FilterDialog : System.Windows.Forms.Form
	{

        #region Member Variables
        private GridDataBoundGrid _targetGrid;
        private ArrayList _availableColumns = new ArrayList();
        private StringCollection _controlColumns;
        private Filter _currentFilter = new Filter();
        /// <summary>
        /// The copy bound to FilterGrid. _currentFilter is replaced only when OK is clicked.
        /// </summary>
        private Filter _displayFilter = new Filter();
        #endregion


        #region Component Designer generated code
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

		private System.Windows.Forms.Label FilterLabel;
		private System.Windows.Forms.Button cancelButton;
		private GridDataBoundGrid FilterGrid;
		private Syncfusion.Windows.Forms.Grid.GridBoundColumn andOr;
		private Syncfusion.Windows.Forms.Grid.GridBoundColumn ColumnName;
		private Syncfusion.Windows.Forms.Grid.GridBoundColumn Test;
		private Syncfusion.Windows.Forms.Grid.GridBoundColumn Value;
		private System.Windows.Forms.TextBox FilterName;
		private System.Windows.Forms.Button okButton;
        #endregion

        #region Constructor
        public FilterDialog(StringCollection controlColumns, GridDataBoundGrid grid, Filter currentFilter)
        {
            // Required designer support

            InitializeComponent();

            // Other initialization
            this._targetGrid = grid;
            this._controlColumns = controlColumns;
            this._currentFilter = currentFilter;
            // Needs a non-null grid, because it enumerates the grid's bound columns.
            this.UpdateColumnList();  // Update Column List from Binder info...

            // The typed name reaches the display filter only when the text box loses focus.
            FilterName.LostFocus += new EventHandler(this.FilterName_LostFocus);

            FilterGrid.PrepareViewStyleInfo += new GridPrepareViewStyleInfoEventHandler(FilterGrid_PrepareViewStyleInfo);

            // Must run before UpdateDisplay, which binds _displayFilter.FilterRows. Without it,
            // the grid would show the empty initial filter.
            SetupDisplayFilter();
            SetupColumns();
            UpdateDisplay();
        }
        #endregion

        #region Properties
        public Filter CurrentFilter
        {
            get
            {
                // Returns the filter passed in unless OK produced a new one.
                return this._currentFilter;
            }
        }
        #endregion

        #region Dispose
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        #endregion

        #region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.FilterLabel = new System.Windows.Forms.Label();
			this.cancelButton = new System.Windows.Forms.Button();
			this.FilterGrid = new GridDataBoundGrid();
			this.andOr = new Syncfusion.Windows.Forms.Grid.GridBoundColumn();
			this.ColumnName = new Syncfusion.Windows.Forms.Grid.GridBoundColumn();
			this.Test = new Syncfusion.Windows.Forms.Grid.GridBoundColumn();
			this.Value = new Syncfusion.Windows.Forms.Grid.GridBoundColumn();
			this.FilterName = new System.Windows.Forms.TextBox();
			this.okButton = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.FilterGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// FilterLabel
			// 
			this.FilterLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.FilterLabel.Location = new System.Drawing.Point(8, 16);
			this.FilterLabel.Name = "FilterLabel";
			this.FilterLabel.Size = new System.Drawing.Size(48, 16);
			this.FilterLabel.TabIndex = 1;
			this.FilterLabel.Text = "&Filter:";
			// 
			// cancelButton
			// 
			this.cancelButton.Anchor = System.Windows.Forms.AnchorStyles.Right | System.Windows.Forms.AnchorStyles.Bottom;
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cancelButton.Location = new System.Drawing.Point(320, 168);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.TabIndex = 3;
			this.cancelButton.Text = "&Cancel";
			this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
			// 
			// FilterGrid
			// 
			this.FilterGrid.AllowDragSelectedCols = true;
			this.FilterGrid.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.FilterGrid.GridBoundColumns.AddRange(new Syncfusion.Windows.Forms.Grid.GridBoundColumn[] {
																											   this.andOr,
																											   this.ColumnName,
																											   this.Test,
																											   this.Value});
			this.FilterGrid.Location = new System.Drawing.Point(8, 48);
			this.FilterGrid.Name = "FilterGrid";
			this.FilterGrid.OptimizeInsertRemoveCells = true;
			this.FilterGrid.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus;
			this.FilterGrid.Size = new System.Drawing.Size(384, 104);
			this.FilterGrid.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick;
			this.FilterGrid.TabIndex = 7;
			this.FilterGrid.Text = "gridDataBoundGrid1";
			this.FilterGrid.ThemesEnabled = true;
			this.FilterGrid.UseListChangedEvent = true;
			// 
			// andOr
			// 
			this.andOr.HeaderText = "And/Or";
			this.andOr.MappingName = "AndOr";
			this.andOr.StyleInfo.CellType = "ComboBox";
			this.andOr.StyleInfo.DropDownStyle = Syncfusion.Windows.Forms.Grid.GridDropDownStyle.Exclusive;
			// 
			// ColumnName
			// 
			this.ColumnName.HeaderText = "Column Name";
			this.ColumnName.MappingName = "ColumnName";
			this.ColumnName.StyleInfo.CellType = "ComboBox";
			this.ColumnName.StyleInfo.DropDownStyle = Syncfusion.Windows.Forms.Grid.GridDropDownStyle.Exclusive;
			// 
			// Test
			// 
			this.Test.HeaderText = "Test";
			this.Test.MappingName = "Test";
			this.Test.StyleInfo.CellType = "ComboBox";
			this.Test.StyleInfo.DropDownStyle = Syncfusion.Windows.Forms.Grid.GridDropDownStyle.Exclusive;
			// 
			// Value
			// 
			this.Value.HeaderText = "Criteria";
			this.Value.MappingName = "Value";
			// 
			// FilterName
			// 
			this.FilterName.Location = new System.Drawing.Point(64, 12);
			this.FilterName.Name = "FilterName";
			this.FilterName.Size = new System.Drawing.Size(328, 20);
			this.FilterName.TabIndex = 8;
			this.FilterName.Text = "";
			// 
			// okButton
			// 
			this.okButton.Anchor = System.Windows.Forms.AnchorStyles.Right | System.Windows.Forms.AnchorStyles.Bottom;
			this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.okButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.okButton.Location = new System.Drawing.Point(240, 168);
			this.okButton.Name = "okButton";
			this.okButton.TabIndex = 4;
			this.okButton.Text = "&OK";
			this.okButton.Click += new System.EventHandler(this.okButton_Click);
			// 
			// FilterDialog
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(400, 197);
			this.Controls.Add(this.FilterName);
			this.Controls.Add(this.FilterGrid);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.FilterLabel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FilterDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Filter Dialog";
			((System.ComponentModel.ISupportInitialize)(this.FilterGrid)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

        #region Event Handlers
        private void okButton_Click(object sender, EventArgs e)
        {
            // okButton also carries DialogResult.OK, so the caller sees OK after the filter has
            // been written.
            this.WriteCurrentFilter();
            this.Close();
        }

        private void cancelButton_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Supplies the fixed choices for the And/Or and Test combo cells, and the caption list for
        /// the column cell.
        /// </summary>
        private void SetupColumns()
        {
            ArrayList andOrs = new ArrayList();
            ArrayList tests = new ArrayList();
            andOrs.Add("And");
            andOrs.Add("Or");
            tests.Add("=");
            tests.Add("<>");
            tests.Add(">");
            tests.Add("<");
            tests.Add(">=");
            tests.Add("<=");
            tests.Add("LIKE");

            this.andOr.StyleInfo.DataSource = andOrs;
            this.Test.StyleInfo.DataSource = tests;
            this.ColumnName.StyleInfo.DataSource = this._availableColumns;
        }

        private void UpdateColumnList()
        {
            // Fills the list only once. A null controlColumns lets every grid column through.
            if (this._availableColumns.Count == 0)
            {
                foreach (GridBoundColumn col in this._targetGrid.GridBoundColumns)
                {
                    if (this._controlColumns == null || (this._controlColumns != null && !this._controlColumns.Contains(col.MappingName)))
                        this._availableColumns.Add(col.HeaderText);
                }
            }
        }

        private void UpdateDisplay()
        {
            this.FilterGrid.DataSource = this._displayFilter.FilterRows;
            this.FilterName.Text = this._displayFilter.Name;
        }

        private void WriteCurrentFilter()
        {
            // Copies the display filter so that later edits in the grid do not touch the result.
            this._currentFilter = new Filter(this._displayFilter);
            foreach (FilterRow row in this._currentFilter.FilterRows)
            {
                row.ColumnName = this.DisplayToStore(row.ColumnName);
            }
            this._currentFilter.CleanFilter();
        }
        #endregion

        #region Helper Methods
        public void SetupDisplayFilter()
        {
            this._displayFilter = new Filter(this._currentFilter);
            foreach (FilterRow row in this._displayFilter.FilterRows)
            {
                row.ColumnName = StoreToDisplay(row.ColumnName);
            }
        }

        /// <summary>
        /// Maps a mapping name to its header text. For example, a column mapped as "CustName" with
        /// the header "Customer Name" gives "Customer Name". A name with no match becomes "".
        /// </summary>
        private string StoreToDisplay(string columnName)
        {
            string returnValue = "";
            foreach (GridBoundColumn col in this._targetGrid.GridBoundColumns)
            {
                if (col.MappingName == columnName)
                {
                    returnValue = col.HeaderText;
                    break;
                }
            }
            return returnValue;
        }

        /// <summary>
        /// The reverse lookup by header text. An unmatched caption also becomes "". The first match
        /// wins when headers repeat.
        /// </summary>
        private string DisplayToStore(string columnName)
        {
            string returnValue = "";
            foreach (GridBoundColumn col in this._targetGrid.GridBoundColumns)
            {
                if (col.HeaderText == columnName)
                {             
                    returnValue = col.MappingName;
                    break;
                }
            }
            return returnValue;
        }
        #endregion

        private void FilterName_LostFocus(object sender, EventArgs e)
        {
            this._displayFilter.Name = this.FilterName.Text;
        }

        private void FilterGrid_PrepareViewStyleInfo(object sender, GridPrepareViewStyleInfoEventArgs e)
        {
            // Makes the And/Or cell of the first data row static, read-only and disabled, so the
            // first condition offers no And/Or choice.
            if (e.ColIndex == 1 && e.RowIndex == 1)
            {
                e.Style.ReadOnly = true;
                e.Style.Enabled = false;
                e.Style.CellType = "Static";
            }
        }

    }
}
