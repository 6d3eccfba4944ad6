using System;
using System.Reflection;
using System.Collections;
using System.ComponentModel;
using System.Runtime.InteropServices;

using System.Data;

using System.Windows.Forms;

using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Styles;
using Sage.AOF;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// GridDynamicStyleSetupAgent - this agent allows you to change styles for a grid depending on
	/// the row value (no style per cell). This does not change the display, but only affects the
	/// style. Therefore, the displayText and value are independant of the style.
	/// Limitations:
	/// - As of now universal bitmaps are not supported. A universal bitmap is one that is made
	///   transparent by setting a transparent color such that the bitmap does not have a
	///   transparency channel in it. At this time we do not support bitmaps which do not have
	///   transparency channels. All bitmaps must be true bitmaps.
	/// - The bitmap you use definately should have a transparent color, otherwise the style of the cell
	///   will have its style overridden.
	/// - GridLines which exist underneath the horizontal bitmaps are covered by the opaque
	///   portion of the horizontal bitmap (of the same color as the horizontal background)
	/// - It has been noticed that when the transparent color is white it does not like
	///   drawing horizontal bitmaps. Therefore, we recommend that you do not use a transparent
	///   color that is white.
	/// </summary>
	[DescriptionAttribute("Allows you to specify different styles for different data types on a row by row basis.  Assumption: all cells within a column are the same data type: (i.e. all integers or all doubles or dates, etc). " +
		"This agent uses the mapping names of the columns to distinguish columns within the style filter.  " +
		"This agent listens for mapping name change events and updates all style filter criteria AUTOMATICALLY.")]
	[CategoryAttribute("Grid")]
	[AgentTip("Remember - your criteria should use the mapping name (or data table column names) " +
		"when specifying column names.  This makes the filters less subject to changes in the display " +
		"name of the column.")]
	public class GridDynamicStyleSetupAgent: Agent
	{
		private GridDataBoundGrid _grid = null;
		private System.Collections.ArrayList _criteria = null;
		private Assembly _compiledAssembly = null;
		private IStyleChooser _styleChooser = null;
		private StylerChooserCompiler _compiler = null;
		private string _gridName = "Grid";
		private ArrayList _distilledStyles = new ArrayList();
		private Hashtable _waterMarks = new Hashtable();
		private string _criteriaID = "StyleCriteria";
		private Timer _cleanWaterMarksTimer = new Timer();
		private bool _recursiveHalter = false;

		[DllImport("gdi32.dll")]
		private static extern bool DeleteObject(IntPtr hObject);

		/// <summary>
		/// Gets the grid and the criteria.
		/// </summary>
		protected override void OnActivate()
		{
			try
			{
				// Watermark images are purged on this 10 ms timer, not in QueryCellInfo, so their
				// GDI handles are freed outside painting.
				_cleanWaterMarksTimer.Interval = 10; // every 10 ms;
				_cleanWaterMarksTimer.Tick +=new EventHandler(_cleanWaterMarksTimer_Tick);
				_cleanWaterMarksTimer.Start();

				// The grid must already be in the working set under the configured name; any
				// failure during activation is rethrown as an ArgumentException carrying only the
				// message.
				_grid = (GridDataBoundGrid)this.workingSet.GetValue(this._gridName);
				EvaluateStyles();
				AddEventHandlers();
			}
			catch (Exception e)
			{
				throw new ArgumentException(string.Format("GridDynamicStyleSetupAgent: {0}", e.Message));
			}
		}

		/// <summary>
		///  This function evaluates all the rows, geting the style name and applying it.
		/// </summary>
		public void EvaluateStyles()
		{
			// The criteria list is reread on every evaluation, so replacing it in the working set
			// takes effect on the next call.
			_criteria = (ArrayList)this.workingSet.GetValue(_criteriaID);
			BuildStyleList();
			CompileCriteria();
			_grid.Refresh();
		}

		/// <summary>
		/// Gets or sets the name of the grid in the working set.
		/// </summary>
		[CategoryAttribute("Agent Properties")]
		[DescriptionAttribute("The name of the grid that will be found in the workingset")]
		public string Grid
		{
			get
			{
				return _gridName;
			}
			set
			{
				_gridName = value;
			}
		}

		/// <summary>
		/// Gets or sets the StyleCriteria.
		/// </summary>
		[CategoryAttribute("Agent Properties")]
		[DescriptionAttribute("The workingset name of the style criteria array list")]
		public string StyleCriteria
		{
			get
			{
				return _criteriaID;
			}
			set
			{
				_criteriaID = value;
			}
		}

		/// <summary>
		/// Builds the style list.
		/// </summary>
		private void BuildStyleList()
		{
			// The distilled style list is kept in the same order as the criteria, since the
			// compiled chooser receives this list together with the criteria.
			_distilledStyles.Clear();
			foreach (StyleFilter filter in _criteria)
			{
				_distilledStyles.Add(filter.Style);
			}
		}

		/// <summary>
		/// Compiles the CSharp Style selector file.
		/// </summary>
		private void CompileCriteria()
		{
			// Recompiled whenever columns move, are inserted or removed, or cell models change,
			// because the generated chooser depends on the grid's current column layout.
			_compiler = new StylerChooserCompiler(this._criteria, _grid);
			_compiledAssembly = _compiler.Compile();
			_styleChooser = (IStyleChooser)_compiledAssembly.CreateInstance("Sage.Windows.Forms.AOF.StyleChooser");
		}

		/// <summary>
		/// Adds event handlers.
		/// </summary>
		private void AddEventHandlers()
		{
			_grid.Model.QueryCellInfo += new GridQueryCellInfoEventHandler(Model_QueryCellInfo);
			_grid.Model.ColsMoved += new GridRangeMovedEventHandler(Model_ColsMoved);
			_grid.Model.ColsRemoved += new GridRangeRemovedEventHandler(Model_ColsRemoved);
			_grid.Model.ColsInserted += new GridRangeInsertedEventHandler(Model_ColsInserted);
			_grid.Model.CellModelsChanged += new System.ComponentModel.CollectionChangeEventHandler(Model_CellModelsChanged);
			_grid.CurrentCellValidated += new EventHandler(_grid_CurrentCellValidated);
			_grid.CurrentCellAcceptedChanges += new System.ComponentModel.CancelEventHandler(_grid_CurrentCellAcceptedChanges);
		}

		#region EventHandlers

		private void _grid_CurrentCellAcceptedChanges(object sender, System.ComponentModel.CancelEventArgs e)
		{
			_grid.Refresh();
		}

		private void _grid_CurrentCellValidated(object sender, EventArgs e)
		{
			// A checkbox commits its value without a later accept-changes event, so the grid is
			// refreshed here to reapply row styles.
			if (_grid[_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex].CellType == "CheckBox")
				_grid.Refresh();
		}

		private void _cleanWaterMarksTimer_Tick(object sender, System.EventArgs e)
		{
			// Handles are freed only once more than 200 watermarks are cached; every cached image
			// is deleted and the table cleared at once.
			if (_waterMarks.Count > 200) // 4 * 50, 4 seconds * 50 cells to clear - give us a cushion
			{
				foreach (ImageHolder holder in _waterMarks.Values)
				{
					DeleteObject(holder.ImageHandle);
				}
				_waterMarks.Clear();
			}

		}
		private void Model_ColsMoved(object sender, GridRangeMovedEventArgs e)
		{
			CompileCriteria();
		}

		private void Model_ColsRemoved(object sender, GridRangeRemovedEventArgs e)
		{
			CompileCriteria();
		}

		private void Model_ColsInserted(object sender, GridRangeInsertedEventArgs e)
		{
			CompileCriteria();
		}

		private void Model_CellModelsChanged(object sender, CollectionChangeEventArgs e)
		{
			CompileCriteria();
		}

		private void Model_QueryCellInfo(object sender, GridQueryCellInfoEventArgs e)
		{
			// ChooseStyle and reading grid cells can raise QueryCellInfo again; this flag makes
			// those nested calls return at once instead of recursing.
			if (_recursiveHalter == true)
			{
				return;
			}
			// Row 0 is skipped, so the column header row gets no dynamic style.
			if (e.RowIndex > 0)
			{
				_recursiveHalter = true;
				try
				{
					int rowIndex = _grid.Binder.RowIndexToPosition(e.RowIndex);
					int colIndex = _grid.Binder.ColIndexToField(e.ColIndex);

					CurrencyManager manager = (CurrencyManager)_grid.BindingContext[_grid.DataSource, _grid.DataMember];

					DataRow datarow  = null;
					DataColumn datacol = null;
					DataTable dataTable = null;

					// In the case the user is hooking up to a data table directly this call
					// will result in a data table.
					if (_grid.DataSource is DataTable)
						dataTable = (DataTable)_grid.DataSource;
					// In the case the user is hooking up to a data view directly
					// this call will result in a data view.
					else if (_grid.DataSource is DataView)
						dataTable = ((DataView)_grid.DataSource).Table;
					// In the case we are hooking up to the Underlying DataView of a
					// SortableDataView, we need to get to the underlying table
					else if (_grid.DataSource is Sage.AOF.SortableDataView)
						dataTable = ((Sage.AOF.SortableDataView)_grid.DataSource).UnderlyingDataView.Table;
					// datarow and datacol stay null for an unrecognised data source, a position
					// past the table's rows, or a negative position or field, and the chooser
					// still runs with those nulls.
					if (dataTable != null && rowIndex < dataTable.Rows.Count)
					{
						if (rowIndex >= 0)
						{
							datarow = ((DataRowView)manager.List[rowIndex]).Row;
						}
						if (colIndex >= 0)
						{
							datacol = dataTable.Columns[colIndex];
						}
					}

					// The chooser works on a copy, and only its changes are merged back, leaving
					// unchanged style properties as the grid set them.
					GridStyleInfo si = new GridStyleInfo(e.Style);

					_styleChooser.ChooseStyle(this._grid, _compiler.GetHash(), this._distilledStyles, this._waterMarks, e.RowIndex, e.ColIndex, ref si, datarow, datacol, dataTable);
					e.Style.ModifyStyle(si, StyleModifyType.Changes);
				}
				catch (System.Exception )
				{
				}
				// The flag is reset after the try/catch, so an exception can never leave further
				// queries blocked.
				_recursiveHalter = false;
			}
		}
		#endregion

		/// <summary>
		/// Disposes the agent.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Only the timer is stopped and disposed here; cached watermark handles are not
			// deleted on dispose.
			if (disposing == true)
			{
				this._cleanWaterMarksTimer.Stop();
				this._cleanWaterMarksTimer.Dispose();
			}
		}
	}
}
