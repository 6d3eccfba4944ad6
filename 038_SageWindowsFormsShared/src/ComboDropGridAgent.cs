using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Windows.Forms.Tools;

using Sage.AOF;
using Sage.Diagnostics;
using Sage.Windows.Forms.AOF;

namespace Sage.Windows.Forms.Shared
{
	[ProvideProperty("ValueMember", typeof(Control))]
	[ProvideProperty("DataProviderName", typeof(Control))]
	[ProvideProperty("DataProvider", typeof(Control))]
	public class ComboDropGridAgent : Agent, IExtenderProvider
	{
		private ICollection _collectionSuperTargetControls;
		private Hashtable _comboBoxesByGridList = new Hashtable();
		private ArrayList _allProviders = new ArrayList();
		private Hashtable _sortColumnForGrid = new Hashtable();
		private Hashtable _sortDirectionForGrid = new Hashtable();
		private Hashtable _cachedSelectedValues = new Hashtable();
		private Hashtable _minimumDropdownWidths = new Hashtable();
		private ComboBoxExt1BestFitAdapter _bestFitAdapter = new ComboBoxExt1BestFitAdapter();
		private BestFitAgent _bestFitAgent = new BestFitAgent();
		private bool _bRequeryingDataSource = false;


		protected override void OnActivate()
		{
			// Re-create any data providers first.
			foreach (ComboBoxExt1 combo in _dataProviderNames.Keys)
			{
				// Providers named by a working set value are resolved here, before the attach
				// loop, because AttachComboBox rejects a combo with no provider. A name whose
				// working set value is null removes the provider instead.
				SetDataProvider(combo, this.workingSet.GetValue((string)_dataProviderNames[combo]));
			}

			foreach (ComboBoxExt1 combo in _dataProviders.Keys)
			{
				AttachComboBox(combo);
				// One provider can serve several combos, so it is kept once in _allProviders;
				// otherwise AttachToProviderEvents would hook its requery event twice and every
				// combo would refresh twice.
				if (!_allProviders.Contains(_dataProviders[combo]))
				{
					_allProviders.Add(_dataProviders[combo]);
				}
			}
			this.AttachToProviderEvents();

			// Get best-fit support established
			string strBestFitAdapterName = InstanceName + "bestFitAdapter";
			// The adapter is published under a name built from InstanceName, so each agent
			// instance gets its own working set entry that the best-fit agent looks up by name.
			this.workingSet.SetValue(strBestFitAdapterName, _bestFitAdapter);
			_bestFitAgent.BestFitAdapterName = strBestFitAdapterName;
			_bestFitAgent.Activate(this.workingSet);
		}
	

		public void AttachComboBox(ComboBoxExt1 combo)
		{
			SetCommonComboBoxProperties(combo);

			IComboDropGridDataProvider provider = GetDataProvider(combo);
			// Validated after SetCommonComboBoxProperties has already created the grid and
			// registered it in _comboBoxesByGridList, so a failure here leaves that grid behind.
			ArgumentValidator.ValidateNonNullReference(provider, "DataProvider", combo.Name);

			SetComboDataSource(combo, provider);

			// The initializing pass records the minimum ideal drop-down width, which later resize
			// passes read from _minimumDropdownWidths; it must run before any SizeChanged handler
			// is attached.
			SetColumnAndDroppedWidths(combo, true /* initializing */, true /* bAddWidthForSortIndicator */, false);
			AddEventHandlers(combo);
			
			_bestFitAdapter.AddComboBox(combo);
			combo.SavedValue = combo.Text;
		}

		private void SetCommonComboBoxProperties(ComboBoxExt1 comboBox)
		{
			// Create a grid list to use as the drop-down.
			GridListControl gridControl = new GridListControl();
			comboBox.ListControl = gridControl;
			comboBox.PopupControl = gridControl;
			// Hashtable.Add throws on a duplicate key, but each call creates a new grid, so
			// attaching the same combo twice adds a second grid rather than throwing.
			_comboBoxesByGridList.Add(gridControl, comboBox);

			gridControl.Parent = comboBox.Parent;
			// The width includes three 3D border widths so the grid fills the drop-down. The
			// height starts at 120, the same floor SetDropDownHeight falls back to.
			gridControl.Size = new Size(comboBox.DropDownWidth + 3 * SystemInformation.Border3DSize.Width, 120);
			gridControl.Location = comboBox.Location;
			gridControl.Name = "grid" + comboBox.Name;

			SetCommonListControlStyle(gridControl);
		}

