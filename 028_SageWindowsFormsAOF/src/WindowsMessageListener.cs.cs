/*
 * Hidden form that receives custom window messages, carries out grid queries and actions on the
 * attached grid, and answers through the message result or the clipboard. WndProc matches each
 * custom code and hands the message to a handler that works on the shared Grid reference. Grid
 * must be set before messages arrive. While it is null, every handler returns without touching
 * msg.Result.
 */
using System;
using System.Data;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
using Sage.AOF;


namespace Sage.Windows.Forms.AOF
{
	internal class WindowsMessageListener : System.Windows.Forms.Form
	{
		/// <summary>
		/// WM_USER is 0x0400 (1024), so the custom codes run from 6025 (1024 + 5001) to 6034.
		/// </summary>
		private const int WM_USER = 0x0400;
		public const int WM_GRID_AUTO_SETCURRENTCELL	   = WM_USER + 5001;
		public const int WM_GRID_AUTO_COPYTOCLIPBOARD      = WM_USER + 5002;
		public const int WM_GRID_AUTO_PASTEFROMCLIPBOARD   = WM_USER + 5003;
		public const int WM_GRID_AUTO_GETROWCOUNT          = WM_USER + 5004;
		public const int WM_GRID_AUTO_GETCOLCOUNT          = WM_USER + 5005;
		public const int WM_GRID_AUTO_GETCURRENTROW        = WM_USER + 5006;
		public const int WM_GRID_AUTO_GETCURRENTCOL        = WM_USER + 5007;
		public const int WM_GRID_AUTO_GETCOLUMNNAME        = WM_USER + 5008;
		public const int WM_GRID_AUTO_GETCOLWIDTH          = WM_USER + 5009;
		public const int WM_GRID_AUTO_GETLBCONTENTS        = WM_USER + 5010;

		/// <summary>
		/// Shared by all handlers and null until the Grid setter assigns it.
		/// </summary>
		private GridControlBase _grid = null;
		private System.ComponentModel.Container components = null;

		public WindowsMessageListener()
		{
			InitializeComponent();
		}


		//-------------------------------
		// Gridcontrol
		//
		public GridControlBase Grid {
			get {return _grid;}
			set {_grid = value;}
		}


