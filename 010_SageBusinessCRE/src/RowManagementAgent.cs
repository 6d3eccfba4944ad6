/*
 * On activation, loads default column values for a source table from the sp_getDefaultValues
 * procedure into a working-set DataTable, then enforces a row deletion policy on that table. The
 * string properties hold working-set keys, not values: the data set, table, event controller and
 * deletion message are all fetched by those names. Deletion checks run either through a
 * DataTableEventController found in the working set, where rows only get a RowError, or through
 * handlers attached to the table itself, which also throw a RowColumnException. OnActivate sets
 * _throwException to choose between these two modes before any handler can run.
 */
using System;
using System.ComponentModel;
using System.Data;

using Sage.AOF;
using Sage.Data.AOF;
using Sage.Data.CRE;

namespace Sage.Business.CRE
{
    /// <summary>
    ///  This agent assigns default values to the columns of a specified table and manages row deletion
    /// </summary>
    [Description("Manages the deletion of rows based on the specified criteria."), Category("Business")]
    public class RowManagementAgent : Agent
    {
        #region properties
        /// <summary>
        /// Starts as AllowAll, so no deletion is blocked until this is set.
        /// </summary>
        [Description("Tells the agent how to deal with row deletion requests on this dataTable"), Category("Agent Properties")]
        public RowDeletionManagement ManageRowDeletion
        {
            get { return _deletionManagement; }
            set { _deletionManagement = value; }
        }
        
        [Description("The workingset name of the data table event contoller object"), Category("Agent Properties")]
        public string DataTableEventController
        {
            get { return _dataTableEventControllerName; }
            set { _dataTableEventControllerName = value; }
        }

        [Description("The working set name dataset that contains the table that to watch"), Category("Agent Properties")]
        public string DataSet
        {
            get { return _wsDataSet; }
            set { _wsDataSet = value; }
        }

        [Description("The table whose values need to be defaulted"), Category("Agent Properties")]
        public string TableName
        {
            get { return _wsTable; }
            set { _wsTable = value; }        
        }

        [Description("The table whose values need to be defaulted"), Category("Agent Properties")]
        public string SourceTableName
        {
            get { return _wsSourceTable; }
            set { _wsSourceTable = value; }        
        }

        /// <summary>
        /// Key of a working-set value whose text replaces the default deletion message when
        /// present.
        /// </summary>
        [Description("The working set error string for the row deletion exception"), Category("Agent Properties")]
        public string DeletionExceptionString
        {
            get { return _wsExceptionErrorString; }
            set { _wsExceptionErrorString = value; }        
        }

        #endregion properties

        protected override void OnActivate()
        {
            DataTable table = null;

            // The data set key is tried first. A table stored directly under TableName is used
            // only when nothing is stored under the DataSet key.
            if(workingSet.Contains(DataSet))
            {
                DataSet ds = (DataSet)workingSet.GetValue(DataSet);
                // Tables[TableName] returns null for an unknown name, which leads to the Table Not
                // Found error below.
                table = ds.Tables[TableName];
            }
            else if (workingSet.Contains(TableName))
            {
                table = (DataTable)workingSet.GetValue(TableName);
            }

            // We couldn't find it either way
            if(null == table)
            {
                throw new DataException("Table Not Found");
            }

            DataAccessor da = new DataAccessor(DataConnection);

            // The procedure's parameter is read from the working set, so the name is added just
            // for this call and removed afterwards.
            workingSet.AddValue("@TableName", SourceTableName);

            DataTable defaultDescriptors = da.GetDataTable(DataAccessor.RawCommandsGroup, "Call sp_getDefaultValues [!string:@TableName]", workingSet);

            workingSet.RemoveValue("@TableName");

            // Exactly one row is required, because that row holds one default per column, matched
            // by column name.
            if(1 != defaultDescriptors.Rows.Count)
            {
                throw new DataException("Wrong number of rows returned from default record values query");
            }

            DataRow defaultRow = defaultDescriptors.Rows[0];
        
            // Result columns missing from the table are ignored. Table columns without a matching
            // result column keep their existing DefaultValue.
            foreach(DataColumn defaultColumn in defaultDescriptors.Columns)
            {
                if(table.Columns.Contains(defaultColumn.ColumnName))
                {
                    table.Columns[defaultColumn.ColumnName].DefaultValue = defaultRow[defaultColumn];
                }
            }



            if(workingSet.Contains(_dataTableEventControllerName))
            {
                #region use WorkingSet to acquire DataTableEventController
                // The event controller reports the deletion errors itself, so the
                // handler only sets the row error and does not throw.

                _throwException = false;
                DataTableEventController ec  = (DataTableEventController)workingSet.GetValue(_dataTableEventControllerName);

                // table_RowChanging is attached to the controller's RowChangingOrChanged event and
                // reacts only to Delete actions.
                ec.RowChangingHandler().RowChangingOrChanged += new DataRowChangeEventHandler(table_RowChanging);
                #endregion

            }
            else
            {

                // Otherwise, just hook the events directly

                _throwException = true;
                // Both table events go to handlers that apply the same deletion rules.
                table.RowDeleting += new DataRowChangeEventHandler(table_RowDeleting);
                table.RowChanging += new DataRowChangeEventHandler(table_RowChanging);
            }


        }