		private static void SetCommonListControlStyle(GridListControl gridControl)
		{
			// Configure the default grid style.
			gridControl.MultiColumn = true;
			gridControl.AutoSizeColumns = true;
			gridControl.AllowResizeColumns = true;
			gridControl.TableStyle.WrapText = false;
			// Column selection is removed so a header click works as a sort toggle instead of
			// selecting the whole column.
			gridControl.Grid.AllowSelection = GridSelectionFlags.Any & ~GridSelectionFlags.Column;
			// Registers the cell type that Grid_PrepareViewStyleInfo assigns to the sorted
			// column's header to draw the sort arrow.
			gridControl.Grid.CellModels.Add("ColumnHeaderCell", new GridSortColumnHeaderCellModel(gridControl.Grid.Model));
		}

		private void SetComboDataSource(ComboBoxExt1 combo, IComboDropGridDataProvider dataProvider)
		{
			GridListControl gridControl = (GridListControl)combo.ListControl;
			
			if (dataProvider.MetaDataTableName.Length > 0)
			{
				gridControl.Name = dataProvider.MetaDataTableName;
			}
			else
			{
				gridControl.Name = "";
			}
			
			SetListControlDataSource(gridControl, dataProvider);

			// Discover default sort and value columns.
            string strDefaultSortColumn = "";
			if (dataProvider.GridDataSource != null && dataProvider.GridDataSource.Columns.Count > 0)
			{
				strDefaultSortColumn = dataProvider.GridDataSource.Columns[0].ColumnName;
                // Grid columns are one-based and data source columns zero-based, so grid column i
                // maps to data column i-1. If every column is hidden, the default stays the first
                // data column.
                for (int i = 1; i <= gridControl.Grid.ColCount; ++i)
                {
                    // Use the first visible column; grid columns are one-based while
                    // data source columns are zero-based.
                    if (!gridControl.Grid.Cols.Hidden[i])
					{
						strDefaultSortColumn = dataProvider.GridDataSource.Columns[i-1].ColumnName;
						break;
					}
				}
			}
			string strValueMember = dataProvider.DefaultValueMember;
			string strOverrideValueMember = GetValueMember(combo);
			if (strOverrideValueMember != null && strOverrideValueMember.Length > 0)
			{
				strValueMember = strOverrideValueMember;
			}

            // The sort is applied before DisplayMember is set. The grid's own sort column starts
            // at 1 through GetSortColumn, even when a hidden first column made the default sort
            // column a later one.
            SetDataSort(gridControl, strDefaultSortColumn, ListSortDirection.Ascending);

			gridControl.DisplayMember = strDefaultSortColumn;
            gridControl.ValueMember = strValueMember;
		}
		
		private static void SetListControlDataSource(GridListControl gridList, IComboDropGridDataProvider dataProvider)
		{
			DataTable table = dataProvider.GridDataSource;
			// A new view is built on every call, so comparers are set again each time and earlier
			// sort settings on the view are lost; callers sort afterwards.
			SortableDataView dataView = new SortableDataView(new DataView(table));
			foreach (DataColumn column in table.Columns)
			{
				IComparer comparer = dataProvider.GetComparer(column.ColumnName);
				if (comparer != null)
				{
					dataView.SetComparer(column.ColumnName, comparer);
				}
			}
			gridList.DataSource = dataView;

			// Hide a specific column or columns if requested.
			ComboDropGridAgent.SetHiddenColumns(dataProvider, gridList);
		}

		/// <summary>
		/// Returns true only when a column's hidden state actually changed, so Combo_DropDown can
		/// skip recalculating widths when nothing moved.
		/// </summary>
		private static bool SetHiddenColumns(IComboDropGridDataProvider dataProvider, GridListControl gridList)
		{
			bool bColChanges = false;
			foreach (DataColumn column in dataProvider.GridDataSource.Columns)
			{
				// set columns to hidden or visible instead of removing or adding columns.
				bool bHide = false;
				if (dataProvider.HiddenColumns != null && dataProvider.HiddenColumns.Contains(column.ColumnName))
				{
					bHide = true;
				}
				// Columns are looked up by data column name, so names in HiddenColumns that match
				// no data column have no effect.
				if (gridList.Grid.Cols.Hidden[column.ColumnName] != bHide)
				{
					bColChanges = true;
					gridList.Grid.Cols.Hidden[column.ColumnName] = bHide;
				}
			}
			return bColChanges;
		}

