using System;
using System.Data;
using System.Collections;
using System.Globalization;
using Sage.Diagnostics;


namespace Sage.Data.AOF 
{ 
    /// <summary>
    /// This class encapsulates the list of registered RowChanged or RowChanging handlers.
    /// </summary>
    public sealed class RowChangeHandler
    {
        private ArrayList _list = null;
        
        public RowChangeHandler(ArrayList theList)
        {
            _list = theList;
        }

        /// <summary>
        /// This function retrieves a handler list.
        /// </summary>
        /// <returns> Returns the list of delegates to be invoked.</returns>
        public ArrayList GetHandlers() 
        {
            return _list;
        }

        /// <summary>
        ///  Use this event to add or remove the DataRowChangeHandler events.
        /// </summary>
        public event DataRowChangeEventHandler RowChangingOrChanged 
        {
            add { _list.Add(value); }

            remove { _list.Remove(value); }
        }
    }

    /// <summary>
    /// This class encapsulates the list of registered ColumnChanged or ColumnChanging handlers.
    /// </summary>
    public sealed class ColumnChangeHandler
    {
        private ArrayList _list = null;

        public ColumnChangeHandler(ArrayList theList)
        {
            _list = theList;
        }

        /// <summary>
        ///  Use this event to add or remove the DataColumnChangeHandler events.
        /// </summary>
        public event DataColumnChangeEventHandler ColumnChangingOrChanged 
        {
            add { _list.Add(value); }

            remove { _list.Remove(value); }
        }
    }

    /// <summary>
    /// This class provides an easy way to hook up multiple handlers to a DataTable
    /// via the DataTable.RowChanged, DataTable.RowChanging, DataTable.ColumnChanged,
    /// or DataTable.ColumnChanging events.  Typically a data redirector will keep an instance
    /// of this class per DataTable.
    /// </summary>
    public sealed class DataTableEventController
    {
        private readonly DataTable _table;
        private bool _makeColumnErrorsExceptions;
        private bool _makeRowErrorsExceptions;
        private RowChangeHandler _rowChangingHandlers = null;
        private RowChangeHandler _rowChangedHandlers = null;
        private Hashtable       _registeredChangingHandlers = new Hashtable();  
        private Hashtable       _registeredChangedHandlers = new Hashtable();  

        public DataTableEventController(DataTable table)
        {
            ArgumentValidator.ValidateNonNullReference(table, "table", 
                                               GetType().Name);
            _table = table;

            _table.ColumnChanging += new DataColumnChangeEventHandler(OnColumnChanging);
            _table.ColumnChanged  += new DataColumnChangeEventHandler(OnColumnChanged);
        
            _table.RowChanged  += new DataRowChangeEventHandler(OnRowChanged);
            _table.RowChanging += new DataRowChangeEventHandler(OnRowChanging);
            _table.RowDeleting += new DataRowChangeEventHandler(OnRowChanging);
            _table.RowDeleted  += new DataRowChangeEventHandler(OnRowChanged);

        }

        /// <summary>
        /// This property gets the current setting whether to
        /// make column errors exceptions and throw them if set to true.
        /// </summary>
        public bool MakeColumnErrorsExceptions
        {
            get{return(_makeColumnErrorsExceptions);}
            set{_makeColumnErrorsExceptions = value;}
        }

		/// <summary>
		/// This property gets the current setting whether to
		/// make row errors exceptions and throw them if set to true.
		/// </summary>
		public bool MakeRowErrorsExceptions
		{
			get{return(_makeRowErrorsExceptions);}
			set{_makeRowErrorsExceptions = value;}
		}

        /// <summary> 
        /// This function retrieves the column changing hanlders for the given column name. If no current
        /// handlers are registered a new ColumnChanging handler structure is returned.
        /// </summary>
        /// <param name="columnName">The name of the column to get handlers for.</param>
        /// <returns>A ColumnChangeHandler structure.</returns>
        public ColumnChangeHandler ColumnChangingHandlers(string columnName)
        {
            ValidateColumn(columnName);
            columnName = _table.Columns[columnName].ColumnName;

            ColumnChangeHandler columnChangingHandlers = null;
            if (_registeredChangingHandlers.Contains(columnName))
            {
                columnChangingHandlers =
                    new ColumnChangeHandler((ArrayList)_registeredChangingHandlers[columnName]);
            } 
            else
            {
                // we need to create a whole new set
                ArrayList handlerList = new ArrayList();
                _registeredChangingHandlers.Add(columnName, handlerList);
                columnChangingHandlers = new ColumnChangeHandler(handlerList);
            }
         return columnChangingHandlers;           
        }

        /// <summary>
        /// This function retrieves the column changed handlers for the given column name.
        /// If no current handlers are registered a new ColumnChanged handler structure is returned.
        /// </summary>
        /// <param name="columnName">The name of the column to get handlers for.</param>
        /// <returns>A ColumnChangeHandler structure.</returns>
        public ColumnChangeHandler ColumnChangedHandlers(string columnName)
        {
            ValidateColumn(columnName);
            columnName = _table.Columns[columnName].ColumnName;

            ColumnChangeHandler columnChangedHandlers = null;

            if (_registeredChangedHandlers.Contains(columnName))
            {
                columnChangedHandlers =
                    new ColumnChangeHandler((ArrayList)_registeredChangedHandlers[columnName]);
            } 
            else
            {
                // we need to create a whole new set
                ArrayList handlerList = new ArrayList();
                _registeredChangedHandlers.Add(columnName, handlerList);
                columnChangedHandlers = new ColumnChangeHandler(handlerList);
            }

            return columnChangedHandlers;
        }

