/*
 * Lets the user choose which columns to show. The caller sets FullList and CheckedList, calls
 * UpdateUIList and shows the dialog. OK rebuilds CheckedList from the checked items in list order
 * and closes with DialogResult.OK. Cancel leaves CheckedList as it was set. Show All checks every
 * item without closing the dialog.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Lists the columns that may be hidden (FullList), those shown checked (CheckedList); on OK
	/// CheckedList holds the columns left checked.
	/// </summary>
	public class ShowHideColumnsDialog : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label InstructionsLabel;
		private System.Windows.Forms.CheckedListBox ColumnList;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelDialogButton;
		private System.Windows.Forms.Button ShowAllButton;
		private System.ComponentModel.Container components = null;

		private StringCollection _fullList = new StringCollection();
		private StringCollection _checkedList = new StringCollection();

		public ShowHideColumnsDialog()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Every column the dialog lists.
		/// </summary>
		public StringCollection FullList
		{
			get { return _fullList; }
			set { _fullList = value == null ? new StringCollection() : value; }
		}

		/// <summary>
		/// The columns shown: checked in the list.
		/// </summary>
		public StringCollection CheckedList
		{
			get { return _checkedList; }
			set { _checkedList = value == null ? new StringCollection() : value; }
		}

		/// <summary>
		/// Fills the list from FullList, checking the columns of CheckedList.
		/// </summary>
		public void UpdateUIList()
		{
			// Clearing first means a repeated call does not list any column twice.
			ColumnList.Items.Clear();
			foreach (string column in _fullList)
			{
				// StringCollection.Contains compares case-sensitively, so a column is checked only
				// when its name matches exactly.
				ColumnList.Items.Add(column, _checkedList.Contains(column));
			}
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
			this.InstructionsLabel = new System.Windows.Forms.Label();
			this.ColumnList = new System.Windows.Forms.CheckedListBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelDialogButton = new System.Windows.Forms.Button();
			this.ShowAllButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// InstructionsLabel
			// 
			this.InstructionsLabel.Location = new System.Drawing.Point(8, 8);
			this.InstructionsLabel.Name = "InstructionsLabel";
			this.InstructionsLabel.Size = new System.Drawing.Size(264, 16);
			this.InstructionsLabel.TabIndex = 0;
			this.InstructionsLabel.Text = "&Check the columns to show:";
			// 
			// ColumnList
			// 
			this.ColumnList.CheckOnClick = true;
			this.ColumnList.Location = new System.Drawing.Point(8, 28);
			this.ColumnList.Name = "ColumnList";
			this.ColumnList.Size = new System.Drawing.Size(264, 184);
			this.ColumnList.TabIndex = 1;
			// 
			// ShowAllButton
			// 
			this.ShowAllButton.Location = new System.Drawing.Point(8, 220);
			this.ShowAllButton.Name = "ShowAllButton";
			this.ShowAllButton.Size = new System.Drawing.Size(75, 23);
			this.ShowAllButton.TabIndex = 2;
			this.ShowAllButton.Text = "Show &All";
			this.ShowAllButton.Click += new System.EventHandler(this.ShowAllButton_Click);
			// 
			// OkButton
			// 
			this.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.OkButton.Location = new System.Drawing.Point(116, 220);
			this.OkButton.Name = "OkButton";
			this.OkButton.Size = new System.Drawing.Size(75, 23);
			this.OkButton.TabIndex = 3;
			this.OkButton.Text = "OK";
			this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
			// 
			// CancelDialogButton
			// 
			this.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelDialogButton.Location = new System.Drawing.Point(197, 220);
			this.CancelDialogButton.Name = "CancelDialogButton";
			this.CancelDialogButton.Size = new System.Drawing.Size(75, 23);
			this.CancelDialogButton.TabIndex = 4;
			this.CancelDialogButton.Text = "Cancel";
			// 
			// ShowHideColumnsDialog
			// 
			this.AcceptButton = this.OkButton;
			this.CancelButton = this.CancelDialogButton;
			this.ClientSize = new System.Drawing.Size(280, 251);
			this.Controls.Add(this.InstructionsLabel);
			this.Controls.Add(this.ColumnList);
			this.Controls.Add(this.ShowAllButton);
			this.Controls.Add(this.OkButton);
			this.Controls.Add(this.CancelDialogButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ShowHideColumnsDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = StringTable.GetString("HideShowColumns");
			this.ResumeLayout(false);
		}
		#endregion

		private void ShowAllButton_Click(object sender, EventArgs e)
		{
			for (int i = 0; i < ColumnList.Items.Count; i++)
			{
				ColumnList.SetItemChecked(i, true);
			}
		}

		private void OkButton_Click(object sender, EventArgs e)
		{
			// A new collection is built instead of clearing the old one, so the collection the
			// caller passed in stays unchanged.
			_checkedList = new StringCollection();
			foreach (object item in ColumnList.CheckedItems)
			{
				_checkedList.Add((string)item);
			}
		}
	}
}