		// Initialize or update the drop-down list widths based on the size of the combo and the size required
		// for the data.
		private void SetColumnAndDroppedWidths(ComboBoxExt1 combo, bool bInitializing, bool bAddWidthForSortIndicator, bool bResizingControl)
		{
			GridListControl gridControl = (GridListControl)combo.ListControl;
			ArrayList columnWidths = new ArrayList();
			// Starts from the vertical scrollbar width, so the drop-down always has room for the
			// scrollbar next to the columns.
			int nDropDownWidth = SystemInformation.VerticalScrollBarWidth;
			int nCurColWidth = 0;
			int nAvailableColWidth = 0;
			int nRequiredColWidth = 0;
			int nDefaultColWidth = 0;

			IComboDropGridDataProvider provider = GetDataProvider(combo);

			Graphics g = gridControl.CreateGraphics();
			for (int col = 1; col <= gridControl.Grid.ColCount; col++)
			{
				nCurColWidth = 0;
				// A hidden column still adds a zero to columnWidths, which keeps list index col-1
				// aligned with grid column col for the SetColWidth loop at the end.
				if (!gridControl.Grid.Model.Cols.Hidden[col])
				{
					nCurColWidth = gridControl.Grid.GetColWidth(col);
					nDefaultColWidth = nAvailableColWidth = GetDefaultColumnWidth(gridControl, provider, col, g);
					if (bInitializing)
					{
						// The required width never falls below the default width. Example: a
						// provider max of 10 measured as 'W' at 90 px and a default of 8 measured
						// as '0' at 56 px give 90.
						nRequiredColWidth = Math.Max(GetMaxRequiredColumnWidth(gridControl, provider, col, g), nAvailableColWidth);

						// Size to the required width or the available width, whichever applies
						if (nCurColWidth > nRequiredColWidth && nRequiredColWidth > 0)
						{
							nCurColWidth = nRequiredColWidth;
						}
						else if (nAvailableColWidth > nCurColWidth)
						{
							nCurColWidth = nAvailableColWidth;
						}
					}

					if (bAddWidthForSortIndicator)
					{
						// For safety's sake, make room for the "sort" icon
						nCurColWidth += 20;
					}
				}
				// Only the last visible column's default width survives the loop in
				// nDefaultColWidth, and it is used as the floor when that column shrinks.
				nDropDownWidth += nCurColWidth;
				columnWidths.Add(nCurColWidth);
			}
			g.Dispose();

			if (bInitializing)
			{
				// Now we know the minimum ideal width
				if (_minimumDropdownWidths.Contains(combo))
				{
					_minimumDropdownWidths[combo] = nDropDownWidth;
				}
				else
				{
					_minimumDropdownWidths.Add(combo, nDropDownWidth);
				}
			}

			// Set the drop down to the width of the control if it's otherwise too narrow
			if (nDropDownWidth < combo.Width)
			{
				// Example: columns adding up to 180 px under a 250 px combo give the last visible
				// column 70 px more, and the drop-down becomes 250.
				AdjustLastColumnWidth(columnWidths, combo.Width - nDropDownWidth, nDefaultColWidth);
				nDropDownWidth = combo.Width;
			}
			else if (nDropDownWidth > combo.Width)
			{
				// Reduce the drop-down width if allowed
				if (bResizingControl)
				{
					// Only reached after an initializing pass has stored a minimum; unboxing a
					// missing entry would throw.
					int nMinimumWidth = (int)_minimumDropdownWidths[combo];
					if (nDropDownWidth > nMinimumWidth)
					{
						// The result is negative, so the width shrinks toward the larger of the
						// stored minimum and the combo width. AdjustLastColumnWidth may shrink it
						// by less, and the real change is what gets added back.
						int nChange = Math.Max(nMinimumWidth, combo.Width) - nDropDownWidth;
						// shrink the columns
						nChange = AdjustLastColumnWidth(columnWidths, nChange, nDefaultColWidth);
						nDropDownWidth += nChange;
					}
				}
			}

			// Set the combo box drop-down width.
			combo.DropDownWidth = nDropDownWidth;
			
			// Match the popup container to the drop-down width.
			if (combo.PopupContainer != null)
			{
				combo.PopupContainer.Width = nDropDownWidth;
			}

			// Update the GridListControl column widths
			for (int col = 0; col < columnWidths.Count; col++)
			{
				gridControl.Grid.SetColWidth(col + 1, col + 1, (int)columnWidths[col]);
			}
		}

		private static int GetMaxRequiredColumnWidth(GridListControl gridList, IComboDropGridDataProvider provider, int nCol, Graphics g)
		{
			return ComboDropGridAgent.GetColumnWidthForChar('W', gridList, provider.GetMaxColumnWidth(gridList.Grid.Model[0, nCol].Text), g);
		}

