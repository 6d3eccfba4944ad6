/*
 * Collects a file database's provider, file path, user ID and password, and connects the engine
 * the caller supplies through Engine. The four string properties read and write the text boxes, so
 * a caller can fill them before ShowDialog and read them after. OK passes the values to
 * BinderEngine.Connect and closes with DialogResult.OK only if Connect does not throw. Otherwise
 * it shows the exception's message and the dialog stays open.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Sage.Data;

namespace Sage.Windows.Forms.AOF.Design
{
	/// <summary>
	/// Asks for a database held in a file (its provider, the file, a user and password) and
	/// connects the binder engine to it on OK.
	/// </summary>
	public class FileBasedDialog : Form
	{
		private System.Windows.Forms.Label ProviderLabel;
		private System.Windows.Forms.TextBox Provider;
		private System.Windows.Forms.Label DatabaseLocationLabel;
		private System.Windows.Forms.TextBox DatabaseFile;
		private System.Windows.Forms.Button BrowseButton;
		private System.Windows.Forms.Label UserIDLabel;
		private System.Windows.Forms.TextBox UserID;
		private System.Windows.Forms.Label PasswordLabel;
		private System.Windows.Forms.TextBox Password;
		private System.Windows.Forms.Button OKButton;
		private System.Windows.Forms.Button CancelDialogButton;

		/// <summary>
		/// Set by the caller before OK is pressed, since OKButton_Click calls Connect on it.
		/// </summary>
		private BinderEngine _engine = null;
		/// <summary>
		/// Passed unchanged to Connect; OleDb unless the caller sets ConnectionType.
		/// </summary>
		private BinderEngine.ConnectionType _connectionType = BinderEngine.ConnectionType.OleDb;

		private System.ComponentModel.Container components = null;

		public FileBasedDialog()
		{
			InitializeComponent();
		}

		public BinderEngine Engine
		{
			get{return this._engine;}
			set{this._engine = value;}
		}

		public BinderEngine.ConnectionType ConnectionType
		{
			get{return this._connectionType;}
			set{this._connectionType = value;}
		}

		public string DbProvider
		{
			get{return this.Provider.Text;}
			set{this.Provider.Text = value;}
		}

		public string DatabaseLocation
		{
			get{return this.DatabaseFile.Text;}
			set{this.DatabaseFile.Text = value;}
		}

		public string UserId
		{
			get{return this.UserID.Text;}
			set{this.UserID.Text = value;}
		}

		public string DbPassword
		{
			get{return this.Password.Text;}
			set{this.Password.Text = value;}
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
			this.ProviderLabel = new System.Windows.Forms.Label();
			this.Provider = new System.Windows.Forms.TextBox();
			this.DatabaseLocationLabel = new System.Windows.Forms.Label();
			this.DatabaseFile = new System.Windows.Forms.TextBox();
			this.BrowseButton = new System.Windows.Forms.Button();
			this.UserIDLabel = new System.Windows.Forms.Label();
			this.UserID = new System.Windows.Forms.TextBox();
			this.PasswordLabel = new System.Windows.Forms.Label();
			this.Password = new System.Windows.Forms.TextBox();
			this.OKButton = new System.Windows.Forms.Button();
			this.CancelDialogButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// ProviderLabel
			// 
			this.ProviderLabel.Location = new System.Drawing.Point(8, 12);
			this.ProviderLabel.Name = "ProviderLabel";
			this.ProviderLabel.Size = new System.Drawing.Size(88, 16);
			this.ProviderLabel.TabIndex = 0;
			this.ProviderLabel.Text = "&Provider:";
			// 
			// Provider
			// 
			this.Provider.Location = new System.Drawing.Point(104, 8);
			this.Provider.Name = "Provider";
			this.Provider.Size = new System.Drawing.Size(232, 20);
			this.Provider.TabIndex = 1;
			this.Provider.Text = "";
			// 
			// DatabaseLocationLabel
			// 
			this.DatabaseLocationLabel.Location = new System.Drawing.Point(8, 40);
			this.DatabaseLocationLabel.Name = "DatabaseLocationLabel";
			this.DatabaseLocationLabel.Size = new System.Drawing.Size(88, 16);
			this.DatabaseLocationLabel.TabIndex = 2;
			this.DatabaseLocationLabel.Text = "&Database file:";
			// 
			// DatabaseFile
			// 
			this.DatabaseFile.Location = new System.Drawing.Point(104, 36);
			this.DatabaseFile.Name = "DatabaseFile";
			this.DatabaseFile.Size = new System.Drawing.Size(200, 20);
			this.DatabaseFile.TabIndex = 3;
			this.DatabaseFile.Text = "";
			// 
			// BrowseButton
			// 
			this.BrowseButton.Location = new System.Drawing.Point(308, 35);
			this.BrowseButton.Name = "BrowseButton";
			this.BrowseButton.Size = new System.Drawing.Size(28, 22);
			this.BrowseButton.TabIndex = 4;
			this.BrowseButton.Text = "...";
			this.BrowseButton.Click += new System.EventHandler(this.BrowseButton_Click);
			// 
			// UserIDLabel
			// 
			this.UserIDLabel.Location = new System.Drawing.Point(8, 68);
			this.UserIDLabel.Name = "UserIDLabel";
			this.UserIDLabel.Size = new System.Drawing.Size(88, 16);
			this.UserIDLabel.TabIndex = 5;
			this.UserIDLabel.Text = "&User ID:";
			// 
			// UserID
			// 
			this.UserID.Location = new System.Drawing.Point(104, 64);
			this.UserID.Name = "UserID";
			this.UserID.Size = new System.Drawing.Size(232, 20);
			this.UserID.TabIndex = 6;
			this.UserID.Text = "";
			// 
			// PasswordLabel
			// 
			this.PasswordLabel.Location = new System.Drawing.Point(8, 96);
			this.PasswordLabel.Name = "PasswordLabel";
			this.PasswordLabel.Size = new System.Drawing.Size(88, 16);
			this.PasswordLabel.TabIndex = 7;
			this.PasswordLabel.Text = "Pass&word:";
			// 
			// Password
			// 
			this.Password.Location = new System.Drawing.Point(104, 92);
			this.Password.Name = "Password";
			this.Password.PasswordChar = '*';
			this.Password.Size = new System.Drawing.Size(232, 20);
			this.Password.TabIndex = 8;
			this.Password.Text = "";
			// 
			// OKButton
			// 
			this.OKButton.Location = new System.Drawing.Point(180, 128);
			this.OKButton.Name = "OKButton";
			this.OKButton.TabIndex = 9;
			this.OKButton.Text = "OK";
			this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
			// 
			// CancelDialogButton
			// 
			this.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelDialogButton.Location = new System.Drawing.Point(261, 128);
			this.CancelDialogButton.Name = "CancelDialogButton";
			this.CancelDialogButton.TabIndex = 10;
			this.CancelDialogButton.Text = "Cancel";
			this.CancelDialogButton.Click += new System.EventHandler(this.CancelDialogButton_Click);
			// 
			// FileBasedDialog
			// 
			this.AcceptButton = this.OKButton;
			this.CancelButton = this.CancelDialogButton;
			this.ClientSize = new System.Drawing.Size(344, 159);
			this.Controls.Add(this.ProviderLabel);
			this.Controls.Add(this.Provider);
			this.Controls.Add(this.DatabaseLocationLabel);
			this.Controls.Add(this.DatabaseFile);
			this.Controls.Add(this.BrowseButton);
			this.Controls.Add(this.UserIDLabel);
			this.Controls.Add(this.UserID);
			this.Controls.Add(this.PasswordLabel);
			this.Controls.Add(this.Password);
			this.Controls.Add(this.OKButton);
			this.Controls.Add(this.CancelDialogButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FileBasedDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "File Based Database";
			this.ResumeLayout(false);
		}
		#endregion

		private void BrowseButton_Click(object sender, System.EventArgs e)
		{
			OpenFileDialog dialog = new OpenFileDialog();
			// Starting from the entered text lets the open dialog begin at that file; on Cancel
			// the box keeps its old text.
			dialog.FileName = this.DatabaseFile.Text;
			if(dialog.ShowDialog(this) == DialogResult.OK)
			{
				this.DatabaseFile.Text = dialog.FileName;
			}
		}

		/// <summary>
		/// The dialog closes with OK only once the engine is connected; otherwise it shows why and
		/// stays open.
		/// </summary>
		private void OKButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Values go to Connect as typed, untrimmed, with an empty string in the slot
				// between provider and file.
				_engine.Connect(_connectionType, this.UserID.Text, this.Password.Text, this.Provider.Text, "", this.DatabaseFile.Text);
			}
			catch(Exception ex)
			{
				// Any exception is shown with the dialog's title as caption; returning keeps the
				// dialog open for the user to correct the values.
				MessageBox.Show(this, ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}
			// Setting DialogResult ends a modal ShowDialog; Close also closes the form when it is
			// shown modelessly.
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void CancelDialogButton_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
