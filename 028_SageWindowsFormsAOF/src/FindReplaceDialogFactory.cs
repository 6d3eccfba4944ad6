/*
 * Builds a find/replace dialog for a data-bound grid and opens it on one tab. The factory adds one
 * ReplacePanel page per enabled tab and then asks the dialog to show a tab by its title, so pages
 * must be added before Display is called. The dialog maps each TabPage to its ITabPage. Every tab
 * change goes through ShowPage, which tells the page being left that it is hiding and the new page
 * that it is displaying. Pages can share values through the dialog's property table.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using System.Windows.Forms;

using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Makes the find/replace dialog of a grid: a tab for Find and one for Replace (as enabled),
	/// each a ReplacePanel, opened on the Replace tab when asked for.
	/// </summary>
	public sealed class FindReplaceDialogFactory
	{
		private FindReplaceDialogFactory()
		{
		}

		public static Form CreateFindReplaceDialog(bool find, bool replace, GridDataBoundGrid grid, StringCollection controlColumns, bool replaceMode)
		{
			FindReplaceDialog dialog = new FindReplaceDialog();
			if (find)
			{
				ReplacePanel findPanel = new ReplacePanel(grid, controlColumns);
				findPanel.FindMode = true;
				dialog.AddPage(StringTable.GetString("FindTab"), findPanel);
			}
			if (replace)
			{
				ReplacePanel replacePanel = new ReplacePanel(grid, controlColumns);
				dialog.AddPage(StringTable.GetString("ReplaceTab"), replacePanel);
			}
			// Falls back to "ReplaceTab" whenever Find is off. For example, with find=true,
			// replace=false and replaceMode=true, the first test fails because replace is false,
			// so "FindTab" is shown. If both find and replace are false, there are no tabs, and
			// Display finds no match and does nothing.
			dialog.Display(StringTable.GetString(replaceMode && replace || !find ? "ReplaceTab" : "FindTab"));
			return dialog;
		}
	}

	/// <summary>
	/// A tab dialog hosting ITabPages: each page is initialized as it is added, told when it is
	/// left (HidingPage) and shown (DisplayingPage); the pages share named values through it.
	/// </summary>
	internal class FindReplaceDialog : System.Windows.Forms.Form, ITabHost
	{
		private System.Windows.Forms.TabControl Tabs;
		private Hashtable _properties = new Hashtable();
		private Hashtable _pages = new Hashtable();
		private ITabPage _currentPage = null;

		public FindReplaceDialog()
		{
			this.Tabs = new System.Windows.Forms.TabControl();
			this.SuspendLayout();
			this.Tabs.Dock = System.Windows.Forms.DockStyle.Fill;
			this.Tabs.Name = "Tabs";
			this.Tabs.SelectedIndexChanged += new System.EventHandler(this.Tabs_SelectedIndexChanged);
			this.ClientSize = new System.Drawing.Size(496, 240);
			this.Controls.Add(this.Tabs);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FindReplaceDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = StringTable.GetString("FindReplaceTitle");
			this.ResumeLayout(false);
		}

		#region ITabHost Members
		public void SetProperty(string name, object property)
		{
			_properties[name] = property;
		}

		public object GetProperty(string name)
		{
			return _properties[name];
		}

		public void AddPage(string title, ITabPage page)
		{
			// The ampersand is stripped here and again in Display, so a title with a mnemonic
			// marker still matches its tab.
			TabPage tabPage = new TabPage(title.Replace("&", ""));
			Control control = page.GetControl();
			control.Dock = DockStyle.Fill;
			tabPage.Controls.Add(control);
			_pages[tabPage] = page;
			// The page is initialized with this dialog as its host before its tab is added to the
			// control.
			page.Initialize(this, null);
			Tabs.TabPages.Add(tabPage);
		}

		public void Display(string title)
		{
			string name = title.Replace("&", "");
			foreach (TabPage tabPage in Tabs.TabPages)
			{
				if (tabPage.Text == name)
				{
					// Setting SelectedTab to the tab that is already selected does not change the
					// index, so no event fires. ShowPage is therefore called directly here, which
					// is how the first page receives DisplayingPage.
					if (Tabs.SelectedTab == tabPage)
						ShowPage(tabPage);
					else
						Tabs.SelectedTab = tabPage;
					return;
				}
			}
		}
		#endregion

		private void Tabs_SelectedIndexChanged(object sender, EventArgs e)
		{
			ShowPage(Tabs.SelectedTab);
		}

		private void ShowPage(TabPage tabPage)
		{
			// SelectedTab is null when no tab is selected, and then the current page is only
			// hidden.
			ITabPage page = tabPage == null ? null : (ITabPage)_pages[tabPage];
			// Both the event and the direct call in Display can reach this point, and this check
			// stops the same page from being notified twice.
			if (page == _currentPage)
				return;
			if (_currentPage != null)
				_currentPage.HidingPage();
			_currentPage = page;
			if (_currentPage != null)
				_currentPage.DisplayingPage();
		}
	}
}