		private static int GetDefaultColumnWidth(GridListControl gridList, IComboDropGridDataProvider provider, int nCol, Graphics g)
		{
			return ComboDropGridAgent.GetColumnWidthForChar('0', gridList, provider.GetDefaultColumnWidth(gridList.Grid.Model[0, nCol].Text), g);
		}

		private static int GetColumnWidthForChar(char c, GridListControl gridList, int strLen, Graphics g)
		{
			int nColWidth = 0;
			if (strLen > 0)
			{
				string strChars = new string(c, strLen);
				nColWidth = Convert.ToInt32(g.MeasureString(strChars, gridList.Font).Width);
			}
			return nColWidth;
		}

		/// <summary>
		/// Adds adjustment to the last column with a nonzero width and returns how much it actually
		/// changed. When shrinking, the width never goes below minimumLastColumnWidth, so the
		/// returned change can be smaller in size than requested. If every width is zero, the last
		/// entry is used.
		/// </summary>
		private static int AdjustLastColumnWidth(ArrayList columnWidths, int adjustment, int minimumLastColumnWidth)
		{
			int nCol = columnWidths.Count - 1;

			// look for the last visible column
			for (int i = columnWidths.Count-1; i >= 0; i--)
			{
				if ((int)columnWidths[i] > 0)
				{
					nCol = i;
					break;
				}
			}

			// Make the last column drop down enough to fill it out.
			int nCurrentColWidth = (int)columnWidths[nCol];
			nCurrentColWidth += adjustment;
			if (adjustment < 0)
			{
				nCurrentColWidth = Math.Max(nCurrentColWidth, minimumLastColumnWidth);
			}
			int nChange = nCurrentColWidth - (int)columnWidths[nCol];
			columnWidths[nCol] = nCurrentColWidth;
			return nChange;
		}

		private void AddEventHandlers(ComboBoxExt1 combo)
		{
			combo.DropDown += new EventHandler(Combo_DropDown);
			combo.DropDownCloseOnClick += new MouseClickCancelEventHandler(Combo_DropDownCloseOnClick);
			combo.Validating += new CancelEventHandler(Combo_Validating);
			combo.ListControl.DisplayMemberChanged += new EventHandler(ListControl_DisplayMemberChanged);
			combo.SizeChanged += new EventHandler(Combo_SizeChanged);
			combo.Pasting += new PasteHandler(combo_Pasting);

			GridListControl gridControl = (GridListControl)combo.ListControl;
			gridControl.Grid.CellClick += new GridCellClickEventHandler(Grid_CellClick);
			gridControl.Grid.PrepareViewStyleInfo += new GridPrepareViewStyleInfoEventHandler(Grid_PrepareViewStyleInfo);
			gridControl.Grid.ResizingColumns += new GridResizingColumnsEventHandler(Grid_ResizingColumns);
			gridControl.Grid.MouseUp += new MouseEventHandler(Grid_MouseUp);
		}
		
		private void Grid_CellClick(object sender, GridCellClickEventArgs e)
		{
			GridControl grid = (GridControl)sender;
			GridListControl gridListControl = (GridListControl)grid.Parent;
			
			// If the user clicks on one of the column headers
			// toggle the sort direction of the column on that grid.
			if (e.MouseEventArgs.Button == MouseButtons.Left && e.RowIndex == 0 && e.ColIndex > 0)
			{
				// The stored sort column is one-based, and it defaults to 1 for a grid that has
				// never been clicked.
				if (GetSortColumn(grid) == e.ColIndex)
				{
					// just toggle the sort direction
					if (GetSortDirection(grid) == ListSortDirection.Ascending)
					{
						SetSortDirection(grid, ListSortDirection.Descending);
					}
					else if (GetSortDirection(grid) == ListSortDirection.Descending)
					{
						SetSortDirection(grid, ListSortDirection.Ascending);
					}
				}
				else
				{
					// new column; reset the sort
					SetSortDirection(grid, ListSortDirection.Ascending);
				}
				
				// Update the grid data source
				ComboDropGridAgent.SetDataSort(gridListControl, grid[0, e.ColIndex].Text, GetSortDirection(grid));
				// The sort column is stored after sorting, but the direction was already set
				// above, because SetDataSort reads the direction passed to it.
				SetSortColumn(grid, e.ColIndex);
				
				// Refresh the header labels.
				Rectangle rect = grid.ViewLayout.RangeInfoToRectangle(GridRangeInfo.Cells(0, 0, 0, grid.ColCount), GridCellSizeKind.ActualSize);
				grid.Invalidate(rect);
				grid.Update();
			}
		}

