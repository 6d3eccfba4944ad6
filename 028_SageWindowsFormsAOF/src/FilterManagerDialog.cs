/*
 * Manages the named filters of a grid. It loads the Filters list and the last chosen filter from
 * the settings coordinator, under keys built from the file name, and lists them behind a first
 * no-filter entry. New, Edit and Delete change only the in-memory list and set _changed. OK stores
 * the selected filter every time, but writes the list back and calls Filters.FireFiltersChanged
 * only after a change; Cancel stores nothing.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Windows.Forms;

using Sage.AOF;

using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Manages the saved filters of a grid: they are kept (as Filters) through the settings
	/// coordinator under the file name given. New and Edit open the FilterDialog on a filter,
	/// Delete removes one. On OK the list is saved and CurrentFilter is the filter chosen, or null
	/// for "&lt;&lt;No Filter&gt;&gt;".
	/// </summary>
	internal class FilterManagerDialog : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label FiltersLabel;
		private System.Windows.Forms.ListBox FilterList;
		private System.Windows.Forms.Button NewButton;
		private System.Windows.Forms.Button EditButton;
		private System.Windows.Forms.Button DeleteButton;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelDialogButton;
		private System.ComponentModel.Container components = null;

		private SettingsCoordinator _settingsCoordinator;
		private string _fileName;
		private StringCollection _controlColumns;
		private GridDataBoundGrid _grid;
		private Filters _filters;
		private Filter _currentFilter = null;
		private bool _changed = false;

		public FilterManagerDialog(SettingsCoordinator settingsCoordinator, string fileName, StringCollection controlColumns, GridDataBoundGrid grid)
		{
			InitializeComponent();

			_settingsCoordinator = settingsCoordinator;
			_fileName = fileName;
			_controlColumns = controlColumns;
			_grid = grid;

			// A missing file is an empty set of filters.
			_filters = (Filters)_settingsCoordinator.Load(_fileName, typeof(Filters), true);
			if (_filters == null)
				_filters = new Filters();

			// The filter last applied is chosen again.
			_currentFilter = (Filter)_settingsCoordinator.Load("currentFilter" + _fileName, typeof(Filter), true);
			// Selects the loaded current filter in the list, or the no-filter entry when it is
			// missing.
			UpdateList();
		}

		/// <summary>
		/// The filter chosen; null for no filter.
		/// </summary>
		public Filter CurrentFilter
		{
			get { return _currentFilter; }
		}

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

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.FiltersLabel = new System.Windows.Forms.Label();
			this.FilterList = new System.Windows.Forms.ListBox();
			this.NewButton = new System.Windows.Forms.Button();
			this.EditButton = new System.Windows.Forms.Button();
			this.DeleteButton = new System.Windows.Forms.Button();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelDialogButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// FiltersLabel
			// 
			this.FiltersLabel.Location = new System.Drawing.Point(8, 8);
			this.FiltersLabel.Name = "FiltersLabel";
			this.FiltersLabel.Size = new System.Drawing.Size(232, 16);
			this.FiltersLabel.TabIndex = 0;
			this.FiltersLabel.Text = "&Filters:";
			// 
			// FilterList
			// 
			this.FilterList.Location = new System.Drawing.Point(8, 28);
			this.FilterList.Name = "FilterList";
			this.FilterList.Size = new System.Drawing.Size(232, 160);
			this.FilterList.TabIndex = 1;
			this.FilterList.DoubleClick += new System.EventHandler(this.EditButton_Click);
			// 
			// NewButton
			// 
			this.NewButton.Location = new System.Drawing.Point(248, 28);
			this.NewButton.Name = "NewButton";
			this.NewButton.TabIndex = 2;
			this.NewButton.Text = "&New...";
			this.NewButton.Click += new System.EventHandler(this.NewButton_Click);
			// 
			// EditButton
			// 
			this.EditButton.Location = new System.Drawing.Point(248, 58);
			this.EditButton.Name = "EditButton";
			this.EditButton.TabIndex = 3;
			this.EditButton.Text = "&Edit...";
			this.EditButton.Click += new System.EventHandler(this.EditButton_Click);
			// 
			// DeleteButton
			// 
			this.DeleteButton.Location = new System.Drawing.Point(248, 88);
			this.DeleteButton.Name = "DeleteButton";
			this.DeleteButton.TabIndex = 4;
			this.DeleteButton.Text = "&Delete";
			this.DeleteButton.Click += new System.EventHandler(this.DeleteButton_Click);
			// 
			// OkButton
			// 
			this.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.OkButton.Location = new System.Drawing.Point(168, 200);
			this.OkButton.Name = "OkButton";
			this.OkButton.TabIndex = 5;
			this.OkButton.Text = "&OK";
			this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
			// 
			// CancelDialogButton
			// 
			this.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelDialogButton.Location = new System.Drawing.Point(248, 200);
			this.CancelDialogButton.Name = "CancelDialogButton";
			this.CancelDialogButton.TabIndex = 6;
			this.CancelDialogButton.Text = "&Cancel";
			// 
			// FilterManagerDialog
			// 
			this.AcceptButton = this.OkButton;
			this.CancelButton = this.CancelDialogButton;
			this.ClientSize = new System.Drawing.Size(330, 231);
			this.Controls.Add(this.FiltersLabel);
			this.Controls.Add(this.FilterList);
			this.Controls.Add(this.NewButton);
			this.Controls.Add(this.EditButton);
			this.Controls.Add(this.DeleteButton);
			this.Controls.Add(this.OkButton);
			this.Controls.Add(this.CancelDialogButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FilterManagerDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Filters";
			this.ResumeLayout(false);
		}
		#endregion

		private void UpdateList()
		{
			FilterList.Items.Clear();
			// Item 0 is the no-filter entry, so list index i maps to FilterList[i - 1].
			// SelectedFilter relies on this offset; for example, item 2 is FilterList[1].
			FilterList.Items.Add(Filters.NOFILTER);
			int selected = 0;
			foreach (Filter filter in _filters.FilterList)
			{
				// A filter without a name is shown as an empty item.
				int index = FilterList.Items.Add(filter.Name == null ? "" : filter.Name);
				// Matched by Name rather than by reference. With duplicate names the last match is
				// selected, and with no match the no-filter entry is.
				if (_currentFilter != null && filter.Name == _currentFilter.Name)
					selected = index;
			}
			FilterList.SelectedIndex = selected;
		}

		/// <summary>
		/// The filter of the selected item; null for "&lt;&lt;No Filter&gt;&gt;".
		/// </summary>
		private Filter SelectedFilter
		{
			get
			{
				int index = FilterList.SelectedIndex;
				// Index 0 (no filter) and -1 (nothing selected) both give null.
				return index > 0 ? (Filter)_filters.FilterList[index - 1] : null;
			}
		}

		private void NewButton_Click(object sender, EventArgs e)
		{
			// A new filter starts with an empty name and becomes the current one if accepted.
			FilterDialog dialog = new FilterDialog(_controlColumns, _grid, new Filter(""));
			if (dialog.ShowDialog(this) == DialogResult.OK)
			{
				_filters.FilterList.Add(dialog.CurrentFilter);
				_currentFilter = dialog.CurrentFilter;
				_changed = true;
				UpdateList();
			}
		}

		private void EditButton_Click(object sender, EventArgs e)
		{
			Filter filter = SelectedFilter;
			// Double-clicking the list also lands here, so double-clicking the no-filter entry
			// does nothing.
			if (filter == null)
				return;
			FilterDialog dialog = new FilterDialog(_controlColumns, _grid, filter);
			if (dialog.ShowDialog(this) == DialogResult.OK)
			{
				// Replaces the filter at its old position, so the list keeps its order.
				_filters.FilterList[_filters.FilterList.IndexOf(filter)] = dialog.CurrentFilter;
				_currentFilter = dialog.CurrentFilter;
				_changed = true;
				UpdateList();
			}
		}

		private void DeleteButton_Click(object sender, EventArgs e)
		{
			Filter filter = SelectedFilter;
			if (filter == null)
				return;
			_filters.FilterList.Remove(filter);
			// Clearing the current filter makes UpdateList select the no-filter entry.
			_currentFilter = null;
			_changed = true;
			UpdateList();
		}

		private void OkButton_Click(object sender, EventArgs e)
		{
			// The final selection decides the result, not the filter last created or edited.
			_currentFilter = SelectedFilter;
			// Stored on every OK, including a null filter for the no-filter entry.
			_settingsCoordinator.Store("currentFilter" + _fileName, _currentFilter, true);
			if (_changed)
			{
				_settingsCoordinator.Store(_fileName, _filters, true);
				// Raised only after the changed list has been stored.
				Filters.FireFiltersChanged();
			}
		}
	}
}
