/*
 * Shows the accounting apps of a Configuration in a Syncfusion data-bound grid with application,
 * uses and activation code columns, where row r of the grid stands for AccountingApps[r-1].
 * Initialize stores the configuration and runs each app's quick validation, and the layout handler
 * then binds the list and hides rows whose Visible flag is not 1. While painting, disabled cells
 * are greyed out and invalid rows get a red icon, and a hover tip over a failing cell shows the
 * app's ToolTipText. ValidateActivationInfo runs the full check: on failure it reports, refreshes
 * and puts the editor in the first failing cell, and on success it can serialize the
 * configuration. Dropped files merge uses and codes into matching apps, and grid focus wrapping is
 * forwarded through the control's own event.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
using Solvinor.Presentation;
using solroRenDataObjects;


namespace weldeVik
{
	/// <summary>
	/// Arguments for the control's WrapCellNextControlInForm event, carrying the direction flag and
	/// the grid's own event arguments.
	/// </summary>
	public class WrapCellNextControlInFormArgs : EventArgs
	{
		private bool _IsMovingForward;
		private EventArgs _parentEventArgs;
		public bool IsMovingForward 
		{
			get { return _IsMovingForward; }
			set {_IsMovingForward = value; }
		}
		public EventArgs ParentEventArgs
		{
			get { return _parentEventArgs; }
			set{ _parentEventArgs = value; }
		}
	};

	public class ActivationGridControl : System.Windows.Forms.UserControl
	{
		#region - declarations
		public delegate void WrapCellNextControlInFormHandler(object sender, WrapCellNextControlInFormArgs e);
		/// <summary>
		/// Raised from OnWrapCellNextControlInForm, and only when at least one handler is attached.
		/// </summary>
		public event WrapCellNextControlInFormHandler WrapCellNextControlInForm;
		/// <summary>
		/// Pixel gaps and the wrap width used to place and measure the hover tip in OnMouseMove.
		/// </summary>
		private const int HEIGHTBUFFER = 3;
		private const int WIDTHBUFFER = 20;
		private const int MAXWIDTH = 400;
		private const int LEFTBUFFER = 5;
		/// <summary>
		/// Widths of grid columns 1 to 3; the layout handler reapplies them on every layout pass
		/// and the property setters apply them at once.
		/// </summary>
		private int _ApplicationColumnSize = 250;
		private int _UsesColumnSize = 50;
		private int _ActivationCodeColumnSize = 100;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private Syncfusion.Windows.Forms.Grid.GridDataBoundGrid _baseDataBoundGrid;
		/// <summary>
		/// Stays null until Initialize runs, and most methods return early or fail while it is
		/// null.
		/// </summary>
		private Configuration _config = null;
		/// <summary>
		/// Passed to both the quick per-app validation and the full configuration validation.
		/// </summary>
		private bool _bActivateAllEnabledEntries = false;
		private bool _bIsUpgradeMode = false;
		private HoverTip _tip = new Solvinor.Presentation.HoverTip();
		/// <summary>
		/// Keeps OnMouseMove from reopening the tip until the pointer leaves _cellRect.
		/// </summary>
		private bool _IsTipVisible = false;
		#endregion
		private Syncfusion.Windows.Forms.Grid.GridBoundColumn gridBoundColumn1;
		private Syncfusion.Windows.Forms.Grid.GridBoundColumn gridBoundColumn2;
		private Syncfusion.Windows.Forms.Grid.GridBoundColumn gridBoundColumn3;
		private System.Windows.Forms.ImageList imageListGrid1;
		/// <summary>
		/// Grid-client rectangle of the cell the tip belongs to, reset to empty when the tip hides.
		/// </summary>
		private System.Drawing.Rectangle _cellRect;

		public ActivationGridControl()
		{
			InitializeComponent();
			_tip.Delay = 500; 
			_tip.Opacity=100;
		}

		#region - data methods
		/// <summary>
		/// Initialize the grid control with a Configuraton object
		/// </summary>
		/// <param name="config">Configuration object</param>
		public void Initialize(Configuration config)
		{
			// The config must not be null, because the loop below reads its AccountingApps at
			// once.
			_config = config;

			//Iterate through the configuration.
			foreach(AccountingApp app in _config.AccountingApps)
			{
				if(app.ScreenName == "OD" && app.PreActivated == 1)
				{
					app.ActivationCode = "";
				}
			}

			// Sets each app's validity flag now, so the first paint already shows invalid rows.
			QuickValidateActivationInfo();
		}

		/// <summary>
		/// Initialize the grid control with a serialized Configuration file
		/// </summary>
		/// <param name="xmlFile">Serialized Configuration file</param>
		public void Initialize(string xmlFile)
		{
			Configuration config = Configuration.DeSerialize(xmlFile);
			this.Initialize(config);
		}

		/// <summary>
		/// The registration name is set after Initialize, so the quick validation inside it still
		/// uses the name from the file; the new name only affects later validation.
		/// </summary>
		public void Initialize(string xmlFile, string strRegistrationName)
		{
			this.Initialize(xmlFile);
			_config.RegistrationName = strRegistrationName;
		}

		/// <summary>
		/// Validate the activation info in each accounting app.
		/// </summary>
		/// <param name="xmlFileName">File to write serialized validated info</param>
		/// <returns>True if info is OK, False otherwise</returns>
		public bool ValidateActivationInfo(string xmlFileName)
		{
			bool rc =  false;
			string strMsg;

			if(_config == null)
			{
				rc = false;
				strMsg = "There is nothing to validate!";
			}
			else
			{
				// Full validation, which also fills strMsg with the text shown on failure.
				rc = _config.ValidateActivationInfo(out strMsg, this.ActivateAllEnabledEntries, this.UpgradeMode);
			}

			if(!rc)
			{
				string strFormText = "";

				// The message box caption comes from the active form, or stays empty when no form
				// is active.
				if(Form.ActiveForm != null)
					strFormText = Form.ActiveForm.Text;
				
				MessageBox.Show(this, strMsg, strFormText, MessageBoxButtons.OK, MessageBoxIcon.Error);
				// Refreshing reruns quick validation so the icons match before the cursor jumps to
				// the failing cell.
				RefreshGridFromData();
				HighlightFirstIncorrectApp();
			}
			else
			{
				// A null file name means validate only, without saving.
				if(xmlFileName != null)
				{
					_config.Serialize(xmlFileName);
				}
			}

			return rc;
		}

		public void RefreshGridFromData()
		{
			if(null == _config)
				return;

			// The refresh happens only when the binding context yields a CurrencyManager for the
			// list; it reloads the grid from the list and then revalidates every app.
			if(this.BindingContext[_config.AccountingApps] is CurrencyManager)
			{
				(this.BindingContext[_config.AccountingApps] as CurrencyManager).Refresh();
				QuickValidateActivationInfo();
			}
		}

		public void QuickValidateActivationInfo()
		{
			if(null == _config)
				return;

			foreach(AccountingApp app in _config.AccountingApps)
			{
				app.ValidateActivationInfo(_config.RegistrationName, this.ActivateAllEnabledEntries);
			}

			// The repaint makes OnPrepareViewStyleInfo restyle the cells with the new validity
			// flags.
			this.Refresh();
		}

		//**********************************************
		// Highlight the first invalid app that is found.
		//**********************************************
		private void HighlightFirstIncorrectApp()
		{
			if((this._config == null) || (this._config.AccountingApps == null))
				return;

			// bAppHasError marks an app whose activation info is invalid, and bError one that has
			// uses but no activation code.
			bool 
				bAppHasError = false,
				bError = false;
			// Row 0 is the header, so the count starts at 1 and hidden rows still count; for
			// example, if the third app fails, nAppClick ends at 3.
			int 
				nAppClick = 1,
				nCodeClick;

			// check for an app with bad info
			foreach(AccountingApp app in this._config.AccountingApps)
			{
				// For each app the invalid check comes before the uses-without-code check, so an
				// app failing both goes to the ActivationCode column.
				if(!app.IsValidActivationInfo)
				{
					bAppHasError = true;
					break;
				}
				
				if(app.HasNumUsesButNoActCode)
				{
					bError = true;
					break;
				}
				else
					nAppClick++;
			}

			// Location of the cursor is called by clicking the 
			// Activation Code cell in the failing cells row.
			if(bAppHasError || bError)
			{
				nCodeClick = this._baseDataBoundGrid.NameToColIndex("ActivationCode");
				if(bError)
					nCodeClick = this._baseDataBoundGrid.NameToColIndex("NumUses");
				
				// Positions without activating, scrolls, repaints and focuses, and BeginEdit then
				// opens the editor in that cell.
				this._baseDataBoundGrid.CurrentCell.SetPositionNoActivate(nAppClick,nCodeClick);
				this._baseDataBoundGrid.CurrentCell.ScrollInView();
				this._baseDataBoundGrid.Refresh();
				this._baseDataBoundGrid.Focus();
				this._baseDataBoundGrid.CurrentCell.BeginEdit();
			}
				// check for feature requirements with missing apps
			else
			{
				// Reached only when no app failed above: finds the first feature requirement
				// marked missing.
				bool bMissingApps = false;
				solroRenDataObjects.FeatureRequirement missingReq = null;

				// scan through the requirement string looking for a missing app
				foreach(AccountingApp app in this._config.AccountingApps)
				{
					foreach(FeatureRequirement fr in app.FeatureRequirements)
					{
						if(fr.IsMissing)
						{
							bMissingApps = true;
							missingReq = fr;
							break;
						}
					}
					if(bMissingApps)
						break;
				}
						
				// have a missing required app
				if(bMissingApps)
				{
					// Finds the row of the app whose ScreenName matches the missing requirement;
					// if none matches, no cell is selected.
					nAppClick = 1;
					bAppHasError = false;
					// scan through the list of accounting apps that
					// the grid control has
					foreach(AccountingApp app in this._config.AccountingApps)
					{
						// stop at the app the missing requirement names
						if(app.ScreenName == missingReq.ScreenName)
						{
							bAppHasError = true;
							break;
						}
							// otherwise keep track of clicking down the cells where
							// the rows are the apps currently found in the grid control
						else
							nAppClick++;
					}

					// activate the NumUses cell
					if(bAppHasError)
					{
						this._baseDataBoundGrid.CurrentCell.SetPositionNoActivate(nAppClick,this._baseDataBoundGrid.NameToColIndex("NumUses"));
						this._baseDataBoundGrid.CurrentCell.ScrollInView();
						this._baseDataBoundGrid.Refresh();
						this._baseDataBoundGrid.Focus();
						this._baseDataBoundGrid.CurrentCell.BeginEdit();
					}
				}
			}
		}
		#endregion

		public void Serialize(string xmlFileName)
		{
			// Needs Initialize to have run first, since _config is used without a check.
			_config.Serialize(xmlFileName);
		}

		#region - properties

		[Category("Data")]
		public Configuration Config
		{
			get
			{
				return _config;
			}
		}

		[Category("Data")]
		public bool ActivateAllEnabledEntries
		{
			get{return _bActivateAllEnabledEntries;}
			set{_bActivateAllEnabledEntries = value;}
		}

		[Category("Data")]
		public bool UpgradeMode
		{
			get{return _bIsUpgradeMode;}
			set{_bIsUpgradeMode = value;}
		}

		[Category("Layout")]
		public int ApplicationColumnSize
		{
			get { return _ApplicationColumnSize;}
			set{ _ApplicationColumnSize = value;
				_baseDataBoundGrid.SetColWidth(1, 1, _ApplicationColumnSize);}
		}

		[Category("Layout")]
		public int UsesColumnSize
		{
			get{ return _UsesColumnSize; }
			set{ _UsesColumnSize = value;
				_baseDataBoundGrid.SetColWidth(2, 2, _UsesColumnSize);}
		}

		[Category("Layout")]
		public int ActivationCodeColumnSize
		{
			get{ return _ActivationCodeColumnSize; }
			set{ _ActivationCodeColumnSize = value;
				_baseDataBoundGrid.SetColWidth(3,3,_ActivationCodeColumnSize);}
		}

		[Category("Appearance")]
		public BorderStyle BorderStyle
		{
			get{ return _baseDataBoundGrid.BorderStyle; }
			set{ _baseDataBoundGrid.BorderStyle = value; }
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ActivationGridControl));
			this._baseDataBoundGrid = new Syncfusion.Windows.Forms.Grid.GridDataBoundGrid();
			this.gridBoundColumn1 = new Syncfusion.Windows.Forms.Grid.GridBoundColumn();
			this.gridBoundColumn2 = new Syncfusion.Windows.Forms.Grid.GridBoundColumn();
			this.gridBoundColumn3 = new Syncfusion.Windows.Forms.Grid.GridBoundColumn();
			this.imageListGrid1 = new System.Windows.Forms.ImageList(this.components);
			((System.ComponentModel.ISupportInitialize)(this._baseDataBoundGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// gridDataBoundGrid1
			// 
			this._baseDataBoundGrid.AllowDragSelectedCols = true;
			this._baseDataBoundGrid.AllowDrop = true;
			this._baseDataBoundGrid.AllowSelection = Syncfusion.Windows.Forms.Grid.GridSelectionFlags.RowHeader;
			this._baseDataBoundGrid.ControllerOptions = Syncfusion.Windows.Forms.Grid.GridControllerOptions.MouseDown;
			this._baseDataBoundGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this._baseDataBoundGrid.EnableAddNew = false;
			this._baseDataBoundGrid.EnableIntelliMouse = true;
			this._baseDataBoundGrid.EnableRemove = false;
			this._baseDataBoundGrid.GridBoundColumns.AddRange(new Syncfusion.Windows.Forms.Grid.GridBoundColumn[] {
																													  this.gridBoundColumn1,
																													  this.gridBoundColumn2,
																													  this.gridBoundColumn3});
			this._baseDataBoundGrid.Location = new System.Drawing.Point(0, 0);
			this._baseDataBoundGrid.Name = "_baseDataBoundGrid";
			this._baseDataBoundGrid.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.LockedBorders;
			this._baseDataBoundGrid.Size = new System.Drawing.Size(368, 224);
			this._baseDataBoundGrid.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.NoSort;
			this._baseDataBoundGrid.TabIndex = 1;
			this._baseDataBoundGrid.TabStop = false;
			this._baseDataBoundGrid.Text = "gridDataBoundGrid1";
			this._baseDataBoundGrid.WrapCellNextControlInForm += new Syncfusion.Windows.Forms.Grid.GridWrapCellNextControlInFormEventHandler(this.OnWrapCellNextControlInForm);
			this._baseDataBoundGrid.DragEnter += new System.Windows.Forms.DragEventHandler(this.OnDragEnter);
			this._baseDataBoundGrid.CurrentCellEditingComplete += new System.EventHandler(this.OnCurrentCellEditingComplete);
			this._baseDataBoundGrid.MouseMove += new System.Windows.Forms.MouseEventHandler(this.OnMouseMove);
			this._baseDataBoundGrid.PrepareViewStyleInfo += new Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventHandler(this.OnPrepareViewStyleInfo);
			this._baseDataBoundGrid.DragDrop += new System.Windows.Forms.DragEventHandler(this.OnDragDrop);
			// 
			// gridBoundColumn1
			// 
			this.gridBoundColumn1.HeaderText = "Application";
			this.gridBoundColumn1.MappingName = "FullAppName";
			this.gridBoundColumn1.ReadOnly = true;
			this.gridBoundColumn1.StyleInfo.CellType = "Static";
			this.gridBoundColumn1.StyleInfo.Clickable = false;
			this.gridBoundColumn1.StyleInfo.Enabled = false;
			// 
			// gridBoundColumn2
			// 
			this.gridBoundColumn2.HeaderText = "Uses";
			this.gridBoundColumn2.MappingName = "NumUses";
			// 
			// gridBoundColumn3
			// 
			this.gridBoundColumn3.HeaderText = "Activation Code";
			this.gridBoundColumn3.MappingName = "ActivationCode";
			// 
			// imageListGrid1
			// 
			this.imageListGrid1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageListGrid1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListGrid1.ImageStream")));
			this.imageListGrid1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// ActivationGridControl
			// 
			this.Controls.Add(this._baseDataBoundGrid);
			this.Name = "ActivationGridControl";
			this.Size = new System.Drawing.Size(368, 224);
			this.Layout += new System.Windows.Forms.LayoutEventHandler(this.ActivationGrid_OnLayout);
			((System.ComponentModel.ISupportInitialize)(this._baseDataBoundGrid)).EndInit();
			this.ResumeLayout(false);

		}


		#endregion

		/// <summary>
		/// Runs on every layout pass and reapplies the selection mode, a 25-pixel header row, the
		/// column widths, the hidden column 0 and cell wrapping that adds rows and scrolls.
		/// </summary>
		private void ActivationGrid_OnLayout(object sender, System.Windows.Forms.LayoutEventArgs e)
		{
			_baseDataBoundGrid.AllowSelection = Syncfusion.Windows.Forms.Grid.GridSelectionFlags.RowHeader;
			// set the cell heights
			this._baseDataBoundGrid.SetRowHeight(0,0,25);
			this._baseDataBoundGrid.SetColWidth(1,1,_ApplicationColumnSize);
			this._baseDataBoundGrid.SetColWidth(2, 2, _UsesColumnSize);
			this._baseDataBoundGrid.SetColWidth(3, 3, _ActivationCodeColumnSize);
			this._baseDataBoundGrid.SetColHidden(0, 0, true);
			this._baseDataBoundGrid.Model.Options.WrapCell = true;
			this._baseDataBoundGrid.Model.Options.WrapCellBehavior = Syncfusion.Windows.Forms.Grid.GridWrapCellBehavior.AddRowAndVScroll;
			if(_config != null)
			{
				// Rebinds on each layout; row i of the grid then matches list index i-1, which the
				// hide loop below relies on.
				this._baseDataBoundGrid.DataSource = _config.AccountingApps;

				// Collapse the invisible rows and expand all others
				int i = 1;
				foreach(AccountingApp app in _config.AccountingApps)
				{
					if(app.Visible == 1)
						this._baseDataBoundGrid.Model.Rows.Hidden[i] = false;
					else
						this._baseDataBoundGrid.Model.Rows.Hidden[i] = true;

					++i;
				}
			}

		}

		/// <summary>
		/// Called by the grid for each cell it draws; the header row is skipped and row r reads
		/// AccountingApps[r-1].
		/// </summary>
		private void OnPrepareViewStyleInfo(object sender, Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs e)
		{
			if(e.RowIndex == 0)
				return;
			if(null == _config || null == _config.AccountingApps || _config.AccountingApps.Count < 1)
				return;

			// Accounting Apps start below the header
			AccountingApp acctApp = (AccountingApp)_config.AccountingApps[e.RowIndex-1];

			#region--Check Enable Uses and Act Code

			// check for Enabled Uses
			if(e.ColIndex == this._baseDataBoundGrid.NameToColIndex("NumUses"))
			{
				// disable the cell
				if(acctApp.EnableUses == 0)
				{
					// A disabled uses cell becomes static, read-only and grey.
					e.Style.CellType = "Static";
					e.Style.ReadOnly = true;
					e.Style.BackColor = Color.LightGray;
				}

				// if Num uses is zero, set display to empty
				if(acctApp.NumUses == "0")
					e.Style.CellValue = "";
			}

			// check for Enabled act codes
			if(e.ColIndex == this._baseDataBoundGrid.NameToColIndex("ActivationCode"))
			{
				if (acctApp.EnableActivationCode == 0)
				{
					e.Style.CellType = "Static";
					e.Style.ReadOnly = true;
					e.Style.BackColor = Color.LightGray;
				}
			}

			#endregion
			
			// Both editable columns share the validity styling: invalid rows get image 0 from
			// imageListGrid1 and red text, and valid rows get no image list and black text.
			if(e.ColIndex == this._baseDataBoundGrid.NameToColIndex("ActivationCode") || e.ColIndex == this._baseDataBoundGrid.NameToColIndex("NumUses"))
			{
				if(!acctApp.IsValidActivationInfo)
				{
					e.Style.ImageList = this.imageListGrid1;
					e.Style.ImageIndex = 0;
					e.Style.TextColor = Color.Red;
				}
				else
				{
					e.Style.ImageList = null;
					e.Style.ImageIndex = 0;
					e.Style.TextColor = Color.Black;
				}
			}
		}

		/// <summary>
		/// Revalidates only the app on the current row, and hides the tip only when that app
		/// becomes valid.
		/// </summary>
		private void OnCurrentCellEditingComplete(object sender, EventArgs e)
		{
			if(null == _config || null == _config.AccountingApps || _config.AccountingApps.Count < 1)
				return;

			AccountingApp acctApp = (AccountingApp)_config.AccountingApps[this._baseDataBoundGrid.CurrentCell.RowIndex-1];
			if(acctApp.ValidateActivationInfo(_config.RegistrationName, this.ActivateAllEnabledEntries))
			{
				this._tip.HideTip();
			}
		}

		private void OnMouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			//Popup a more elegant message as to why this particular cell is incorrect
			try
			{
				// screenPoint holds the pointer in grid-client coordinates, and winClientPoint is
				// that point in screen coordinates; it later becomes the tip's x position.
				System.Drawing.Point screenPoint = new System.Drawing.Point(e.X, e.Y);
				System.Drawing.Point winClientPoint = _baseDataBoundGrid.PointToScreen(screenPoint);
				Form.ActiveForm.PointToClient(winClientPoint);

				int nRow, nCol;
				this._baseDataBoundGrid.PointToRowCol(screenPoint, out nRow, out nCol, -1);
				Trace.WriteLine(string.Format("nRow: {0}\nnCol: {1}", nRow, nCol));
				// nRow-1 maps a data row to its list index; any exception on the way, such as with
				// no configuration loaded, lands in the catch below.
				AccountingApp acctApp = (AccountingApp)_config.AccountingApps[nRow-1];
				Trace.WriteLine(string.Format("FullAppName: {0}\n\n", acctApp.FullAppName));

				if(!acctApp.IsValidActivationInfo)
				{
					if(nCol == _baseDataBoundGrid.NameToColIndex("ActivationCode")
						|| nCol == _baseDataBoundGrid.NameToColIndex("NumUses"))
					{
						// The tip opens once per cell visit, showing the app's ToolTipText.
						if(!_IsTipVisible)
						{
							_tip.Text = acctApp.ToolTipText;
							// Ends the open edit when the pointer is over a row other than the
							// current one.
							if(_baseDataBoundGrid.CurrentCell.RowIndex != nRow)
								_baseDataBoundGrid.CurrentCell.EndEdit();

							GridRangeInfo rangeInfo = GridRangeInfo.Cell(nRow, nCol);
							// The cell rectangle is kept in grid-client coordinates for the hide
							// test at the end.
							_cellRect = this._baseDataBoundGrid.ViewLayout.RangeInfoToRectangle(rangeInfo, true, GridCellSizeKind.ActualSize);
							SizeF sizingText;
							using (Graphics g = CreateGraphics())
							{
								// Measures the tip text wrapped at MAXWIDTH in the tip's own font.
								sizingText = g.MeasureString(acctApp.ToolTipText, this._tip.TipForm.TextContainer.Font, MAXWIDTH, StringFormat.GenericDefault);
							}

							// Shifts the tip left when it is wider than the space to the grid's
							// right edge; for example, Right 368 and X 300 give 68, and a text
							// width of 200 shifts the tip 132 pixels left, held at 5 pixels inside
							// the grid's left edge.
							int nDelta = Math.Abs(_baseDataBoundGrid.Right - e.X);
							int rightOffset = Convert.ToInt32(Math.Abs(sizingText.Width - nDelta));
							if (sizingText.Width > nDelta)
							{
								Point p = _baseDataBoundGrid.PointToScreen(_baseDataBoundGrid.Location);
								winClientPoint.X  -= rightOffset;
								if (winClientPoint.X < p.X)
								{
									winClientPoint.X = p.X + LEFTBUFFER;
								}
							}
							Rectangle rTip = _baseDataBoundGrid.RectangleToScreen(_cellRect);

							// Places the tip above the cell; for example, a cell with top 400 and
							// height 20 on screen puts the tip at 377.
							_tip.ShowTip(winClientPoint.X , rTip.Top - rTip.Height - HEIGHTBUFFER);
							_IsTipVisible = true;
						}
					}
				}
			}
			catch
			{
				//Eat the exception
			}

			// Runs even after a swallowed exception, and hides the tip once the pointer leaves the
			// recorded cell.
			if (!_cellRect.Contains(new System.Drawing.Point(e.X, e.Y)) && _IsTipVisible)
			{
				_tip.HideTip();
				_IsTipVisible = false;
				_cellRect = new Rectangle();
			}
		}

		/// <summary>
		/// Reads only the first dropped file and copies NumUses and ActivationCode into current
		/// apps with the same ScreenName; apps found on only one side stay unchanged.
		/// </summary>
		private void OnDragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			if (e.Data.GetDataPresent(DataFormats.FileDrop))
			{
				try
				{
					object o = e.Data.GetData(DataFormats.FileDrop);
					string fileName = (string)((Array)o).GetValue(0);

					Configuration config =Configuration.DeSerialize(fileName);

					Hashtable hashAcctApps = new Hashtable();

					// A repeated ScreenName makes Hashtable.Add throw, and the catch then shows
					// the error message.
					foreach(AccountingApp app in _config.AccountingApps)
						hashAcctApps.Add(app.ScreenName, app);

					foreach(AccountingApp app in config.AccountingApps)
					{
						if(hashAcctApps.Contains(app.ScreenName))
						{
							AccountingApp temp = (AccountingApp)hashAcctApps[app.ScreenName];
							temp.NumUses = app.NumUses;
							temp.ActivationCode = app.ActivationCode;
						}
					}

					this.QuickValidateActivationInfo();
				}
				catch
				{
					MessageBox.Show(this, "Could not extract activation information from the file.", this.Parent.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
		}

		private void OnDragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// Only file drops get the copy effect; other data leaves the effect unchanged.
			if (e.Data.GetDataPresent(DataFormats.FileDrop)) 
			{
				e.Effect=DragDropEffects.Copy;
			}
		}

		//Tells listeners whether the focus is leaving the grid forward, from its last row.
		private void OnWrapCellNextControlInForm(object sender, Syncfusion.Windows.Forms.Grid.GridWrapCellNextControlInFormEventArgs e)
		{
			// Keeps the grid from wrapping to its top-left cell, and validates the current row's
			// app before focus leaves.
			e.MoveTopLeft=false;
			this.OnCurrentCellEditingComplete(null, null);
			if(WrapCellNextControlInForm != null)
			{
				WrapCellNextControlInFormArgs wrapArgs = new WrapCellNextControlInFormArgs();
				wrapArgs.ParentEventArgs = e;
				// RowCount equals the index of the last row, because row 0 is the header.
				if(this._baseDataBoundGrid.CurrentCell.RowIndex == this._baseDataBoundGrid.Model.RowCount)
				{
					wrapArgs.IsMovingForward = true;
				}
				else
				{
					wrapArgs.IsMovingForward = false;
				}
				WrapCellNextControlInForm(this, wrapArgs);
			}

			// Reloads the grid and revalidates every app after listeners have run.
			this.RefreshGridFromData();
		}
	}
}