		private static void SetDataSort(GridListControl gridList, string strColumn, ListSortDirection sortDirection)
		{
			object selectedItem = null;
			// The selection is captured only while the list is showing. Re-sorting moves rows, so
			// the same item is selected again and scrolled into view afterwards.
			if (gridList.Visible)
			{
				selectedItem = gridList.SelectedItem;
			}

			SortableDataView dataView = (SortableDataView)gridList.DataSource;
			dataView.Sort(strColumn, sortDirection);

			if (selectedItem != null)
			{
				gridList.SelectedItem = selectedItem;
				gridList.Grid.ScrollCellInView(gridList.SelectedIndex, gridList.Grid.Cols.HeaderCount + 1);
			}
		}

		private void Grid_PrepareViewStyleInfo(object sender, GridPrepareViewStyleInfoEventArgs e)
		{
			GridControl gridControl = (GridControl)sender;
			GridListControl gridListControl = (GridListControl)gridControl.Parent;

			if (gridListControl != null)
			{
				IComboDropGridDataProvider provider = GetDataProvider((Control)this._comboBoxesByGridList[gridListControl]);
				StringCollection headings = provider.ColumnHeadings;

				// For headings...
				if (e.RowIndex == 0 && e.ColIndex > 0)
				{
					// set the ColumnHeader if present.
					if (headings != null && e.ColIndex <= headings.Count)
					{
						// Headings are matched by position: heading n labels grid column n+1
						// counting from zero, i.e. the nth visible-or-hidden column. Columns
						// beyond the list keep their data column names.
						e.Style.Text = headings[e.ColIndex-1];
					}

					// Also add arrows to the sort column if there is one.
					if (e.ColIndex == this.GetSortColumn(gridControl))
					{
						e.Style.CellType = "ColumnHeaderCell";
						// The Tag holds the direction, which the sort header cell draws and
						// GetHeaderCellHeight uses to leave room for the arrow.
						e.Style.Tag = this.GetSortDirection(gridControl);
					}
					else
					{
						e.Style.CellType = "Header";
						e.Style.Tag = null;
					}
				}
			}
		}
		private void Combo_DropDownCloseOnClick(object sender, MouseClickCancelEventArgs args)
		{
			ComboBoxExt1 combo = (ComboBoxExt1)sender;
			
			// Cancel the drop-down unless the user clicked on a row.
			Point mouseOverGridListPoint = combo.ListControl.PointToClient(args.MouseClickPoint);
			int nRow = ((GridListControl)combo.ListControl).IndexFromPoint(mouseOverGridListPoint);
			if (nRow == -1)
			{
				// Cancelling keeps the popup open when the click lands on a header, scrollbar or
				// blank area; only a row click closes it.
				args.Cancel = true;
			}
		}

		private void ListControl_DisplayMemberChanged(object sender, EventArgs e)
		{
			GridListControl gridList = (GridListControl)sender;
			ComboBoxExt1 combo = (ComboBoxExt1)_comboBoxesByGridList[gridList];
			if (combo.Text.Length > 0)
			{
				// Try to preserve the selected value during a display member change
				// after UpdateText() has nulled it.
				if (_cachedSelectedValues[combo] != null)
				{
					gridList.SelectedValue = _cachedSelectedValues[combo];
				}
				combo.UpdateText(false);
			}
		}

		
		private ListSortDirection GetSortDirection(GridControl grid)
		{
			if (_sortDirectionForGrid.Contains(grid))
			{
				return (ListSortDirection)_sortDirectionForGrid[grid];
			}
			else
			{
				return ListSortDirection.Ascending;
			}
		}

		private void SetSortDirection(GridControl grid, ListSortDirection sortDirection)
		{
			_sortDirectionForGrid[grid] = sortDirection;
		}

		private int GetSortColumn(GridControl grid)
		{
			if (_sortColumnForGrid.Contains(grid))
			{
				return (int)_sortColumnForGrid[grid];
			}
			else
			{
				return 1; 
			}
		}

		private void SetSortColumn(GridControl grid, int sortColumn)
		{
			_sortColumnForGrid[grid] = sortColumn;
		}
		