        // returns RowChangeHandler
        public RowChangeHandler RowChangedHandler()
        {
            if (_rowChangedHandlers == null)
            {
                // Create the handler list on first use; the same RowChangedHandler is returned
                // on later calls.

                ArrayList list = new ArrayList();
                _rowChangedHandlers = new RowChangeHandler(list);
            }
            return _rowChangedHandlers;
        }

        // returns RowChangeHandler
        public RowChangeHandler RowChangingHandler()
        {
            if (_rowChangingHandlers == null)
            {
                // Create the handler list on first use; the same RowChangingHandler is returned
                // on later calls.
                ArrayList list = new ArrayList();
                _rowChangingHandlers = new RowChangeHandler(list);
            }

            return _rowChangingHandlers;
        }

        /// <summary>
        /// This function is the delegate for the column changing event.
        /// </summary>
        /// <param name="sender">Object initiating the event.</param>
        /// <param name="args">The affected arguments to the event.</param>
        private void OnColumnChanging(object sender, DataColumnChangeEventArgs args)
        {
            InvokeHandlers(_registeredChangingHandlers, sender, args);
        }

        /// <summary>
        /// This function is the delegate for the column changed event.
        /// </summary>
        /// <param name="sender">Object initiating the event.</param>
        /// <param name="args">The affected arguments to the event.</param>
        private void OnColumnChanged(object sender, DataColumnChangeEventArgs args)
        {
            InvokeHandlers(_registeredChangedHandlers, sender, args);
        }

        /// <summary>
        /// This function is the delegate for the row changed and row deleted events.
        /// </summary>
        /// <param name="sender">Object initiating the event.</param>
        /// <param name="e">The affected arguments to the event.</param>
        private void OnRowChanged(object sender, DataRowChangeEventArgs e)
        {
            InvokeHandlers(_rowChangedHandlers, sender, e);
        }

        /// <summary>
        /// This function is the delegate for the row changing and row deleting events.
        /// </summary>
        /// <param name="sender">Object initiating the event.</param>
        /// <param name="e">The affected arguments to the event.</param>
        private void OnRowChanging(object sender, DataRowChangeEventArgs e)
        {
            InvokeHandlers(_rowChangingHandlers, sender, e);
        }

        /// <summary>
        /// This function is for the row handlers that need to catch a row event such as RowChanging or RowChanged or 
        /// row deleted of deleting.
        /// </summary>
        /// <param name="handlerSet">row handler list of delegates to be invoked.</param>
        /// <param name="sender">The object invoking the event.</param>
        /// <param name="args">The row change event arguments to be sent to the delegate.</param>
        /// <exception path="ROW_COLUMN_EXCEPTION">A potential row column exception could be thrown.</exception> 
        private void InvokeHandlers(RowChangeHandler handlerSet, object sender, DataRowChangeEventArgs args)
        {
            if (handlerSet != null)
            {
                ArrayList handlers = handlerSet.GetHandlers();

                object[] theArgs = new object[] { sender, args };
                foreach (DataRowChangeEventHandler handler in handlers)
                {
                    handler.DynamicInvoke(theArgs);
                    if (args.Row.HasErrors)
                    {
                        RowColumnException exception = null;
                        if (MakeRowErrorsExceptions)
                        {
                            exception = new RowColumnException(args.Row, args.Action);
                        }
                         
                        if (exception != null)
                        {
                            throw exception;
                        }
                    }
                }
            }
        }
		
        /// <summary>
        /// This function is the mechanism to handle the column events.
        /// </summary>
        /// <param name="handlers">The hashtable to use to determine the column event handlers.</param>
        /// <param name="sender">The object that is beign handled.</param>
        /// <param name="args">The column changing event arguments for the column.</param>
        /// <exception path="ROW_COLUMN_EXCEPTION">A potential row column exception could be thrown.</exception> 
        private void InvokeHandlers(Hashtable handlers, object sender, DataColumnChangeEventArgs args)
        {
            if (handlers.Contains(args.Column.ColumnName))
            {
                object[] theArgs = new object[] { sender, args };
                ArrayList handlerList = (ArrayList) handlers[args.Column.ColumnName];
                foreach (DataColumnChangeEventHandler handler in handlerList)
                {
                    handler.DynamicInvoke(theArgs);
                    if (args.Row.HasErrors)
                    { 
                        RowColumnException exception = null;
                        if (MakeColumnErrorsExceptions)
                        {
                            exception = new RowColumnException(args.Row, DataRowAction.Nothing);
                        }

                        if (exception != null)
                        {
                            throw exception;
                        }
                    }
                }
            }
		}

        /// <summary>
        /// This function validates the column exists on the table.
        /// </summary>
        /// <param name="columnName">Name of the column to validate.</param>
        /// <exception path="ARGUMENT_EXCEPTION">An invalid column name was provided.</exception> 
        private void ValidateColumn (string columnName) 
        {
            ArgumentValidator.ValidateNonEmptyString(columnName, "columnName", 
                                         "DataTableEventManager");

            if (!_table.Columns.Contains(columnName))
            {
                string message = string.Format(CultureInfo.CurrentCulture,
                    StringTable.GetString("InvalidColumnErrorFormat"), columnName);
                EventLogger.WriteMessage(this.GetType().Name, message,  Diagnostics.MessageType.Error);

                throw new System.ArgumentException(message, "columnName");
            }
        }
    }
}
