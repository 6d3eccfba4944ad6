using System;
using System.Windows.Forms;
using System.ComponentModel;

using Syncfusion.ComponentModel;
using Syncfusion.Windows.Forms.Grid;

using Sage.AOF;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	///	This class provides properties for configuring the paste operation.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class GridPasteOptions : GridClipboardOptions
	{


		#region Members

		private string _lastCurrentCellPasteData = "";

		private bool _canPasteLastCurrentCellPasteData = true;

		#endregion

		#region Public Methods

		internal override void EnableClipboardOperation(GridDataBoundGrid grid, GridSelectionState state, GridCutPasteEventArgs e)
		{
			// Call the base class first
			base.EnableClipboardOperation(grid, state, e);

			// Check the base class's Disabled supersedes EnabledOption
			if (e.Handled == false)
				CheckForEmptyClipboard(e);

			// Every check below runs only while no earlier check has vetoed the operation, so the
			// order is base options, empty clipboard, then the mode-specific test.
			if (e.Handled == false)
			{
				if (EnabledOption == ClipboardEnabledOptions.CurrentCellOnly)
				{
					// In this mode, paste all the clipboard contents into EXACTLY one cell.
					// If there's no current cell, veto the entire operation
					if (e.IgnoreCurrentCell == true)
					{
						// Veto the entire operation.
						e.Handled = true;
						e.Result = false;
						return;
					}
					CheckClipboardContentsValidForCurrentCellPaste(grid, e);
				}
				else
				{
					// In this mode, the paste will change based on the number of
					// selections, but the first selected cell must not be read-only (Wyn
					// 24466).  We'll let the user paste into an empty record.
					CheckFirstCellCanPaste(grid, e);
				}
			}
		}
		#endregion

		#region Private Methods

		private static void CheckFirstCellCanPaste(GridDataBoundGrid grid, GridCutPasteEventArgs e)
		{
			GridRangeInfoList selections;
			// The paste is vetoed when the grid reports no selected ranges.
			if (grid.Selections.GetSelectedRanges(out selections, true) == false)
			{
				// There's no selection, veto the paste.
				e.Handled = true;
				e.Result = false;
				return;
			}

			// Check that the first cell in the selection in not read-only

			// Calculate where the paste is actually going to start, by expanding outwards from the selctions
			int topOfBody = grid.Model.Rows.HeaderCount + 1;
			int leftOfBody = grid.Model.Cols.HeaderCount + 1;

			// The active range is expanded to the body bounds, so a whole-row or whole-column
			// selection starts at the first body cell rather than a header.
			GridRangeInfo outerSelection = selections.GetOuterRange(selections.ActiveRange).ExpandRange(
				topOfBody, leftOfBody,
				grid.Model.RowCount, grid.Model.ColCount);

			GridStyleInfo styleInfo = grid[outerSelection.Top, outerSelection.Left];
			if (styleInfo.ReadOnly == true || styleInfo.Enabled == false)
			{
				// Except that if we are pasting onto the "add new" row of a data-bound grid, we WILL let it through.
				if (outerSelection.Top != grid.Model.RowCount || grid.Binder.AllowAddNew == false)
				{
					// Veto the paste because the first cell in the selection isn't read/write
					e.Handled = true;
					e.Result = false;
				}
			}
		}

		private static void CheckForEmptyClipboard(GridCutPasteEventArgs e)
		{
			// check if clipboard has any text format
			IDataObject o = Clipboard.GetDataObject();
			// Only text formats count; a clipboard holding only other formats, such as an image,
			// is refused.
			if (o == null || !o.GetDataPresent(DataFormats.UnicodeText) && !o.GetDataPresent(DataFormats.Text))
			{
				e.Handled = true;
				e.Result = false;
			}
		}

		private void CheckClipboardContentsValidForCurrentCellPaste(GridDataBoundGrid grid, GridCutPasteEventArgs e)
		{
			string data = null;
			IDataObject o = Clipboard.GetDataObject();
			if (o.GetDataPresent(DataFormats.UnicodeText))
				data = o.GetData(DataFormats.UnicodeText) as string;
			else if (o.GetDataPresent(DataFormats.Text))
				data = o.GetData(DataFormats.Text) as string;
			// When neither text format yields a string, the paste is left undecided here.
			if (data != null)
			{
				// In order to decide whether we'll allow the paste here, we really want to know the first time actually
				// paste data into a current cell.  We don't really want to know each time someone does a ctrl-V, since an
				// early \t will do nothing at all.

				if (data == _lastCurrentCellPasteData)
				{
					// Same string we tried to paste the last time.  Reuse the last result in order
					// to keep the same hysteresis.
					if (_canPasteLastCurrentCellPasteData == false)
					{
						// Not allowed again.
						e.Handled = true;
						e.Result = false;
						return;
					}
				}
				else
				{
					// A different string to paste.  Is it a single cell snippet?
					_lastCurrentCellPasteData = data;
					int rows, cols;
					// The text is parsed as a tab/newline table only to count its rows and
					// columns; for example "a\tb" gives one row and two columns and is refused.
					grid.Model.TextDataExchange.CreateTableFromCVSBuffer(data, out rows, out cols, null);
					if (rows > 1 || cols > 1)
					{
						// Too big.  Store as disallowed and then veto this time
						_canPasteLastCurrentCellPasteData = false;
						e.Handled = true;
						e.Result = false;
						return;
					}

					// Let it go, and store as allowable.
					_canPasteLastCurrentCellPasteData = true;
				}
			}
		}
		#endregion
	}
}