		private void Combo_DropDown(object sender, EventArgs e)
		{
			ComboBoxExt1 combo = (ComboBoxExt1)sender;
			GridListControl gridControl = (GridListControl)combo.ListControl;
	
			// Recalc drop-down widths before dropping down.
			if (ComboDropGridAgent.SetHiddenColumns(this.GetDataProvider(combo), gridControl) || !gridControl.FillLastColumn)
			{
				this.SetColumnAndDroppedWidths(combo, false, false, false);
			}
			// Set after the width check, so a user resize that cleared the flag forces one
			// recalculation on the next drop-down.
			gridControl.FillLastColumn = true;

			// Update the cached value since the combo doesn't have one during drop-down.
			_cachedSelectedValues[combo] = gridControl.SelectedValue;

			SetHeaderRowHeight(gridControl);
			SetDropDownHeight(combo, gridControl);
		}

		private static void SetHeaderRowHeight(GridListControl gridList)
		{
			Graphics g = gridList.Grid.Model.CreateGraphics();
			// The 4 px margin matches the one GetHeaderCellHeight adds, so a header that fits on
			// one line doesn't shrink the row.
			int nHeaderRowHeight = gridList.Grid.DefaultRowHeight + 4;
			
			// Get the most required height for all the header cells.
			// Does not account for rotated text.
			for (int col = 1; col <= gridList.Grid.ColCount; col++)
			{
				GridStyleInfo style = gridList.Grid.GetViewStyleInfo(0, col);
				nHeaderRowHeight = Math.Max(nHeaderRowHeight, GetHeaderCellHeight(gridList.Grid, col, style, g));
			}

			// Assign the header row height.
			gridList.Grid.RowHeights[0] = nHeaderRowHeight;
		}

		private static int GetHeaderCellHeight(GridControl grid, int colIndex, GridStyleInfo style, Graphics g)
		{
			// Get default row height.
			int nHeaderRowHeight = grid.DefaultRowHeight;
			
			// measure note text, measure box
			SizeF textRect = g.MeasureString(style.Text, style.GdipFont);

			Size cellSize = style.CellModel.GetCellClientSize(0, colIndex, style);
			Size cellClientSize = GridMargins.RemoveMargins(cellSize, style.ReadOnlyTextMargins.ToMargins());

			if (cellClientSize.IsEmpty == false)	// in a test, this happens when the column is hidden.
			{
				// Leave room for the sort arrow.
				if (style.Tag is ListSortDirection)
				{
					int nSortArrowWidth = 12;
					cellClientSize.Width -= nSortArrowWidth;
				}
			
				// If the text is too wide for the cell, get the height of the text
				// when constrained to the width of the cell.
				if (textRect.Width > cellClientSize.Width)
				{
					// Need to see if the length is too small
					int nLetterPosition = 2;
					// The wrapped height is capped at one row per character plus 2 px between
					// characters, roughly a single column of letters.
					int nTextHeight = grid.DefaultRowHeight * style.Text.Length + (style.Text.Length-1) * nLetterPosition;
					// A sort arrow can make the client width zero or negative; then the text isn't
					// measured and the default height goes into the cap.
					if (cellClientSize.Width > 0)
					{
						nHeaderRowHeight = Convert.ToInt32(g.MeasureString(style.Text, style.GdipFont, cellClientSize.Width).Height);
					}
					nHeaderRowHeight = Math.Min(nHeaderRowHeight, nTextHeight);
				}
			}
			return nHeaderRowHeight + 4; // margins
		}

		private static void SetDropDownHeight(ComboBoxExt1 comboBox, GridListControl gridList)
		{
			// Only set the drop down height if there are rows in the grid list control.
			if (gridList.Grid.RowCount > 0)
			{
				Point screenLocation = comboBox.Parent.PointToScreen(comboBox.Location);
				Screen curScreen = Screen.FromPoint(screenLocation);

				// Determine the height available under the combo
				int nCurScreenHeight = curScreen.WorkingArea.Height - screenLocation.Y - comboBox.Height;
				
				// Determine how many rows are showing in the list control
				int nRowHeight = gridList.Grid.RowHeights[0] + 5;  // the 5 is a fudge factor to make the bottom border show properly.
				// Assumes every data row is as tall as row 1.
				int nRequiredHeight = gridList.Grid.RowHeights[1] * gridList.Grid.RowCount + nRowHeight;
                
				// If we need more height than the grid list control is showing now ...
				if (nRequiredHeight > gridList.Height)
				{
					// grow the grid list until there are as many rows as there are items borrowing
					// from space just below the combo box if any if possible.
					if (nCurScreenHeight >= nRequiredHeight)
					{
						gridList.Height = nRequiredHeight;
					}
					else if (nCurScreenHeight > gridList.Height)
					{
						// Whole rows only. Example: 300 px of space with a 25 px header-plus-5 and
						// 20 px rows fit 13 rows, a height of 285.
						int nRowsOnScreen = (nCurScreenHeight - nRowHeight) / gridList.Grid.RowHeights[1];
						gridList.Height = nRowHeight + nRowsOnScreen * gridList.Grid.RowHeights[1];
					}
					else
					{
						// Falls back to at least 120 px even when less space is below the combo.
						gridList.Height = Math.Max(nCurScreenHeight, 120);
					}
				}
				else
				{
					// reduce the grid list until it only covers the items
					if (nRequiredHeight > nCurScreenHeight)
					{
						// When the items don't fit below, the list keeps at least the available
						// space, or 120 px if the items need that much.
						gridList.Height = Math.Max(nCurScreenHeight, Math.Min(120, nRequiredHeight));
					}
					else
					{
						gridList.Height = nRequiredHeight;
					}
				}
			}
		}
		
