using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;
using Sage.Data;

namespace Sage.Windows.Forms.AOF.Design
{
	public class ServerLocationDialog : Form
	{
		private System.Windows.Forms.TextBox ServerLocation;
		private System.Windows.Forms.Label ServerLocationLabel;
		private System.Windows.Forms.Button OKButton;
		private System.Windows.Forms.Button CancelDialogButton;
		private System.Windows.Forms.Label UserIDLabel;
		private System.Windows.Forms.Label PasswordLabel;
		private System.Windows.Forms.TextBox UserID;
		private System.Windows.Forms.TextBox Password;
		private System.Windows.Forms.ComboBox DatabaseList;
		private System.Windows.Forms.Label DatabaseListLabel;

		private BinderEngine _engine = null;

		private System.ComponentModel.Container components = null;

		public ServerLocationDialog()
		{
			InitializeComponent();
		}

		public BinderEngine Engine
		{
			get{return this._engine;}
			set{this._engine = value;}
		}

		public string DatabaseLocation
		{
			get{return this.DatabaseList.Text;}
		}

		public string Server
		{
			get{return this.ServerLocation.Text;}
			set{this.ServerLocation.Text = value;}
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
			if ( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.ServerLocationLabel = new System.Windows.Forms.Label();
			this.ServerLocation = new System.Windows.Forms.TextBox();
			this.OKButton = new System.Windows.Forms.Button();
			this.CancelDialogButton = new System.Windows.Forms.Button();
			this.UserIDLabel = new System.Windows.Forms.Label();
			this.PasswordLabel = new System.Windows.Forms.Label();
			this.UserID = new System.Windows.Forms.TextBox();
			this.Password = new System.Windows.Forms.TextBox();
			this.DatabaseList = new System.Windows.Forms.ComboBox();
			this.DatabaseListLabel = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// ServerLocationLabel
			// 
			this.ServerLocationLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ServerLocationLabel.Location = new System.Drawing.Point(8, 16);
			this.ServerLocationLabel.Name = "ServerLocationLabel";
			this.ServerLocationLabel.Size = new System.Drawing.Size(53, 18);
			this.ServerLocationLabel.TabIndex = 0;
			this.ServerLocationLabel.Text = "Location:";
			// 
			// ServerLocation
			// 
			this.ServerLocation.Location = new System.Drawing.Point(80, 16);
			this.ServerLocation.Name = "ServerLocation";
			this.ServerLocation.Size = new System.Drawing.Size(216, 20);
			this.ServerLocation.TabIndex = 1;
			this.ServerLocation.Text = "(local)";
			// 
			// OKButton
			// 
			this.OKButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.OKButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.OKButton.Location = new System.Drawing.Point(144, 144);
			this.OKButton.Name = "OKButton";
			this.OKButton.TabIndex = 8;
			this.OKButton.Text = "OK";
			this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
			// 
			// CancelDialogButton
			// 
			this.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelDialogButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CancelDialogButton.Location = new System.Drawing.Point(224, 144);
			this.CancelDialogButton.Name = "CancelDialogButton";
			this.CancelDialogButton.TabIndex = 9;
			this.CancelDialogButton.Text = "Cancel";
			this.CancelDialogButton.Click += new System.EventHandler(this.CancelDialogButton_Click);
			// 
			// UserIDLabel
			// 
			this.UserIDLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.UserIDLabel.Location = new System.Drawing.Point(8, 48);
			this.UserIDLabel.Name = "UserIDLabel";
			this.UserIDLabel.Size = new System.Drawing.Size(56, 19);
			this.UserIDLabel.TabIndex = 2;
			this.UserIDLabel.Text = "UserID:";
			// 
			// PasswordLabel
			// 
			this.PasswordLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.PasswordLabel.Location = new System.Drawing.Point(8, 80);
			this.PasswordLabel.Name = "PasswordLabel";
			this.PasswordLabel.Size = new System.Drawing.Size(57, 19);
			this.PasswordLabel.TabIndex = 4;
			this.PasswordLabel.Text = "Password:";
			// 
			// UserID
			// 
			this.UserID.Location = new System.Drawing.Point(80, 48);
			this.UserID.Name = "UserID";
			this.UserID.Size = new System.Drawing.Size(216, 20);
			this.UserID.TabIndex = 3;
			this.UserID.Text = "";
			// 
			// Password
			// 
			this.Password.Location = new System.Drawing.Point(80, 80);
			this.Password.Name = "Password";
			this.Password.PasswordChar = '*';
			this.Password.Size = new System.Drawing.Size(216, 20);
			this.Password.TabIndex = 5;
			this.Password.Text = "";
			// 
			// DatabaseList
			// 
			this.DatabaseList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.DatabaseList.Location = new System.Drawing.Point(80, 112);
			this.DatabaseList.Name = "DatabaseList";
			this.DatabaseList.Size = new System.Drawing.Size(216, 21);
			this.DatabaseList.TabIndex = 7;
			this.DatabaseList.Enter += new System.EventHandler(this.DatabaseList_Enter);
			// 
			// DatabaseListLabel
			// 
			this.DatabaseListLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.DatabaseListLabel.Location = new System.Drawing.Point(8, 118);
			this.DatabaseListLabel.Name = "DatabaseListLabel";
			this.DatabaseListLabel.Size = new System.Drawing.Size(56, 16);
			this.DatabaseListLabel.TabIndex = 6;
			this.DatabaseListLabel.Text = "Database:";
			// 
			// ServerLocationDialog
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(304, 175);
			this.Controls.Add(this.DatabaseListLabel);
			this.Controls.Add(this.DatabaseList);
			this.Controls.Add(this.Password);
			this.Controls.Add(this.UserID);
			this.Controls.Add(this.PasswordLabel);
			this.Controls.Add(this.UserIDLabel);
			this.Controls.Add(this.CancelDialogButton);
			this.Controls.Add(this.OKButton);
			this.Controls.Add(this.ServerLocation);
			this.Controls.Add(this.ServerLocationLabel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ServerLocationDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "SQL Server Location";
			this.ResumeLayout(false);

		}
		#endregion

		private void OKButton_Click(object sender, System.EventArgs e)
		{
			_engine.Connect(BinderEngine.ConnectionType.Integrated , this.UserID.Text, this.Password.Text, "", this.ServerLocation.Text, this.DatabaseList.Text);
			this.Close();
		}

		private void CancelDialogButton_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void DatabaseList_Enter(object sender, System.EventArgs e)
		{
			if(DatabaseList.Items.Count == 0)
			{
				_engine.Connect(BinderEngine.ConnectionType.Integrated , this.UserID.Text, this.Password.Text, "", this.ServerLocation.Text, "master");
				_engine.GetDatabases(BinderEngine.ConnectionType.Integrated, this.DatabaseList.Items);
			}
		}
	}
}
