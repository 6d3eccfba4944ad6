/*
 * Shows a modal dialog with a checked list of column names. The constructor fills the list from
 * all, checking those also in selected, and copies selected into Results, so a cancelled dialog
 * hands back the starting choice. Only the OK click rebuilds Results from the checked items.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF.Design
{
	/// <summary>
	/// Lets the developer check columns of a grid: every column of the list given, those already
	/// chosen checked. On OK, Results holds the columns checked.
	/// </summary>
	public class ColumnSelector : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label PromptLabel;
		private System.Windows.Forms.CheckedListBox ColumnList;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelDialogButton;
		private System.ComponentModel.Container components = null;

		private StringCollection _results = new StringCollection();

		public ColumnSelector(StringCollection selected, StringCollection all, string prompt)
		{
			InitializeComponent();
			PromptLabel.Text = prompt;
			if (all != null)
			{
				foreach (string column in all)
				{
					// StringCollection.Contains is case-sensitive. A selected name missing from
					// all is not shown, yet it stays in Results unless OK rebuilds them.
					ColumnList.Items.Add(column, selected != null && selected.Contains(column));
				}
			}
			if (selected != null)
			{
				foreach (string column in selected)
				{
					_results.Add(column);
				}
			}
		}

		/// <summary>
		/// The columns checked when the dialog was closed with OK.
		/// </summary>
		public StringCollection Results
		{
			get { return _results; }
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
			this.PromptLabel = new System.Windows.Forms.Label();
			this.ColumnList = new System.Windows.Forms.CheckedListBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelDialogButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// PromptLabel
			// 
			this.PromptLabel.Location = new System.Drawing.Point(8, 8);
			this.PromptLabel.Name = "PromptLabel";
			this.PromptLabel.Size = new System.Drawing.Size(272, 32);
			this.PromptLabel.TabIndex = 0;
			// 
			// ColumnList
			// 
			this.ColumnList.CheckOnClick = true;
			this.ColumnList.Location = new System.Drawing.Point(8, 44);
			this.ColumnList.Name = "ColumnList";
			this.ColumnList.Size = new System.Drawing.Size(272, 184);
			this.ColumnList.TabIndex = 1;
			// 
			// OkButton
			// 
			this.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.OkButton.Location = new System.Drawing.Point(124, 236);
			this.OkButton.Name = "OkButton";
			this.OkButton.TabIndex = 2;
			this.OkButton.Text = "OK";
			this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
			// 
			// CancelDialogButton
			// 
			this.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelDialogButton.Location = new System.Drawing.Point(205, 236);
			this.CancelDialogButton.Name = "CancelDialogButton";
			this.CancelDialogButton.TabIndex = 3;
			this.CancelDialogButton.Text = "Cancel";
			// 
			// ColumnSelector
			// 
			this.AcceptButton = this.OkButton;
			this.CancelButton = this.CancelDialogButton;
			this.ClientSize = new System.Drawing.Size(288, 267);
			this.Controls.Add(this.PromptLabel);
			this.Controls.Add(this.ColumnList);
			this.Controls.Add(this.OkButton);
			this.Controls.Add(this.CancelDialogButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ColumnSelector";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Select Columns";
			this.ResumeLayout(false);
		}
		#endregion

		private void OkButton_Click(object sender, EventArgs e)
		{
			// Replaces the collection rather than clearing it, so a Results reference taken
			// earlier keeps the old names.
			_results = new StringCollection();
			foreach (object item in ColumnList.CheckedItems)
			{
				// Checked items come in list order, which is the order of all rather than of
				// selected.
				_results.Add((string)item);
			}
		}
	}
}
