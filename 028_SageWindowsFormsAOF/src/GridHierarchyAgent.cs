/*
 * Shows the tables of a DataSet as nested levels in a data-bound grid, and rebuilds the grid when
 * rows change. OnActivate reads the DataSet and the grid from the working set by name, builds the
 * levels in InitializeGrid and subscribes to each table's column, row and delete events. When
 * UpdateOnKeyChanges is true, those handlers record the changed row in _theRow and post a
 * ReinitializeGrid message with that row as the argument. ReinitializeGrid rebuilds only if the
 * argument is still the recorded row or is the grid itself. Table i is paired with Layouts[i] and,
 * for i above zero, with Relations[i-1].
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Data;
using System.Text;
using System.Windows.Forms;

using Syncfusion.Windows.Forms.Grid;

using Sage.AOF;
using Sage.Messaging;

namespace Sage.Windows.Forms.AOF
{
    [AgentTip("Make sure you have specified your GridBoundColumns before calling this agent, otherwise your column names will be blank!\r\nTo learn more about DataSet Relations, check out http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpref/html/frlrfsystemdatadatasetclassrelationstopic.asp. \r\n  To learn more about LayoutColumns, check out ms-help://MS.VSCC/Syncfusion.Essential_Suite/Syncfusion.EssentialSuiteClassRefWindows/Syncfusion.EssentialGridWindows/Syncfusion.EssentialGridWindows/Syncfusion.Grid.Windows~Syncfusion.Windows.Forms.Grid.GridHierarchyLevel~LayoutColumns.html.")]
	[Description("Modifies the grid in 'Grid' to display as a hierarchy of data. To use this, set your data up like this:\r\n1) In a dataset.\r\n2)First table is parent, first relation is parent/child.\r\n3)Second table is child to top parent, second relation is child/grandchild\r\n4) etc.  This protocol of tables and relationships will be assumed by this agent.\r\nTables[0] = parent, Tables[1] = child, etc.  Layouts[0] = parent layout, Layouts[1] = child layout, etc.  Relations[0] = parent/child relation, Relations[2] = child/grandchild relation, etc."),
        Category("Grid")]
    [AgentTargets("ReinitializeGrid", WorkingSetScope.Local)]	
	public class GridHierarchyAgent : Agent
	{
		/// <summary>
		/// One entry per hierarchy level, each an ArrayList of column-name strings; entry i lays
		/// out table i, so OnActivate refuses an empty list.
		/// </summary>
		private ArrayList _layouts = new ArrayList();
		private string _gridName = "Grid";
		private GridDataBoundGrid _grid = null;
		private string _hierarchicalDataName = "HierarchicalData";
		/// <summary>
		/// Row whose change is waiting for a rebuild; ReinitializeGrid compares the message
		/// argument against it by reference and resets it to null afterwards.
		/// </summary>
		private DataRow _theRow = null;
		/// <summary>
		/// Set when an edit touches a relation key column, so that the next RowChanged for the same
		/// row posts the rebuild; while it is set, further column changes are not rechecked.
		/// </summary>
		private bool _blowOut = false;
		private bool _updateOnKeyChanges = false;
		private DataSet _theDataSet = null;
		#region Agent Events
		protected override void OnActivate()
		{
			try
			{
				if (_layouts.Count == 0)
					throw new ArgumentException(StringTable.GetString("ImproperConfigurationForHierarchyAgent"));
				// Either cast throws if the named value is missing or of another type; the catch
				// below turns that into the agent's configuration error.
				_theDataSet = (DataSet)this.workingSet.GetValue(_hierarchicalDataName);
				_grid = (GridDataBoundGrid)this.workingSet.GetValue(_gridName);
				InitializeGrid();
				// Handlers are attached only after the first build, so nothing posts rebuilds
				// while InitializeGrid binds the data.
				foreach(DataTable dataTable in _theDataSet.Tables)
				{
					dataTable.ColumnChanged+=new DataColumnChangeEventHandler(t_ColumnChanged);
					dataTable.RowChanged+=new DataRowChangeEventHandler(t_RowChanged);
                    dataTable.RowDeleted += new DataRowChangeEventHandler(t_RowDeleted);
				}
			}
			catch(Exception ex)
			{
				// The layout check above is caught here too, so every activation failure surfaces
				// as this ArgumentException carrying the inner message.
				throw new ArgumentException(string.Format("GridHierarchyAgent: Working set failed to meet the requirements of the GridHierarchyAgent.  Error: {0}", ex.Message));
			}
		}

        [CategoryAttribute("Agent Properties"),
        Description("Set this to true if you want the hierarchy agent to refresh the grid when key data changes.")]
		public bool UpdateOnKeyChanges
		{
			get 
            { 
                return this._updateOnKeyChanges; 
            }
			set 
            { 
                this._updateOnKeyChanges = value; 
            }
		}

        [CategoryAttribute("Agent Properties"),
        Description("The name of the grid that will be found in the workingset")]
		public string Grid
		{
			get{return this._gridName;}
			set{this._gridName = value;}
		}
		
		[Description("Workingset name of the hierarchical data"),
		CategoryAttribute("Agent Properties")]
		public string HierarchicalData
		{
			get{return this._hierarchicalDataName;}
			set{this._hierarchicalDataName = value;}
		}
		
		public ArrayList Layouts
		{
			get{return this._layouts;}
			set{this._layouts = value;}
		}

		private void t_ColumnChanged(object sender, DataColumnChangeEventArgs e)
		{
			// With UpdateOnKeyChanges off, none of the three data handlers does anything.
			if(_updateOnKeyChanges == false)
				return;
			if(_blowOut)
				return;
			// A change counts when the edited column is one of a relation's parent columns in its
			// parent table, or one of its child columns in its child table; the first match ends
			// the search and remembers the row.
			foreach(DataRelation dataRelation in e.Row.Table.DataSet.Relations)
			{
				_blowOut = CheckRelation(dataRelation.ParentTable, dataRelation.ParentColumns, e.Row.Table, e.Column);
				if(_blowOut == false)
					_blowOut = CheckRelation(dataRelation.ChildTable, dataRelation.ChildColumns, e.Row.Table, e.Column);
				if(_blowOut)
				{
					_theRow = e.Row;
					break;
				}
			}
		}
		
		private void t_RowChanged(object sender, DataRowChangeEventArgs e)
		{
			if(_updateOnKeyChanges == false)
				return;
			// A pending key edit is flushed when its row's RowChanged arrives; otherwise only a
			// committed or newly added row triggers a rebuild, and other actions such as Change
			// are ignored.
			if(e.Row == _theRow && _blowOut)
			{
				_blowOut = false;
				this.workingSet.MessageBoard(WorkingSetScope.Local).PostMessage(new MessageTypeDescriptor("ReinitializeGrid").Xml, _theRow, null);
			}
			else if(e.Action == DataRowAction.Commit)
			{
				_theRow = e.Row;
				this.workingSet.MessageBoard(WorkingSetScope.Local).PostMessage(new MessageTypeDescriptor("ReinitializeGrid").Xml, _theRow, null);
			}
			else if(e.Action == DataRowAction.Add)
			{
				_theRow = e.Row;
				this.workingSet.MessageBoard(WorkingSetScope.Local).PostMessage(new MessageTypeDescriptor("ReinitializeGrid").Xml, _theRow, null);
			}
		}
        private void t_RowDeleted(object sender, DataRowChangeEventArgs e)
        {
            if (_updateOnKeyChanges == false)
                return;
            _theRow = e.Row;
            // Unlike the other handlers, this posts on the Global message board rather than the
            // Local one named in AgentTargets.
            this.workingSet.MessageBoard(WorkingSetScope.Global).PostMessage(new MessageTypeDescriptor("ReinitializeGrid").Xml, _theRow, null);
        }
        #endregion

        #region Agent Commands
        private void ReinitializeGrid(IMessageTypeDescriptorReader reader, object argument)
        {
            // Passing the grid as the argument forces a rebuild; a message whose row has since
            // been replaced in _theRow is ignored.
            if (argument == _theRow || argument == _grid)
            {
                // The grid is hidden while its levels are torn down and rebuilt, then refreshed
                // and shown again.
                _grid.Hide();
                // Drops the relation levels added by the previous InitializeGrid before it adds
                // them again.
                _grid.Binder.ResetHierarchyLevels();
                InitializeGrid();
                _grid.Refresh();
                _grid.Show();
                _theRow = null;
            }
        }
        #endregion

        #region Local Methods
        private void InitializeGrid()
        {
            // With no tables, the method binds nothing.
            if (_theDataSet.Tables.Count > 0)
            {
                GridModelDataBinder binder = _grid.Binder;
                GridHierarchyLevel level = _grid.Binder.RootHierarchyLevel;
                binder.SetDataBinding(_theDataSet, _theDataSet.Tables[0].TableName);
                if (_layouts.Count > 0)
                    level.LayoutColumns((string[])((ArrayList)_layouts[0]).ToArray(typeof(string)));
                // Example: three tables, two relations and two layouts give the root with
                // Layouts[0] and a level for Relations[0] with Layouts[1]; table 2 gets no level
                // because Layouts[2] does not exist.
                for (int dataTableIndex = 1; dataTableIndex < _theDataSet.Tables.Count; dataTableIndex++)
                {
                    if (_theDataSet.Relations.Count > dataTableIndex - 1 && _layouts.Count > dataTableIndex)
                    {
                        string relationName = _theDataSet.Relations[dataTableIndex - 1].RelationName;
                        GridHierarchyLevel hierarchyLevel = binder.AddRelation(relationName);
                        // Child levels are shown without their own column headers.
                        hierarchyLevel.ShowHeaders = false;
                        hierarchyLevel.LayoutColumns((string[])((ArrayList)_layouts[dataTableIndex]).ToArray(typeof(string)));
                    }
                }
                _grid.DataSource = _theDataSet;
            }
        }
        #endregion

        #region Class Methods
        /// <summary>
        /// Returns true if column and table with match
        /// </summary>
        /// <param name="table">This is the table that might contain the column to check for</param>
        /// <param name="columns">These are the columns of the table to check for</param>
        /// <param name="testTable">This is the test table</param>
        /// <param name="testColumn">This is the test column</param>
        private static bool CheckRelation(DataTable table, DataColumn[] columns, DataTable testTable, DataColumn testColumn)
        {
            bool result = false;
            // The table and the column are both compared by reference, so only the exact DataTable
            // and DataColumn objects match; an empty column array gives false.
            if (table == testTable)
            {
                foreach (DataColumn col in columns)
                {
                    if (col == testColumn)
                    {
                        result = true;
                        break;
                    }
                }
            }
            return result;
        }
        #endregion
	}
}