        /// <summary>
        /// AllowAll and any unlisted value let the delete go ahead. AllowNew blocks rows not in the
        /// Added state, such as a loaded (Unchanged) or edited (Modified) row. AllowNone blocks
        /// every row.
        /// </summary>
        private void table_RowChanging(object sender, DataRowChangeEventArgs e)
        {
            if (e.Action == DataRowAction.Delete)
            {
                switch (_deletionManagement)
                {
                    case RowDeletionManagement.AllowAll:
                        break;
                    case RowDeletionManagement.AllowNew:
                        if ((e.Row.RowState != DataRowState.Added))
                        {
                            e.Row.RowError = DEFAULT_CANNOT_DELETE_MESSAGE;
                            // A working set message replaces the default one
                            if (workingSet.Contains(DeletionExceptionString))
                            {
                                e.Row.RowError = workingSet.GetValue(DeletionExceptionString).ToString();
                            }

                            if (_throwException)
                            {
                                throw new RowColumnException(e.Row, e.Action);
                            }
                        }
                        break;
                    case RowDeletionManagement.AllowNone:
                        // AllowNone uses its own fixed text rather than
                        // DEFAULT_CANNOT_DELETE_MESSAGE.
                        e.Row.RowError = "Rows in this table may not be deleted at this time.";

                        // A working set message replaces the default one
                        if (workingSet.Contains(DeletionExceptionString))
                        {
                            e.Row.RowError = workingSet.GetValue(DeletionExceptionString).ToString();
                        }

                        if (_throwException)
                        {
                            throw new RowColumnException(e.Row, e.Action);
                        }
                        break;
                    default:
                        break;

                }
            }
        }

        /// <summary>
        /// Applies the same rules as table_RowChanging. It is attached only in direct mode, where
        /// _throwException is true.
        /// </summary>
        private void table_RowDeleting(object sender, DataRowChangeEventArgs e)
        {
            if (e.Action == DataRowAction.Delete)
            {
                switch (_deletionManagement)
                {
                    case RowDeletionManagement.AllowAll:
                        break;
                    case RowDeletionManagement.AllowNew:
                        if ((e.Row.RowState != DataRowState.Added))
                        {
                            e.Row.RowError = DEFAULT_CANNOT_DELETE_MESSAGE;

                            if (workingSet.Contains(DeletionExceptionString))
                            {
                                e.Row.RowError = workingSet.GetValue(DeletionExceptionString).ToString();
                            }

                            if (_throwException)
                            {
                                // The exception propagates out of the Delete call before the row
                                // is marked deleted.
                                throw new RowColumnException(e.Row, e.Action);
                            }
                        }
                        break;
                    case RowDeletionManagement.AllowNone:
                        e.Row.RowError = "Rows in this table may not be deleted at this time.";

                        if (workingSet.Contains(DeletionExceptionString))
                        {
                            e.Row.RowError = workingSet.GetValue(DeletionExceptionString).ToString();
                        }

                        if (_throwException)
                        {
                            throw new RowColumnException(e.Row, e.Action);
                        }
                        break;
                    default:
                        break;

                }
            }
        }

        /// <summary>
        /// Get the appropriate iConnectionInfo for the scope in effect.
        /// </summary>
        protected IConnectionInfo DataConnection
        {
            get
            {
                // if CurrentConnectionInfo.GetAccountingInfo is not initialized, try SystemInfo
                IConnectionInfo ci = CurrentConnectionInfo.GetAccountingInfo();

                if (null == ci)
                {
                    ci = CurrentConnectionInfo.GetSystemInfo();
                }

                return ci;
            }
        }

        #region private/protected members
        private const string DEFAULT_CANNOT_DELETE_MESSAGE = "This record has been previously saved.  If you would like to delete it, please do so from within the application.";

        /// <summary>
        /// These defaults are working-set key names, not the names of actual tables or data sets.
        /// </summary>
        private string _wsDataSet = "DataSetName";
        private string _wsTable = "Table";
        private string _wsSourceTable = "SourceTable";
        /// <summary>
        /// Set in OnActivate: false when the event controller is used, true when the table events
        /// are hooked directly.
        /// </summary>
        private bool _throwException = false;

        private RowDeletionManagement _deletionManagement = RowDeletionManagement.AllowAll;
        private string _dataTableEventControllerName = "DataTableEventController";
        private string _wsExceptionErrorString = "DeletionErrorString";
        #endregion private/protected members

        /// <summary>
        ///  This enumeration describes how row deletions will be handled.
        /// </summary>
        public enum RowDeletionManagement
        {
            /// <summary>
            /// No rows may be deleted
            /// </summary>
            [Description("No rows may be deleted")]
            AllowNone = 0,

            /// <summary>
            /// All rows may be deleted
            /// </summary>
            [Description("All rows may be deleted")]
            AllowAll  = 1,

            /// <summary>
            /// Only new rows may be deleted
            /// </summary>
            [Description("Only new rows may be deleted")]
            AllowNew  = 2
        };
    }

}
