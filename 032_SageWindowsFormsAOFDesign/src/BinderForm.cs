/*
 * A design-time dialog that lets the user pick a database provider, connect, choose tables and
 * columns, and shape a query. On OK it writes those choices back onto the binder component and
 * passes the query to BinderEngine.Update to generate bound components. The constructor lists the
 * grids in the designer container when the component is a GridBinder and restores saved settings.
 * If a DBMS was saved, it reconnects and reselects the saved tables and columns. Selecting tables
 * rebuilds the column list and query text, and selecting columns rewrites the query.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
using Sage.Data;

namespace Sage.Windows.Forms.AOF.Design
{
	public class BinderForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ComboBox GridCombo;
		private System.Windows.Forms.Label GridLabel;
		private System.Windows.Forms.ComboBox DatabaseProviderList;
		private System.Windows.Forms.Label DatabaseProviderLabel;
		private System.Windows.Forms.Label DatabaseLabel;
		private System.Windows.Forms.TextBox QueryText;
		private System.Windows.Forms.ListBox TableList;
		private System.Windows.Forms.Label TableListLabel;
		private System.Windows.Forms.Label QueryLabel;
		private System.Windows.Forms.Button OKButton;
		private System.Windows.Forms.Button CancelDialogButton;
		private System.Windows.Forms.Label DatabaseLocation;
		private System.Windows.Forms.ListBox ColumnList;
		private System.Windows.Forms.Label ColumnListLabel;
		/// <summary>
		/// The same engine is handed to the connection dialogs and used for table and column
		/// listing and for the final Update.
		/// </summary>
		private BinderEngine _engine = null;
		private IGenerateBoundComponents _componentGenerator = null;
		/// <summary>
		/// Indexes into DatabaseProviderList, compared against SelectedIndex wherever the provider
		/// is mapped to a BinderEngine.ConnectionType.
		/// </summary>
		private const int SQLSERVER = 0;
		private const int SOLVINORPERVASIVE = 1;
		private const int OLEDBPROVIDER = 2;
		/// <summary>
		/// Credentials and connection details are held here between connection dialogs and OK; they
		/// start from the component's saved values.
		/// </summary>
		private string _userId = "";
		private string _password = "";
		private string _connectionType = "";
		private string _server = "";
		/// <summary>
		/// True while the constructor restores settings, so setting DatabaseProviderList.Text does
		/// not open a connection dialog.
		/// </summary>
		private bool _setting = false;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        private BinderBase _sourceComponent = null;

        public BinderForm(IComponent sourceComponent, IGenerateBoundComponents componentGenerator)
		{
			_engine = new BinderEngine();
			// The cast throws InvalidCastException if the component is not a BinderBase.
			_sourceComponent = (BinderBase) sourceComponent;
			_componentGenerator = componentGenerator;
			InitializeComponent();

			if (_sourceComponent is GridBinder)
			{
				// Requires the component to be sited; adds the name of every GridDataBoundGrid in
				// the same container.
				foreach(IComponent c2 in _sourceComponent.Site.Container.Components )
				{
					if(c2 is GridDataBoundGrid)
						GridCombo.Items.Add(TypeDescriptor.GetComponentName(c2));
				}
			} 
			else 
			{
				GridLabel.Hide();
				GridCombo.Hide();
			}

			// Item order must match SQLSERVER, SOLVINORPERVASIVE and OLEDBPROVIDER. DBMS is saved
			// as this display text, so renaming an item stops saved settings from restoring.
			DatabaseProviderList.Items.Add("SQL Server");
			DatabaseProviderList.Items.Add("Solvinor Pervasive Accessor");
			DatabaseProviderList.Items.Add("OleDB Provider");

			// For example, a saved DBMS of "SQL Server" sets Text, which fires
			// SelectedIndexChanged, and the handler returns at once.
			_setting = true;

			if(_sourceComponent is GridBinder && ((GridBinder)_sourceComponent).GridControl!=null)
				GridCombo.Text=TypeDescriptor.GetComponentName(((GridBinder)_sourceComponent).GridControl);

			if(_sourceComponent.DBMS!="")
				DatabaseProviderList.Text=_sourceComponent.DBMS;

			if(_sourceComponent.DatabaseLocation!="")
				DatabaseLocation.Text=_sourceComponent.DatabaseLocation;

			_userId=_sourceComponent.UserId;
			_password=_sourceComponent.Password;
			_connectionType=_sourceComponent.ConnectionType;
			_server=_sourceComponent.Server;

			// Reconnects with the restored values without showing any connection dialog.
			if(_sourceComponent.DBMS!="")
				ConnectAndCompleteDialog();

			_setting=false;
			
		}

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if( components != null )
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.GridCombo = new System.Windows.Forms.ComboBox();
			this.GridLabel = new System.Windows.Forms.Label();
			this.DatabaseProviderList = new System.Windows.Forms.ComboBox();
			this.DatabaseProviderLabel = new System.Windows.Forms.Label();
			this.DatabaseLabel = new System.Windows.Forms.Label();
			this.QueryText = new System.Windows.Forms.TextBox();
			this.TableList = new System.Windows.Forms.ListBox();
			this.TableListLabel = new System.Windows.Forms.Label();
			this.QueryLabel = new System.Windows.Forms.Label();
			this.OKButton = new System.Windows.Forms.Button();
			this.CancelDialogButton = new System.Windows.Forms.Button();
			this.DatabaseLocation = new System.Windows.Forms.Label();
			this.ColumnList = new System.Windows.Forms.ListBox();
			this.ColumnListLabel = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// GridCombo
			// 
			this.GridCombo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.GridCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.GridCombo.Location = new System.Drawing.Point(120, 8);
			this.GridCombo.Name = "GridCombo";
			this.GridCombo.Size = new System.Drawing.Size(272, 21);
			this.GridCombo.TabIndex = 2;
			// 
			// GridLabel
			// 
			this.GridLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.GridLabel.Location = new System.Drawing.Point(8, 8);
			this.GridLabel.Name = "GridLabel";
			this.GridLabel.Size = new System.Drawing.Size(96, 15);
			this.GridLabel.TabIndex = 1;
			this.GridLabel.Text = "Grid:";
			// 
			// DatabaseProviderList
			// 
			this.DatabaseProviderList.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.DatabaseProviderList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.DatabaseProviderList.Location = new System.Drawing.Point(120, 40);
			this.DatabaseProviderList.Name = "DatabaseProviderList";
			this.DatabaseProviderList.Size = new System.Drawing.Size(272, 21);
			this.DatabaseProviderList.TabIndex = 4;
			this.DatabaseProviderList.SelectedIndexChanged += new System.EventHandler(this.DatabaseProviderList_SelectedIndexChanged);
			// 
			// DatabaseProviderLabel
			// 
			this.DatabaseProviderLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.DatabaseProviderLabel.Location = new System.Drawing.Point(8, 40);
			this.DatabaseProviderLabel.Name = "DatabaseProviderLabel";
			this.DatabaseProviderLabel.Size = new System.Drawing.Size(104, 17);
			this.DatabaseProviderLabel.TabIndex = 3;
			this.DatabaseProviderLabel.Text = "Database Provider:";
			// 
			// DatabaseLabel
			// 
			this.DatabaseLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.DatabaseLabel.Location = new System.Drawing.Point(8, 80);
			this.DatabaseLabel.Name = "DatabaseLabel";
			this.DatabaseLabel.Size = new System.Drawing.Size(94, 14);
			this.DatabaseLabel.TabIndex = 5;
			this.DatabaseLabel.Text = "Database:";
			// 
			// QueryText
			// 
			this.QueryText.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right) 
				| System.Windows.Forms.AnchorStyles.Bottom)));
			this.QueryText.Location = new System.Drawing.Point(120, 296);
			this.QueryText.Multiline = true;
			this.QueryText.Name = "QueryText";
			this.QueryText.Size = new System.Drawing.Size(272, 79);
			this.QueryText.TabIndex = 11;
			this.QueryText.Text = "";
			// 
			// TableList
			// 
			this.TableList.Location = new System.Drawing.Point(8, 144);
			this.TableList.Name = "TableList";
			this.TableList.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
			this.TableList.Size = new System.Drawing.Size(192, 134);
			this.TableList.TabIndex = 9;
			this.TableList.SelectedIndexChanged += new System.EventHandler(this.TableList_SelectedIndexChanged);
			// 
			// TableListLabel
			// 
			this.TableListLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.TableListLabel.Location = new System.Drawing.Point(8, 120);
			this.TableListLabel.Name = "TableListLabel";
			this.TableListLabel.Size = new System.Drawing.Size(95, 16);
			this.TableListLabel.TabIndex = 8;
			this.TableListLabel.Text = "Table List:";
			// 
			// QueryLabel
			// 
			this.QueryLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.QueryLabel.Location = new System.Drawing.Point(8, 296);
			this.QueryLabel.Name = "QueryLabel";
			this.QueryLabel.Size = new System.Drawing.Size(100, 16);
			this.QueryLabel.TabIndex = 10;
			this.QueryLabel.Text = "Query: ";
			// 
			// OKButton
			// 
			this.OKButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.OKButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.OKButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.OKButton.Location = new System.Drawing.Point(240, 384);
			this.OKButton.Name = "OKButton";
			this.OKButton.TabIndex = 12;
			this.OKButton.Text = "OK";
			this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
			// 
			// CancelDialogButton
			// 
			this.CancelDialogButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelDialogButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CancelDialogButton.Location = new System.Drawing.Point(320, 384);
			this.CancelDialogButton.Name = "CancelDialogButton";
			this.CancelDialogButton.TabIndex = 13;
			this.CancelDialogButton.Text = "Cancel";
			this.CancelDialogButton.Click += new System.EventHandler(this.CancelDialogButton_Click);
			// 
			// DatabaseLocation
			// 
			this.DatabaseLocation.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.DatabaseLocation.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.DatabaseLocation.Location = new System.Drawing.Point(120, 80);
			this.DatabaseLocation.Name = "DatabaseLocation";
			this.DatabaseLocation.Size = new System.Drawing.Size(264, 17);
			this.DatabaseLocation.TabIndex = 14;
			// 
			// ColumnList
			// 
			this.ColumnList.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ColumnList.Location = new System.Drawing.Point(208, 144);
			this.ColumnList.Name = "ColumnList";
			this.ColumnList.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
			this.ColumnList.Size = new System.Drawing.Size(184, 134);
			this.ColumnList.TabIndex = 15;
			this.ColumnList.SelectedIndexChanged += new System.EventHandler(this.ColumnList_SelectedIndexChanged);
			// 
			// ColumnListLabel
			// 
			this.ColumnListLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ColumnListLabel.Location = new System.Drawing.Point(208, 120);
			this.ColumnListLabel.Name = "ColumnListLabel";
			this.ColumnListLabel.Size = new System.Drawing.Size(95, 16);
			this.ColumnListLabel.TabIndex = 16;
			this.ColumnListLabel.Text = "Column List:";
			// 
			// BinderForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(400, 414);
			this.Controls.Add(this.ColumnListLabel);
			this.Controls.Add(this.ColumnList);
			this.Controls.Add(this.DatabaseLocation);
			this.Controls.Add(this.CancelDialogButton);
			this.Controls.Add(this.OKButton);
			this.Controls.Add(this.QueryLabel);
			this.Controls.Add(this.TableListLabel);
			this.Controls.Add(this.TableList);
			this.Controls.Add(this.QueryText);
			this.Controls.Add(this.DatabaseLabel);
			this.Controls.Add(this.DatabaseProviderLabel);
			this.Controls.Add(this.DatabaseProviderList);
			this.Controls.Add(this.GridLabel);
			this.Controls.Add(this.GridCombo);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "BinderForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Control Generator";
			this.ResumeLayout(false);

		}
		#endregion

		private void DatabaseProviderList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(_setting)
				return;

			// If the dialog is cancelled, the existing table and column lists are left as they
			// were.
			if(DisplayConnectionDialog())
				UpdateTableList();

		}

		private void TableList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The column list is rebuilt from every selected table, so any earlier column
			// selections are lost.
			ColumnList.Items.Clear();
			foreach(string tableName in TableList.SelectedItems)
			{
				// True once two or more tables are selected; it is passed on to GetColumns.
				bool multiTable=TableList.SelectedItems.Count>1;
				BinderEngine.ConnectionType ct=BinderEngine.ConnectionType.System;

				// With no provider selected (index -1), the connection type stays System.
				switch(DatabaseProviderList.SelectedIndex)
				{
					case SQLSERVER:
						ct=BinderEngine.ConnectionType.SqlServer;
						break;
					case SOLVINORPERVASIVE:
						ct=BinderEngine.ConnectionType.System;
						break;
					case OLEDBPROVIDER:
						ct=BinderEngine.ConnectionType.OleDb;
						break;
				}

				ColumnList.Items.AddRange(_engine.GetColumns(tableName, ct, multiTable));
			}

			// For example, selecting Orders and Customers gives "select * from Orders,Customers".
			this.QueryText.Text=string.Format("select * from {0}", GetTables());
		}

		private void ColumnList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
            // For example, selecting Name and City gives "select Name, City from Orders"; with
            // nothing selected, the query falls back to "*".
            string selectedColumnNames=string.Join(", ", (string[])(new ArrayList(ColumnList.SelectedItems).ToArray(typeof(string))));

			if(selectedColumnNames.Length==0)
				selectedColumnNames="*";

			QueryText.Text = string.Format("select {1} from {0}", GetTables(), selectedColumnNames);		
		}

		private void OKButton_Click(object sender, System.EventArgs e)
		{
            _sourceComponent.DatabaseLocation=DatabaseLocation.Text;
			_sourceComponent.UserId=_userId;
			_sourceComponent.Password=_password;
			_sourceComponent.Server=_server;
			_sourceComponent.ConnectionType=_connectionType;
			_sourceComponent.DBMS=DatabaseProviderList.Text;
			_sourceComponent.TableNames=GetTables();
			_sourceComponent.ColumnNames=GetColumns();

			if(_sourceComponent is GridBinder)
			{
				((GridBinder) _sourceComponent).GridControl=(GridDataBoundGrid) _sourceComponent.Site.Container.Components[GridCombo.Text];
			}

			IDesignerHost host = (IDesignerHost)_sourceComponent.Site.GetService(typeof(IDesignerHost));
			_sourceComponent.Site.Container.Add(_sourceComponent);

			BinderEngine.ConnectionType ct=BinderEngine.ConnectionType.System;

			switch(DatabaseProviderList.SelectedIndex)
			{
				case SQLSERVER:
					ct=BinderEngine.ConnectionType.SqlServer;
					break;
				case SOLVINORPERVASIVE:
					ct=BinderEngine.ConnectionType.System;
					break;
				case OLEDBPROVIDER:
					ct=BinderEngine.ConnectionType.OleDb;
					break;
			}

			// The query is taken from QueryText as it stands, so hand edits there are used rather
			// than the list selections.
			_engine.Update(ct, QueryText.Text, _componentGenerator, _sourceComponent);
			Close();
		}

		private void CancelDialogButton_Click(object sender, System.EventArgs e)
		{
            Close();
		}

		/// <summary>
		/// SQL Server and OleDb open modal dialogs seeded with the current values and copy results
		/// back only on OK. Any other index, including none, connects straight to "local" with
		/// connection type "System" and returns true.
		/// </summary>
		private bool DisplayConnectionDialog()
		{
			bool connected=false;

			if(DatabaseProviderList.SelectedIndex==SQLSERVER)
			{
				ServerLocationDialog dlg = new ServerLocationDialog();

				dlg.DbPassword=_password;
				dlg.UserId=_userId;
				dlg.Server=_server;
				dlg.Engine=_engine;

				if(dlg.ShowDialog()==DialogResult.OK)
				{
					this.DatabaseLocation.Text=dlg.DatabaseLocation;

					_server=dlg.Server;
					_userId=dlg.UserId;
					_password=dlg.DbPassword;

					connected=true;
				}
			} 
			else if (DatabaseProviderList.SelectedIndex == OLEDBPROVIDER) 
			{
				FileBasedDialog dlg = new FileBasedDialog();
				dlg.ConnectionType=BinderEngine.ConnectionType.OleDb;
				dlg.Engine=_engine;
				dlg.DbProvider=_connectionType;
				dlg.UserId=_userId;
				dlg.DbPassword=_password;
				dlg.DatabaseLocation=this.DatabaseLocation.Text;

				if(dlg.ShowDialog()==DialogResult.OK)
				{
					this.DatabaseLocation.Text=dlg.DatabaseLocation;
					_connectionType=dlg.DbProvider;
					_userId=dlg.UserId;
					_password=dlg.DbPassword;
					connected=true;
				}
			} 
			else 
			{
				_engine.Connect(BinderEngine.ConnectionType.System, "", "", "System", "", "local");
				this.DatabaseLocation.Text="local";
				_connectionType="System";
				connected=true;
			}

			return connected;
		}

		private string GetTables()
		{
			ArrayList tables = new ArrayList();
			foreach(string table in TableList.SelectedItems)
			{
				tables.Add(table);
			}

			// The join uses "," with no space, which matches the Split(',') in
			// ConnectAndCompleteDialog, so saved TableNames and ColumnNames round-trip.
			return string.Join(",", (string[])tables.ToArray(typeof(string)));
		}

		private string GetColumns()
		{
			ArrayList columns = new ArrayList();
			foreach(string column in ColumnList.SelectedItems)
			{
				columns.Add(column);
			}

			return string.Join(",", (string[])columns.ToArray(typeof(string)));
		}

		private void UpdateTableList()
		{
			// The columns are cleared too, since they belong to the old table selection.
			this.TableList.Items.Clear();
			this.ColumnList.Items.Clear();
			
			BinderEngine.ConnectionType ct=BinderEngine.ConnectionType.System;

			switch(DatabaseProviderList.SelectedIndex)
			{
				case SQLSERVER:
					ct=BinderEngine.ConnectionType.SqlServer;
					break;
				case SOLVINORPERVASIVE:
					ct=BinderEngine.ConnectionType.System;
					break;
				case OLEDBPROVIDER:
					ct=BinderEngine.ConnectionType.OleDb;
					break;
			}

			this._engine.UpdateList(TableList.Items, ct);
		}

		private void ConnectAndCompleteDialog()
		{
			// If the saved DBMS text matched no item, SelectedIndex is -1 and no connection is
			// made.
			switch(DatabaseProviderList.SelectedIndex)
			{
				case SQLSERVER:
					_engine.Connect(BinderEngine.ConnectionType.SqlServer, _userId, _password, _connectionType, _server, DatabaseLocation.Text);
					break;
				case SOLVINORPERVASIVE:
					_engine.Connect(BinderEngine.ConnectionType.System, _userId, _password, _connectionType, _server, DatabaseLocation.Text);
					break;
				case OLEDBPROVIDER:
					_engine.Connect(BinderEngine.ConnectionType.OleDb, _userId, _password, _connectionType, _server, DatabaseLocation.Text);
					break;
			}
			
			UpdateTableList();

			// An empty TableNames splits into one empty string, which selects nothing.
			string[] tables = _sourceComponent.TableNames.Split(',');
			string[] columns = _sourceComponent.ColumnNames.Split(',');

			foreach(string table in tables)
			{
				// Each selection fires TableList_SelectedIndexChanged, which clears and refills
				// ColumnList, so columns can only be restored after all the tables are selected.
				TableList.SelectedItem=table;
			}

			foreach(string column in columns)
			{
				// Each column selection fires ColumnList_SelectedIndexChanged, so the query ends
				// up listing the restored columns.
				ColumnList.SelectedItem=column;
			}
		}

	}
}
