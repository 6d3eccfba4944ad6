using System;
using System.Windows.Forms;
using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// The shared combo box: a data-bound combo whose drop-down is a grid list (ListControl). A
	/// row chosen in the grid becomes the combo's text and selected value; the text it had when
	/// set up (SavedValue) can be brought back after the list is requeried; pasted text goes
	/// through Pasting first.
	/// </summary>
	public class ComboBoxExt1 : ComboBoxBaseDataBound
	{
		private string _savedValue = "";
		private PopupControlContainer _watchedContainer;

		public event PasteHandler Pasting;

		/// <summary>
		/// Whether the value may be cleared (a grid cell editing it then takes Delete).
		/// </summary>
		public bool AllowNull { get; set; }

		/// <summary>
		/// The text kept to restore after the list changes.
		/// </summary>
		public string SavedValue
		{
			get { return _savedValue; }
			set { _savedValue = value == null ? "" : value; }
		}

		/// <summary>
		/// The grid list's selected value, or the combo's own without one.
		/// </summary>
		public new object SelectedValue
		{
			get
			{
				GridListControl gridList = this.ListControl as GridListControl;
				return gridList != null ? gridList.SelectedValue : base.SelectedValue;
			}
			set
			{
				GridListControl gridList = this.ListControl as GridListControl;
				if (gridList == null)
				{
					base.SelectedValue = value;
					return;
				}
				gridList.SelectedValue = value;
				UpdateText(false);
			}
		}

		/// <summary>
		/// Shows the grid list's selected row as the text; committed, raises SelectionChangeCommitted.
		/// </summary>
		public void UpdateText(bool committed)
		{
			GridListControl gridList = this.ListControl as GridListControl;
			if (gridList == null)
				return;
			this.Text = gridList.SelectedItem == null ? "" : gridList.GetItemText(gridList.SelectedItem);
			if (committed)
				OnSelectionChangeCommitted(EventArgs.Empty);
		}

		/// <summary>
		/// Selects the row showing SavedValue again, or puts SavedValue back as the text.
		/// </summary>
		public void RestoreSavedValue()
		{
			GridListControl gridList = this.ListControl as GridListControl;
			int index = FindItem(_savedValue);
			if (gridList != null && index >= 0)
			{
				gridList.SelectedIndex = index;
				UpdateText(false);
			}
			else
			{
				this.Text = _savedValue;
			}
		}

		/// <summary>
		/// The index of the row whose shown text is the text given; -1 if none.
		/// </summary>
		public int FindItem(string text)
		{
			GridListControl gridList = this.ListControl as GridListControl;
			if (gridList == null)
				return FindStringExact(text);
			System.Collections.IList items = GetItems(gridList);
			for (int i = 0; items != null && i < items.Count; i++)
			{
				if (string.Compare(gridList.GetItemText(items[i]), text, true) == 0)
					return i;
			}
			return -1;
		}

		/// <summary>
		/// Pastes the clipboard's text, as Pasting handlers leave it, over the selected text.
		/// </summary>
		public void Paste()
		{
			if (!Clipboard.ContainsText())
				return;
			PasteEventArgs args = new PasteEventArgs(Clipboard.GetText());
			if (Pasting != null)
				Pasting(this, args);
			this.SelectedText = args.Text;
		}

		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			if (keyData == (Keys.Control | Keys.V) || keyData == (Keys.Shift | Keys.Insert))
			{
				Paste();
				return true;
			}
			return base.ProcessCmdKey(ref msg, keyData);
		}

		protected override void OnDropDown(EventArgs e)
		{
			base.OnDropDown(e);
			if (this.PopupContainer != null && this.PopupContainer != _watchedContainer)
			{
				_watchedContainer = this.PopupContainer;
				_watchedContainer.CloseUp += new PopupClosedEventHandler(PopupContainer_CloseUp);
			}
		}

		private void PopupContainer_CloseUp(object sender, PopupClosedEventArgs e)
		{
			if (e.PopupCloseType == PopupCloseType.Done)
				UpdateText(true);
		}

		private static System.Collections.IList GetItems(GridListControl gridList)
		{
			if (gridList.DataSource is System.ComponentModel.IListSource)
				return ((System.ComponentModel.IListSource)gridList.DataSource).GetList();
			return gridList.DataSource as System.Collections.IList;
		}
	}
}