		//-------------------------------
		#region WinForms Code


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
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
			//
			// WindowsMessageListener
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 273);
			this.Name = "WindowsMessageListener";
			this.Text = "QAGridAutomationProcessor";
		}
		#endregion
		#endregion


		//-------------------------------
		protected override void WndProc(ref Message msg)
		{
		    // Each handled code returns early and skips base.WndProc, so default processing never
		    // sees it. Any other message falls through to the base class.
		    switch(msg.Msg) { 
		        case WM_GRID_AUTO_SETCURRENTCELL:
		            OnSetCurrentCell(ref msg);
		            return;
		        case WM_GRID_AUTO_COPYTOCLIPBOARD:
		            OnCopyToClipboard(ref msg);
		            return;
		        case WM_GRID_AUTO_PASTEFROMCLIPBOARD:
		            OnPasteFromClipboard(ref msg);
		            return;
		        case WM_GRID_AUTO_GETROWCOUNT:
		            OnGetRowCount(ref msg);
		            return;
		        case WM_GRID_AUTO_GETCOLCOUNT:
		            OnGetColCount(ref msg);
		            return;
		        case WM_GRID_AUTO_GETCURRENTROW:
		            OnGetCurrentRow(ref msg);
		            return;
		        case WM_GRID_AUTO_GETCURRENTCOL:
		            OnGetCurrentCol(ref msg);
		            return;
		        case WM_GRID_AUTO_GETCOLUMNNAME:
		            OnGetColumnName(ref msg);
		            return;
		        case WM_GRID_AUTO_GETCOLWIDTH:
		            OnGetColumnWidth(ref msg);
		            return;
		        case WM_GRID_AUTO_GETLBCONTENTS:
		            OnGetLBContents(ref msg);
		            return;
		    }

		    base.WndProc(ref msg);
		}


		//-------------------------------
		private void OnSetCurrentCell(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    bool ret = false;
		    try {
		        // WParam carries the row and LParam the column. An invalid index throws, and the
		        // catch below turns that into a result of 0.
		        _grid.CurrentCell.SetCurrentCellNoActivate((int)msg.WParam, (int)msg.LParam);
		        _grid.CurrentCell.ScrollInView();
				_grid.Refresh();
		        ret = true;
		    } catch(Exception) {
		    }

		    // The result is 1 only if every step above finished without throwing.
		    msg.Result = ret ? (IntPtr)1 : (IntPtr)0;
		}

		//-------------------------------
		private void OnCopyToClipboard(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    bool ret = false;
		    try {
                // Any exception from the copy is swallowed and reported to the sender as 0.
                _grid.Model.CutPaste.Copy();
		        ret = true;
		    } catch(Exception) {
		    }

		    msg.Result = ret ? (IntPtr)1 : (IntPtr)0;
		}

		//-------------------------------
		private void OnPasteFromClipboard(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    bool ret = false;
		    try {
                _grid.Model.CutPaste.Paste();
				// The refresh redraws the grid so the pasted values appear.
				_grid.Refresh();
                ret = true;
		    } catch(Exception) {
		    }

		    msg.Result = ret ? (IntPtr)1 : (IntPtr)0;
		}


		//-------------------------------
		private void OnGetRowCount(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    // -1 marks failure, so the sender can tell it apart from a real count of 0 or more.
		    int n = -1;
		    try {
		        n = _grid.Model.RowCount;
		    } catch(Exception) {
		    }

		    msg.Result = (IntPtr)n;
		}


		//-------------------------------
		private void OnGetColCount(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    int n = -1;
		    try {
		        n = _grid.Model.ColCount;
		    } catch(Exception) {
		    }

		    msg.Result = (IntPtr)n;
		}


		//-------------------------------
		private void OnGetCurrentRow(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    int n = -1;
		    try {
		        // The index is read from the grid's current cell. If the read throws, -1 is
		        // returned.
		        n = _grid.CurrentCell.RowIndex;
		    } catch(Exception) {
		    }

		    msg.Result = (IntPtr)n;
		}


		//-------------------------------
		private void OnGetCurrentCol(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    int n = -1;
		    try {
		        n = _grid.CurrentCell.ColIndex;
		    } catch(Exception) {
		    }

		    msg.Result = (IntPtr)n;
		}


		//-------------------------------
		private void OnGetColumnName(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    bool ret = false;
		    try {
		        // The column name goes back on the clipboard, not in msg.Result. The header text
		        // at row 0, column WParam (for example Model[0, 3] when WParam is 3) is put into a
		        // temporary TextBox, and SelectAll then Copy places it on the clipboard. A result
		        // of 1 only means the copy ran.
		        TextBox tempTextBox = new TextBox();
		        tempTextBox.Text = _grid.Model[0, (int)msg.WParam].Text;
		        tempTextBox.SelectAll();
		        tempTextBox.Copy();
		        ret = true;
		    } catch(Exception) {
		    }

		    msg.Result = ret ? (IntPtr)1 : (IntPtr)0;
		}


		//-------------------------------
		private void OnGetColumnWidth(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    int n = -1;
		    try {
		        // ColWidths is indexed by WParam. An index out of range throws and yields -1.
		        n = _grid.Model.ColWidths[(int)msg.WParam];
		    } catch(Exception) {
		    }

		    msg.Result = (IntPtr)n;
		}



		//-------------------------------
		private void OnGetLBContents(ref Message msg)
		{
		    if (_grid == null)
		        return;

		    // Row comes from WParam and column from LParam. Only ComboBox cells produce output.
		    // This handler never assigns msg.Result, and any exception here is not caught.
		    if (_grid.Model[(int)msg.WParam, (int)msg.LParam].CellType == "ComboBox") {

		        TextBox tempTextBox = new TextBox();
		        // Multiline lets the TextBox hold the newline-separated list.
		        tempTextBox.Multiline = true;

		        string t = "";

		        object grdDataSource = _grid.Model[(int)msg.WParam, (int)msg.LParam].DataSource;
		        string grdDisplayMember = _grid.Model[(int)msg.WParam, (int)msg.LParam].DisplayMember;


		        // Check for standard DataView
		        DataTable grdTable = null;
		        // The source is reduced to a DataTable. A DataView or SortableDataView contributes
		        // its underlying Table, so every row of that table is listed, not just the rows
		        // the view exposes.
		        if (grdDataSource is DataTable)
		            grdTable = (DataTable)grdDataSource;
		        else if (grdDataSource is DataView)
		            grdTable = ((DataView)grdDataSource).Table;
		        else if (grdDataSource is SortableDataView)
		            grdTable = ((SortableDataView)grdDataSource).UnderlyingDataView.Table;

		        if (grdTable != null) {
		            // Each row adds the value of its DisplayMember column plus a newline. For
		            // example, rows "A" and "B" give "A\nB\n".
		            foreach (DataRow row in grdTable.Rows) {
		                t += row[grdDisplayMember].ToString();
		                t += "\n";
		            }
		        } else {
		            // Any other data source, including null, falls back to the cell's ChoiceList
		            // strings, formatted the same way.
		            StringCollection grdChoicelist = _grid.Model[(int)msg.WParam, (int)msg.LParam].ChoiceList;
		            foreach (string s in grdChoicelist) {
		                t += s;
		                t += "\n";
		            }
		        }
		        // The assembled list goes to the clipboard through the same TextBox
		        // select-and-copy steps used for column names.
		        tempTextBox.Text = t;
		        tempTextBox.SelectAll();
		        tempTextBox.Copy();
		    }

		}

	}
}