		private void Combo_SizeChanged(object sender, System.EventArgs e)
		{
			ComboBoxExt1 combo = (ComboBoxExt1)sender;
			if (combo != null)
			{
				// Resize passes may shrink the drop-down down to the stored minimum; the
				// initializing pass alone sets that minimum.
				this.SetColumnAndDroppedWidths(combo, false, false, true);
			}
		}

		private void Grid_ResizingColumns(object sender, GridResizingColumnsEventArgs e)
		{
			GridControl grid = (GridControl)sender;
			GridListControl gridControl = (GridListControl)grid.Parent;

			if (gridControl != null)
			{
				if (e.Reason == GridResizeCellsReason.MouseDown)
				{
					if (gridControl.FillLastColumn)
					{
						// If grid is set to fill white space, sizing one column to the left of the white space will size both.
						// As a result, if they start sizing, lock the column width of the resized column to be sure only the
						// resized column is modified.
						for (int col = 1; col <= gridControl.Grid.ColCount; col++)
						{
							if (!gridControl.Grid.Model.Cols.Hidden[col])
							{
								gridControl.Grid.SetColWidth(col, col, gridControl.Grid.GetColWidth(col));
							}
						}
					}
					gridControl.FillLastColumn = false;
				}
			}
		}
		
		private void DisableQuickSelect(GridListControl gridList)
		{
			ComboDropDown comboDropDown = this._comboBoxesByGridList[gridList] as ComboDropDown;

			if (comboDropDown != null)
			{
				// Disable this because if a valid match is never found, you can't clear the value.
				Type comboDropDownType = typeof(ComboDropDown);
				// QuickSelectOn is non-public, so it is set through reflection. If the property
				// cannot be found, the call does nothing. The method does nothing when the
				// registered combo is not a ComboDropDown.
				PropertyInfo info = comboDropDownType.GetProperty("QuickSelectOn", BindingFlags.NonPublic | BindingFlags.Instance);

				if (info != null)
				{
					info.SetValue(comboDropDown, false, null);
				}
			}
		}

		private void Grid_MouseUp(object sender, MouseEventArgs e)
		{
			GridControl grid = (GridControl)sender;
			GridListControl gridControl = (GridListControl)grid.Parent;
			if (gridControl != null)
			{
				// Sizing the headers seems to snap back the header row height sometimes.
				SetHeaderRowHeight(gridControl);

				DisableQuickSelect(gridControl);
			}
		}

		#region Extended Properties
		
		// Can this extender provide values for the specified control?
		public bool CanExtend(object extendee)
		{
			if (extendee is ComboBoxExt1)
			{
				return true;
			}
			return false;
		}

		#region ValueMember Extended Property

		[ Category("Combo Box Extensions")]
		[ Description("The grid data source column to become the combo's 'SelectedValue'.  Overrides the default value member from the combo data provider if one is provided.")]
		public string GetValueMember(Control extendee)
		{
			return (string)_valueMembers[extendee];
		}

		[ Category("Combo Box Extensions")]
		[ Description("The grid data source column to become the combo's 'SelectedValue'")]
		public void SetValueMember(Control extendee, object value)
		{
			if (value == null)
			{
				_valueMembers.Remove(extendee);
				return;
			}
			_valueMembers[extendee] = (string)value;
		}
		
		private Hashtable _valueMembers = new Hashtable();
		#endregion
		
		#region DataProvider Extended Property
		
