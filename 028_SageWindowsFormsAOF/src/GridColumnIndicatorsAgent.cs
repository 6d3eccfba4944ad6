using System;
using System.Drawing;
using System.Collections;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.ComponentModel;

using Sage.AOF;

using Syncfusion.Windows.Forms.Grid;
using Interop.HoverTool;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// This agent adds a line to indicate frozen columns and a tooltip to describe hidden columns
	/// </summary>
	[Category("Grid"),
	Description(@"Displays a grid line indicator for frozen and hidden columns, also displays a tooltip informing the user as to what the line is there for.")]
	public class GridColumnIndicatorsAgent : Agent
	{
		#region Fields
		private Color _hiddenColor = Color.DarkGreen;
		private Timer _hideCheckTimer = null;
		private GridDataBoundGrid _grid;
		private Color _frozenColor = Color.RoyalBlue;
		private bool _displayTip = true;
		private bool _displayLockColumnIndicator = true;
		private bool _displayHiddenColumnIndicator = true;
		private ToolTipClass _indicatorTip = new ToolTipClass();
		private GridUtility _gridUtility = new GridUtility();
		private string _gridName = @"Grid";
		private string _controlColumnsName = @"ControlColumns";
		private StringCollection _controlColumns;
		#endregion
		#region Properties
		/// <summary>
		/// Gets or sets the color of the lock indicator.
		/// </summary>
		/// <value>The color of the lock indicator.</value>
		[Category("Agent Properties"),
			Description(@"The color to use to indicate the last column in the set of locked columns.")]
		public Color LockIndicatorColor
		{
			get{return _frozenColor;}
			set{_frozenColor = value;}
		}

		/// <summary>
		/// Gets or sets the grid.
		/// </summary>
		/// <value>The grid.</value>
		[Category("Agent Properties"),
			Description(@"The name of the grid that will be found in the workingset")]
		public string Grid
		{
			get{return _gridName;}
			set{_gridName = value;}
		}

		/// <summary>
		/// Gets or sets the control columns.
		/// </summary>
		/// <value>The control columns.</value>
		[Category("Agent Properties"),
			Description(@"The workingset name of the ControlColumns ArrayList")]
		public string ControlColumns
		{
			get{return _controlColumnsName;}
			set{_controlColumnsName = value;}
		}

		/// <summary>
		/// Gets or sets the color of the hidden indicator.
		/// </summary>
		/// <value>The color of the hidden indicator.</value>
		[Category("Agent Properties"),
			Description(@"The color to use to indicate a set of hidden columns.")]
		public Color HiddenIndicatorColor
		{
			get{return _hiddenColor;}
			set{_hiddenColor = value;}
		}

		/// <summary>
		/// Gets or sets a value indicating whether [display tip].
		/// </summary>
		/// <value>
		/// <c>true</c> if [display tip]; otherwise, <c>false</c>.
		/// </value>
		[Category("Agent Properties"),
			Description(@"If true, this will display a tooltip when user hovers over a set of hidden columns")]
		public bool DisplayTip
		{
			get{return _displayTip;}
			set{_displayTip = value;}
		}

		/// <summary>
		/// Gets or sets a value indicating whether [display lock column indicator].
		/// </summary>
		/// <value>
		/// <c>true</c> if [display lock column indicator]; otherwise, <c>false</c>.
		/// </value>
		[Category("Agent Properties"),
			Description(@"If true, this will display a dashdotdot line to the right of the rightmost locked column.")]
		public bool DisplayLockColumnIndicator
		{
			get{return _displayLockColumnIndicator;}
			set{_displayLockColumnIndicator = value;}
		}
		/// <summary>
		/// Gets or sets a value indicating whether [display hidden column indicator].
		/// </summary>
		/// <value>
		/// <c>true</c> if [display hidden column indicator]; otherwise, <c>false</c>.
		/// </value>
		[Category("Agent Properties"),
			Description(@"If true, this will display a dashed line for any set of hidden columns.")]
		public bool DisplayHiddenColumnIndicator
		{
			get{return _displayHiddenColumnIndicator;}
			set{_displayHiddenColumnIndicator = value;}
		}
		#endregion
		#region Overrides

		/// <summary>
		/// on:activate
		/// </summary>
		protected override void OnActivate()
		{
			try
			{
				// The grid is required; a missing or wrongly typed working set value ends up in
				// the catch below.
				_grid = (GridDataBoundGrid)workingSet.GetValue(_gridName);
				// The control column list is optional; when absent, _controlColumns stays null and
				// is passed as such to IsInCollection.
				if(workingSet.Contains(_controlColumnsName))
					_controlColumns = (StringCollection)workingSet.GetValue(_controlColumnsName);

				_gridUtility.Grid = _grid;

				AddEventHandlers();
				// Clearing runs before both updates so the frozen and hidden lines are drawn on
				// reset borders; the hidden lines run last and can overwrite the frozen line on
				// the same column.
				ClearBorders();
				UpdateFrozenColumnLine();
				UpdateHiddenColumnLines();
			}
			catch(Exception e)
			{
				// Any failure during setup is rethrown as an ArgumentException carrying only the
				// inner message.
				throw new ArgumentException(String.Format(@"GridColumnIndicators: Error during initialization. {0}", e.Message));
			}
		}

		#endregion
		#region Events
		/// <summary>
		/// Handles the ColsHidden event of the Model control.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="Syncfusion.Windows.Forms.Grid.GridRowColHiddenEventArgs"/> instance containing the event data.</param>
		private void Model_ColsHidden(object sender, GridRowColHiddenEventArgs e)
		{
			if(_grid == null)
				return;
			// Every layout change clears all markers and redraws them, because both marker
			// positions depend on which columns are hidden, frozen and where they sit.
			ClearBorders();
			UpdateFrozenColumnLine();
			UpdateHiddenColumnLines();
		}

		/// <summary>
		/// Handles the ColsMoved event of the Model control.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="Syncfusion.Windows.Forms.Grid.GridRangeMovedEventArgs"/> instance containing the event data.</param>
		private void Model_ColsMoved(object sender, GridRangeMovedEventArgs e)
		{
			if(_grid == null)
				return;
			ClearBorders();
			UpdateFrozenColumnLine();
			UpdateHiddenColumnLines();
		}

		/// <summary>
		/// Handles the FrozenColCountChanged event of the Model control.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="Syncfusion.Windows.Forms.Grid.GridCountChangedEventArgs"/> instance containing the event data.</param>
		private void Model_FrozenColCountChanged( object sender, GridCountChangedEventArgs e)
		{
			if(_grid == null)
				return;
			ClearBorders();
			UpdateFrozenColumnLine();
			UpdateHiddenColumnLines();
		}

		/// <summary>
		/// Handles the LostFocus event of the _grid control.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
		private void _grid_LostFocus(object sender, EventArgs e)
		{
			// IsVisible returns 1 while the tip is shown.
			if(_indicatorTip.IsVisible() == 1)
				_indicatorTip.Hide();
		}

		/// <summary>
		/// Handles the MouseMove event of the _grid control.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="System.Windows.Forms.MouseEventArgs"/> instance containing the event data.</param>
		private void _grid_MouseMove(object sender, MouseEventArgs e)
		{
			ShowTip(e);
		}

		/// <summary>
		/// Handles the Tick event of the _hideCheckTimer control.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
		private void _hideCheckTimer_Tick(object sender, EventArgs e)
		{
			// MouseMove does not fire once the cursor leaves the grid, so this polling hides a tip
			// that would otherwise stay open.
			Point p = _grid.PointToClient(Cursor.Position);
			if(!_grid.ClientRectangle.Contains(p))
				if(_indicatorTip.IsVisible() == 1)
					_indicatorTip.Hide();
		}

		#endregion
		#region Helper Methods

		/// <summary>
		/// Clears the borders.
		/// </summary>
		private void ClearBorders()
		{
			if(_grid == null)
				return;
			// Resets the right border of every column, row header included, so later updates draw
			// on a clean slate after columns move or are hidden.
			for(int i = 0; i < _grid.Model.ColCount+1; i++)
				_grid.Model.ColStyles[i].Borders.Right = new GridBorder(GridBorderStyle.None, Color.FromKnownColor(KnownColor.Control),GridBorderWeight.Medium);
			_grid.BaseStylesMap["Row Header"].StyleInfo.Borders.Right = new GridBorder(GridBorderStyle.None, Color.FromKnownColor(KnownColor.Control),GridBorderWeight.Medium);
			_grid.BaseStylesMap["Standard"].StyleInfo.Borders.Right = new GridBorder(GridBorderStyle.None, Color.FromKnownColor(KnownColor.Control),GridBorderWeight.Medium);
			// The tip is rechecked at the current cursor position because the markers under it may
			// have just moved.
			CheckTip();
			_grid.Refresh();
		}

		/// <summary>
		/// Updates the hidden column lines.
		/// </summary>
		private void UpdateHiddenColumnLines()
		{
			if(!_displayHiddenColumnIndicator)
				return;
			if(_grid == null)
				return;
			// The range covers index 0 through ColCount, so index 0 is the row header and data
			// columns start at 1; for example ColCount 5 gives an array of 6 flags.
			bool[]  hiddenColumns = _grid.Model.Cols.Hidden.GetRange(0, _grid.Model.ColCount+1);

			int i;
			for(i = 0; i < hiddenColumns.Length; i++)
			{
				if(hiddenColumns[i])
				{
					if(!_gridUtility.IsInCollection(i, _controlColumns))
					{
						// Walks left to the nearest visible column so the dashed line is drawn on
						// the right edge of the column just before the hidden run; every hidden
						// column in a run marks the same column.
						int j = i-1;
						while(j >= 0 && hiddenColumns[j])
							j--;
						if(j < 0)
							continue;
						_grid.Model.ColStyles[j].Borders.Right = new GridBorder(GridBorderStyle.Dash, _hiddenColor, GridBorderWeight.Thick);
						// Column 1 and the row header also get the border through the base styles,
						// so the marker shows even when the column style alone is not used for
						// drawing.
						if(j == 1)
							_grid.BaseStylesMap["Standard"].StyleInfo.Borders.Right = new GridBorder(GridBorderStyle.Dash, _hiddenColor, GridBorderWeight.Thick);
						if(j == 0)
							_grid.BaseStylesMap["Row Header"].StyleInfo.Borders.Right = new GridBorder(GridBorderStyle.Dash, _hiddenColor, GridBorderWeight.Thick);
		
					}
				}
			}
			CheckTip();
			_grid.Refresh();
		}

		/// <summary>
		/// Updates the frozen column line.
		/// </summary>
		private void UpdateFrozenColumnLine()
		{
			if(!_displayLockColumnIndicator)
				return;
			if(_grid == null)
				return;
			if(_grid.Model.Cols.FrozenCount > 0)
			{
				int i = _grid.Model.Cols.FrozenCount;
				
				// Starts at FrozenCount, the last frozen column, and steps left past hidden
				// columns so the line sits on the last frozen column that is visible.
				while(i != 0 && _grid.GetColHidden(i))
					i--;
				
				// When every frozen column is hidden the walk reaches 0 and no frozen line is
				// drawn.
				if(i > 0)
					_grid.Model.ColStyles[i].Borders.Right = new GridBorder(GridBorderStyle.DashDotDot, _frozenColor, GridBorderWeight.Thick);
			}
			_grid.Refresh();
		}

		/// <summary>
		/// Checks the tip.
		/// </summary>
		private void CheckTip()
		{
			Point p = _grid.PointToClient(Cursor.Position);
			MouseEventArgs e = new MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0);
			ShowTip(e);
		}

		/// <summary>
		/// Shows the tip.
		/// </summary>
		/// <param name="e">The <see cref="System.Windows.Forms.MouseEventArgs"/> instance containing the event data.</param>
		private void ShowTip(MouseEventArgs e)
		{
			if(_grid == null)
				return;
			if(!_displayTip)
				return;
			int row;
			int col;
			_grid.PointToRowCol(new Point(e.X,e.Y), out row, out col);
			Point p = _grid.PointToScreen(new Point(e.X,e.Y));
			bool foundSpot = false;
			bool[]  hiddenColumns = _grid.Model.Cols.Hidden.GetRange(0, _grid.Model.ColCount+1);
			Hashtable pairs = new Hashtable();

			try
			{
				int i;

				ArrayList list = new ArrayList(hiddenColumns);
				if(!list.Contains(true))
					return;

				for(i = 0; i < hiddenColumns.Length; i++)
				{
					if(hiddenColumns[i])
					{
						// Each run of hidden columns is stored as the visible column before it and
						// the first index after it; for example hidden columns 3 and 4 give the
						// pair 2 to 5.
						int startHiddenRange = i-1;
						while(i < hiddenColumns.Length && hiddenColumns[i])
							i++;
						// When the run reaches the last column, the end equals
						// hiddenColumns.Length, which is one past the last real column.
						int endHiddenRange = i;
						pairs.Add(startHiddenRange, endHiddenRange);
					}
				}

				foreach(int key in pairs.Keys)
				{
					int end = (int) pairs[key];
					// The tip is only considered when the cursor is over one of the two columns
					// bordering a hidden run.
					if(col == key || col == end)
					{
						Rectangle r1 = _grid.GetCellRenderer(0, key).GetCellClientRectangle(0, key,_grid.Model.ColStyles[key],true);
						// The hover zone is a 10 pixel wide strip centred on the right edge of the
						// column before the run, running the full height of the grid.
						Rectangle r2 = new Rectangle(r1.Right-5,0,10,_grid.Height);

						string detailMessage = @"» Hidden Columns:«" + '\n';
						bool show = false;
						// Only the columns strictly inside the pair are listed; control columns
						// and columns with an empty header text are skipped, and if none remain no
						// tip is shown.
						for(int j = key+1; j < end; j++)
						{
							if(!_gridUtility.IsInCollection(j, _controlColumns))
							{
								string val = _grid.Model[0, j].Text;
								if(val.Length != 0)
								{
									detailMessage += val + '\n';
									show = true;
								}
							}
						}
						_indicatorTip.BalloonType = BALLOON_TYPE.BALLOON_TYPE_0;
						if(r2.Contains(new Point(e.X, e.Y)))
						{
							if(show)
							{
								// Drops the trailing newline left after the last column name.
								detailMessage = detailMessage.Substring(0, detailMessage.Length - '\n'.ToString().Length);
								_indicatorTip.SetTip(detailMessage);
								// Show is only called while the tip is not yet visible, so moving
								// the mouse inside the strip updates the text without reopening
								// the tip.
								if(_indicatorTip.IsVisible() == 0)
									_indicatorTip.Show(p.X+10, p.Y+10, 500, 0 , 0);
								foundSpot = true;
							}
						}
					}
				}
			}
			finally
			{
				// Any path that does not find a matching strip, including the early return when
				// nothing is hidden, hides the tip in this block.
				if(!foundSpot)
					_indicatorTip.Hide();
			}
		}

		/// <summary>
		/// Adds the event handlers.
		/// </summary>
		private void AddEventHandlers()
		{
			_hideCheckTimer		= new Timer();
			_hideCheckTimer.Tick += new EventHandler(_hideCheckTimer_Tick);
			// Polls every 100 milliseconds.
			_hideCheckTimer.Interval = 100;
			_hideCheckTimer.Start();
			_grid.LostFocus += new EventHandler(_grid_LostFocus);
			_grid.MouseMove += new MouseEventHandler(_grid_MouseMove);
			_grid.Model.ColsHidden += new GridRowColHiddenEventHandler(Model_ColsHidden);
			_grid.Model.ColsMoved += new GridRangeMovedEventHandler(Model_ColsMoved);
			_grid.Model.FrozenColCountChanged +=new GridCountChangedEventHandler(Model_FrozenColCountChanged);
		}

		#endregion
		#region Dispose

		/// <summary>
		/// Releases unmanaged and - optionally - managed resources
		/// </summary>
		/// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
		protected override void Dispose( bool disposing )
		{
			// Cleanup managed resources
			if(disposing)
			{
				if(_hideCheckTimer != null)
				{
					_hideCheckTimer.Stop();
					_hideCheckTimer.Dispose();
				}
			}
		}
		#endregion
	}
}