		[ Category("Combo Box Extensions")]
		[ Description("The IComboDropGridDataProvider for the combo box.  Alternatively use the DataProviderName, but not both.")]
		public IComboDropGridDataProvider GetDataProvider(Control extendee)
		{
			return (IComboDropGridDataProvider)_dataProviders[extendee];
		}

		[ Category("Combo Box Extensions")]
		[ Description("The IComboDropGridDataProvider for the combo box.  Alternatively use the DataProviderName, but not both.")]
		public void SetDataProvider(Control extendee, object value)
		{
			if (value == null)
			{
				_dataProviders.Remove(extendee);
				return;
			}
			_dataProviders[extendee] = (IComboDropGridDataProvider)value;
		}
		
		private void AttachToProviderEvents()
		{
			foreach (IComboDropGridDataProvider provider in _allProviders)
			{
				provider.DataSourceRequeried += new EventHandler(Provider_DataSourceRequeried);
			}
		}

		private void Provider_DataSourceRequeried(object sender, EventArgs e)
		{
			try
			{
				_bRequeryingDataSource = true;
				// Only combos bound to the provider that raised the event are refreshed. The flag
				// stays set throughout, and the finally block clears it even if a refresh throws.
				foreach (ComboBoxExt1 combo in _dataProviders.Keys)
				{
					if (object.ReferenceEquals(_dataProviders[combo], sender))
					{
						IComboDropGridDataProvider provider = (IComboDropGridDataProvider)sender;
						GridListControl gridControl = (GridListControl)combo.ListControl;
						if (gridControl != null)
						{
							// The sort column is read before the data source is replaced, so the
							// user's chosen column and direction carry over to the new view.
							int nSortColumn = GetSortColumn(gridControl.Grid);
							ComboDropGridAgent.SetListControlDataSource(gridControl, provider);
							ComboDropGridAgent.SetDataSort(gridControl, gridControl.Grid[0, nSortColumn].Text, GetSortDirection(gridControl.Grid));
							// The saved value is restored after the sort and before widths are
							// recalculated. The width pass runs as initializing, so the minimum
							// width matches the new data.
							combo.RestoreSavedValue();
							this.SetColumnAndDroppedWidths(combo, true, false, false);
						}
					}
				}
			}
			finally
			{
				_bRequeryingDataSource = false;
			}
		}

		private Hashtable _dataProviders = new Hashtable();
		
		#endregion
		
		#region DataProviderName Extended Property
		
		[ Category("Combo Box Extensions")]
		[ Description("The name of a working set value containing an IComboDropGridDataProvider for this combo box.")]
		public string GetDataProviderName(Control extendee)
		{
			return (string)_dataProviderNames[extendee];
		}

		[ Category("Combo Box Extensions")]
		[ Description("The name of a working set value containing an IComboDropGridDataProvider for this combo box.")]
		public void SetDataProviderName(Control extendee, object value)
		{
			string valueName = value == null ? "" : value.ToString();
			if (valueName.Length == 0)
			{
				_dataProviderNames.Remove(extendee);
				return;
			}
			_dataProviderNames[extendee] = valueName;
		}

		private Hashtable _dataProviderNames = new Hashtable();
	
		#endregion
		
		#endregion

		public ICollection SuperTargetControls
		{
			get { return _collectionSuperTargetControls; }
			set { _collectionSuperTargetControls = value; }
		}

		public bool IsRequeryingDataSource
		{
			get
			{
				return _bRequeryingDataSource;
			}
		}

		#region Extensions for Validation Stuff

		private void Combo_Validating(object sender, CancelEventArgs e)
		{
			IComboDropGridDataProvider provider = (IComboDropGridDataProvider)_dataProviders[sender];
			if (provider != null)
			{
				// Bypass validating if requested
				if (SuperTargetControls != null)
				{
					foreach (object focusObj in SuperTargetControls)
					{
						Control ctlFocus = focusObj as Control;
						// A focused target control skips validation while leaving Cancel unset, so
						// focus can move to it even when the combo holds invalid input.
						if (ctlFocus != null && ctlFocus.Focused)
						{
							// Cancel is not set, so focus will move.
							return;
						}
					}
				}

				// Perform the regular validating.
				provider.Validate(sender, e);
			}
		}

		private void combo_Pasting(object sender, PasteEventArgs args)
		{
			IComboDropGridDataProvider provider = this.GetDataProvider(sender as ComboBoxExt1);
			if (provider != null)
			{
				string pasteResult = provider.Format(args.Text);
				// An empty formatted result leaves the pasted text as typed.
				if (pasteResult.Length > 0)
				{
					args.Text = pasteResult;
				}
			}
		}

		#endregion
	}
}
