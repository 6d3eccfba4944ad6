using System;
using System.Data;
using System.Collections;
using System.Globalization;
using System.Threading;

using Sage.Diagnostics;
using Sage.AOF;

namespace Sage.Data.AOF
{

    public class DataAccessor
    {

        /// <summary>
        /// Sentinel meaning "no transaction". A caller that passes -1 as a transaction id gets the
        /// same behavior as a connection-string accessor, both here and in InTransaction.
        /// </summary>
        const int _invalidTransaction = -1;

        readonly string _dbType;
        readonly string _connectionString;

        IDbCommandsFactory _commandFactory;
        IDataAccessProvider _dataAccessProvider = null;

        //
        // used for keeping track of Connection objects (which need to 
        // be released when Reader objects are closed
        //
        Hashtable _readerConnections = null; 

		/// <summary>
		/// Starts as the raw commands group. Constructors that take a group replace it after
		/// validating it.
		/// </summary>
		string _defaultCommandGroup = RawCommandsGroup;
        /// <summary>
        /// Stays -1 unless a transaction-id constructor sets it, and it cannot change after
        /// construction.
        /// </summary>
        readonly int _transactionId = _invalidTransaction;

		private DataAccessor(string dbType)
		{
			// Shared by every public constructor, so the database type is always checked and set
			// first.
			ArgumentValidator.ValidateNonEmptyString(dbType, "dbType", this.GetType().Name);

			this._dbType = dbType;
		}

		public DataAccessor(string dbType, string connectionString)
            : this(dbType)
        {
            ArgumentValidator.ValidateNonEmptyString(connectionString, "connectionString", this.GetType().Name);

            this._connectionString = connectionString;
        }

        public DataAccessor(string dbType, string connectionString, string defaultCommandGroup)
            : this(dbType, connectionString)
        {
            ArgumentValidator.ValidateNonEmptyString(defaultCommandGroup, "defaultCommandGroup", this.GetType().Name);

            this._defaultCommandGroup = defaultCommandGroup;
        }


        /// <summary>
        /// This constructor leaves the connection string null. The provider is then built from the
        /// transaction id instead.
        /// </summary>
        public DataAccessor(string dbType, int transactionId)
            : this(dbType)
        {
            this._transactionId = transactionId;
        }



        public DataAccessor(string dbType, int transactionId, string defaultCommandGroup)
            : this(dbType, transactionId)
        {
            ArgumentValidator.ValidateNonEmptyString(defaultCommandGroup, "defaultCommandGroup", this.GetType().Name);

            this._defaultCommandGroup = defaultCommandGroup;
        }

        public DataAccessor(IConnectionInfo connectionInfo)
            :this(connectionInfo.DBType, connectionInfo.ConnectionString)
        {}

        public DataAccessor(IConnectionInfo connectionInfo, string defaultCommandGroup)
            :this(connectionInfo.DBType, connectionInfo.ConnectionString, defaultCommandGroup)
        {}


        public DataAccessor(IConnectionInfo connectionInfo, int transactionId)
            : this(connectionInfo.DBType, transactionId)
        {}

        public DataAccessor(IConnectionInfo connectionInfo, int transactionId, string defaultCommandGroup)
            : this(connectionInfo.DBType, transactionId, defaultCommandGroup)
        {}


        /// <summary>
        /// Unlike the constructors, the setter does not validate. A null or empty group is only
        /// rejected later, when a command overload that uses the default group is called.
        /// </summary>
        public string DefaultCommandGroup
        {
            get
            {
                return this._defaultCommandGroup;
            }
            set
            {
                this._defaultCommandGroup = value;
            }
        }

        public static string RawCommandsGroup
        {
            get
            {
                // Group used for commands given as raw SQL text, and the default group when none
                // is passed to a constructor.
                return "RAW_DB_COMMANDS";
            }
        }

        /// <summary>
        /// Gets the Database Provider used by the Data Layer to communicate with the Database Management System 
        /// </summary>
        public IDataAccessProvider Provider
        {
            get
            {
                // The provider is built on first use and then cached for the life of this
                // instance. Which overload is used depends only on whether a transaction id other
                // than -1 was supplied.
                if (this._dataAccessProvider == null)
                {
                    // based on constructor used
                    //  build the Data Access Provider 
                    if (this._transactionId == _invalidTransaction)
                    {
                        this._dataAccessProvider = DbProviders.Provider(this._dbType, this._connectionString);
                    }
                    else
                    {
                        // A transaction-id accessor never sets a connection string, so this branch
                        // is the only way such an instance gets a provider.
                        this._dataAccessProvider = DbProviders.Provider(this._dbType, this._transactionId); 
                    }
                }
                return this._dataAccessProvider;
            }

        }

        public bool InTransaction
        {
            get
            {
                // Any id other than -1 counts as a transaction, including 0 and other negative
                // values.
                return (this._transactionId == _invalidTransaction) ? false : true;
            }
        }


        #region Transaction Methods
        /// <summary>
        /// Begins a transaction using the specified transaction level
        /// </summary>
        /// <param name="isoLevel">One of the IsolationLevel values 
        /// that specifies the transaction level for this transaction</param>
        /// <returns>Transaction Id of the transaction begun</returns>
        public int BeginTransaction(IsolationLevel isoLevel)
        {
            // The new id is only returned. This instance keeps its own transaction id and
            // InTransaction value.
            return Provider.BeginTransaction(isoLevel);
        }

        /// <summary>
        /// Begins a transaction
        /// </summary>
        /// <returns>Transaction Id of the transaction begun</returns>
        public int BeginTransaction()
        {
            return Provider.BeginTransaction();
        }

        /// <summary>
        /// Commit the current transaction
        /// </summary>
        public void CommitTransaction()
        {
            Provider.CommitTransaction();
        }

        /// <summary>
        /// Rollback the current transaction.
        /// </summary>
        public void RollbackTransaction()
        {
            Provider.RollbackTransaction();
        }

        #endregion


        #region GetDataSet
        /// <summary>
        /// Reutrns the results of the given command
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        /// <returns>DataSet of data returned from the command</returns>
        public DataSet GetDataSet(string commandGroup, string commandName, WorkingSet workingSet)
        {
            ArgumentValidator.ValidateNonEmptyString(commandGroup, "commandGroup", this.GetType().Name);
            ArgumentValidator.ValidateNonEmptyString(commandName, "commandName", this.GetType().Name);

            IDbConnection connection = this.Provider.GetConnection();
            DataSet results = null;
            try
            {
                IDbCommand command = connection.CreateCommand();
                
                // A null working set selects the ApplyCommandInfo overload that takes no parameter
                // values.
                if (workingSet == null)
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName));                
                }
                else
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName), workingSet);
                }

                results = this.Provider.GetDataSet(command);
            }
            finally
            {
                // The connection goes back to the provider even when command lookup, parameter
                // binding or execution throws.
                this.Provider.ReleaseConnection(connection);
            }
            return results;
        }

        /// <summary>
        /// Reutrns the results of the given command
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        /// <returns>Results in a DataSet</returns>
        public DataSet GetDataSet(string commandGroup, string commandName)
        {
            return this.GetDataSet(commandGroup, commandName, null);
        }


        /// <summary>
        /// Reutrns the results of the given command
        /// </summary>
        /// <param name="commandName">Command name to Execute. Assumed to be part of the 
        /// default command Group</param>
        /// <returns>Results in a DataSet</returns>
        public DataSet GetDataSet(string commandName)
        {
            return this.GetDataSet(this._defaultCommandGroup, commandName, null);
        }


        /// <summary>
        /// Reutrns the results of the given command
        /// </summary>
        /// <param name="commandName">Command name to Execute. Assumed it is part of 
        ///		the default command Group</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        /// <returns>Results in a DataSet</returns>
        public DataSet GetDataSet(string commandName, WorkingSet workingSet)
        {
            return this.GetDataSet(this._defaultCommandGroup, commandName, workingSet);
        }
        #endregion

        #region GetDataTable

        /// <summary>
        /// Reutrns the results of the given command
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        /// <returns>Results(DataTable) returned from the command</returns>
        public DataTable GetDataTable(string commandGroup, string commandName, WorkingSet workingSet)
        {
            // The connection has already been released by the time the set is checked.
            DataSet gatheredData = this.GetDataSet(commandGroup, commandName, workingSet);

            this.ValidateSingleDataTable(gatheredData);
            return gatheredData.Tables[0];
        }

        /// <summary>
        /// Reutrns the results of the given command
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        /// <returns>Results in a DataTable</returns>
        public DataTable GetDataTable(string commandGroup, string commandName)
        {
            return this.GetDataTable(commandGroup, commandName, null);
        }

        /// <summary>
        /// Reutrns the results of the given command
        /// </summary>
        /// <param name="commandName">Command name to Execute. Assumed it is part of the default command group</param>
        /// <returns>Results in a DataTable</returns>
        public DataTable GetDataTable(string commandName)
        {
            return this.GetDataTable(this._defaultCommandGroup, commandName, null);
        }

        /// <summary>
        /// Reutrns the results of the given command
        /// </summary>
        /// <param name="commandName">Command name to Execute. Assumed that it is part of the default command group</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        /// <returns>Results in a DataTable</returns>
        public DataTable GetDataTable(string commandName, WorkingSet workingSet)
        {
            return this.GetDataTable(this._defaultCommandGroup, commandName, workingSet);
        }
        #endregion

        #region UpdateFromDataTable
        /// <summary>
        /// Update the Database from the given DataTable with the given Update Command
        /// and using the working set parameter collection
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command/Query to Update the DB, based on rows in the table</param>
        /// <param name="dataTable">Table to Update the DB from</param>
        /// <param name="workingSet">Collection of parameter values to data items</param>
        public void UpdateFromDataTable(string commandGroup, string commandName, DataTable dataTable, WorkingSet workingSet)
        {
            ArgumentValidator.ValidateNonEmptyString(commandGroup, "commandGroup", this.GetType().Name);
            ArgumentValidator.ValidateNonEmptyString(commandName, "commandName", this.GetType().Name);
            ArgumentValidator.ValidateNonNullReference(dataTable, "dataTable", this.GetType().Name);

            // The connection is released in the outer finally on every path, including when
            // command lookup or the update throws.
            IDbConnection connection = this.Provider.GetConnection();
            
            IDbCommand  command = connection.CreateCommand();
            try
            {
                if (workingSet == null)
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName));
                }
                else
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName), workingSet);
                }


                // get the Adapter
                IDbDataAdapter adapter = this.Provider.GetDataAdapter (command, true);

                // The working set is handed to adapters that support it, so update parameters can
                // be resolved from it row by row.
                if (adapter is IDataAdapterExtensions)
                {
                    ((IDataAdapterExtensions) adapter).SetWorkingSet(workingSet);
                }

                // map the table to the name of the table
                if (dataTable.TableName != "Table")
                {
                    adapter.TableMappings.Add("Table",dataTable.TableName);
                }

                // determine if the table was stand-alone or part of a dataset.
                if (dataTable.DataSet == null)
                {
                    // create the dataset for this table and initialize the locale info
                    this.Provider.BeginUpdate(connection);
                    // The adapter updates through a DataSet, so a table that stands alone is put
                    // into a temporary set. It is removed again afterwards, so the caller gets
                    // back a table with no DataSet.
                    DataSet dSet = new DataSet();
                    // The temporary set takes the current thread culture, so string handling in
                    // the set matches the culture the caller is running under.
                    dSet.Locale = Thread.CurrentThread.CurrentCulture;
                    dSet.Tables.Add (dataTable);
                    try
                    {
                        adapter.Update (dSet);
                    }
                    finally
                    {
                        dSet.Tables.Remove(dataTable);
                        this.Provider.EndUpdate(connection);
                    }
                }
                else
                {
                    // this is a table from an existing dataset so likely it had FK
                    // constraints set
                    try
                    {
                        this.Provider.BeginUpdate(connection);
                        // The whole existing set is passed so the table keeps its relations and
                        // constraints. Only the source table "Table", mapped to this table's name,
                        // is written.
                        adapter.Update(dataTable.DataSet);
                    }
                    finally
                    {
                        this.Provider.EndUpdate(connection);
                        // The working set is cleared so the adapter does not keep a reference to
                        // the caller's parameter values after this call.
                        if (adapter is IDataAdapterExtensions)
                        {
                             // be sure to clear the working set once we are done come kind
                             // we don't know what they are going to do with the data adapter
                            ((IDataAdapterExtensions) adapter).SetWorkingSet(null);
                        }
                    }
                }
            }
            finally
            {               
                this.Provider.ReleaseConnection(connection);
            }
        }


        /// <summary>
        /// Update the Database from the given DataTable with the given Update Command
        /// and using the working set parameter collection
        /// </summary>
        /// <param name="updateCmdSet">Hashtable represents set of SQL Commands. Key value is as follows:
        ///     SelectCmd, UpdateCmd, InsertCmd, DeleteCmd</param>
        /// <param name="dataTable">Table to Update the DB from</param>
        /// <param name="workingSet">Collection of parameter values to data items</param>
        public void UpdateFromDataTable(Hashtable updateCmdSet, DataTable dataTable, WorkingSet workingSet)
        {
            ArgumentValidator.ValidateNonNullReference(dataTable, "dataTable", this.GetType().Name);
            VerifyValidCommandSet(updateCmdSet);

            IDbConnection connection = this.Provider.GetConnection();

            try
            {
                // get and apply the SelectCommand from the updateCmdSet
                IDbCommand command = connection.CreateCommand();
                // The select command is optional. With no SelectCmd key, the adapter is built
                // around an empty command, and only the modification commands given are attached.
                if (updateCmdSet.Contains("SelectCmd"))
                {
                    this.ApplySQLCommandTextToCommand(command, (string) updateCmdSet["SelectCmd"], workingSet);
                }

                // get and hook up the update/insert/delete commands if there is one....
                IDbDataAdapter da;

                da = this.Provider.GetDataAdapter(command, false);
                if (updateCmdSet.Contains("InsertCmd"))
                {
                    // Each modification command gets its own command object on the same
                    // connection, so the insert, update and delete texts don't overwrite each
                    // other.
                    command = connection.CreateCommand();
                    this.ApplySQLCommandTextToCommand(command, (string) updateCmdSet["InsertCmd"],
                        workingSet);
                    da.InsertCommand = command;
                }
                if (updateCmdSet.Contains("UpdateCmd"))
                {
                    command = connection.CreateCommand();
                    this.ApplySQLCommandTextToCommand(command, (string) updateCmdSet["UpdateCmd"],
                        workingSet);
                    da.UpdateCommand = command;
                }
                if (updateCmdSet.Contains("DeleteCmd"))
                {
                    command = connection.CreateCommand();
                    this.ApplySQLCommandTextToCommand(command, (string) updateCmdSet["DeleteCmd"], workingSet);
                    da.DeleteCommand = command;
                }

                
                if (da is IDataAdapterExtensions)
                {
                    ((IDataAdapterExtensions) da).SetWorkingSet(workingSet);
                }


                // map the table to the name of the table
                if (dataTable.TableName != "Table")
                {
                    da.TableMappings.Add("Table",dataTable.TableName);
                }

                // determine if the table was stand-alone or part of a dataset.
                if (dataTable.DataSet == null)
                {
                    // create the dataset for this table and initialize the locale info
                    this.Provider.BeginUpdate(connection);
                    // Same temporary-set handling as above: the table is added for the update and
                    // removed afterwards.
                    DataSet dSet = new DataSet();
                    dSet.Locale = Thread.CurrentThread.CurrentCulture;
                    dSet.Tables.Add(dataTable);
                    try
                    {
                        da.Update(dSet);
                    }
                    finally
                    {
                        dSet.Tables.Remove(dataTable);
                        this.Provider.EndUpdate(connection);
                    }
                }
                else
                {
                    // this is a table from an existing dataset so likely it had FK
                    // constraints set
                    try
                    {
                        this.Provider.BeginUpdate(connection);
                        // The existing set is passed whole to keep its constraints, and the
                        // mapping limits the write to this table.
                        da.Update(dataTable.DataSet);
                    }
                    finally
                    {
                        this.Provider.EndUpdate(connection);
                        if (da is IDataAdapterExtensions)
                        {
                            // be sure to clear the working set once we are done come kind
                            // we don't know what they are going to do with the data adpater
                            ((IDataAdapterExtensions) da).SetWorkingSet(null);
                        }
                    }
                }
            }
            finally
            {               
                this.Provider.ReleaseConnection(connection);
            }
        }

        /// <summary>
        /// A set is valid when it is non-null and holds at least one of the four keys SelectCmd,
        /// UpdateCmd, InsertCmd or DeleteCmd. Other keys are accepted but ignored.
        /// </summary>
        void VerifyValidCommandSet(Hashtable updateCmdSet)
        {
            // check to make sure that updateCmdSet is valid
            if (updateCmdSet == null || updateCmdSet.Count < 1 || 
                (!updateCmdSet.Contains("SelectCmd") &&
                !updateCmdSet.Contains("UpdateCmd") &&
                !updateCmdSet.Contains("InsertCmd") &&
                !updateCmdSet.Contains("DeleteCmd")))
            {
				string exceptionString = "Invalid updateCmdSet was passed to DataAccessor:VerifyValidCommandSet";
				EventLogger.WriteMessage ("DataAccessor:VerifyValidCommandSet", exceptionString, MessageType.Error);
                // The failure is logged before the throw, so it is recorded even if the caller
                // swallows the exception.
                throw new ArgumentException(exceptionString, "updateCmdSet");
            }
        }

        /// <summary>
        /// The text is looked up as a command name in the raw commands group, not in the default
        /// group. A null working set selects the overload without parameters.
        /// </summary>
        void ApplySQLCommandTextToCommand(IDbCommand command, string commandText, WorkingSet parameters)
        {
            if (parameters == null)
            {
                 this.Provider.ApplyCommandInfo(command, 
                    this.CommandFactory.Commands(RawCommandsGroup).Command(commandText));
            }
            else
            {
                this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(RawCommandsGroup).Command(commandText), 
                    parameters);
            }
        }

        /// <summary>
        /// Update the Database from the given DataTable with the given Update Command
        /// and using the working set parameter collection
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command/Query to Update the DB, based on rows in the table</param>
        /// <param name="dataTable">Table to Update the DB from</param>
        public void UpdateFromDataTable(string commandGroup, string commandName, DataTable dataTable)
        {
            this.UpdateFromDataTable(commandGroup, commandName, dataTable, null);

        }

        /// <summary>
        /// Update the Database from the given DataTable with the given Update Command
        /// and using the working set parameter collection
        /// </summary>
        /// <param name="commandName">Command/Query to Update the DB, based on rows in the table</param>
        /// <param name="dataTable">Table to Update the DB from</param>
        public void UpdateFromDataTable(string commandName, DataTable dataTable)
        {
            // Forwards to the full overload with no working set.
            this.UpdateFromDataTable(this._defaultCommandGroup, commandName, dataTable, null);
        }

        /// <summary>
        /// Update the Database from the given DataTable with the given Update Command
        /// and using the working set parameter collection
        /// </summary>
        /// <param name="commandName">Command/Query to Update the DB, based on rows in the table</param>
        /// <param name="dataTable">Table to Update the DB from</param>
        /// <param name="workingSet">Collection of parameter values to data items</param>
        public void UpdateFromDataTable(string commandName, DataTable dataTable, WorkingSet workingSet)
        {
            this.UpdateFromDataTable(this._defaultCommandGroup, commandName, dataTable, workingSet);

        }
        #endregion

        #region ExecuteNonQuery

        /// <summary>
        /// Execute a command that does not do Data Retreival. i.e. executes a stored procedure
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        public void ExecuteNonQueryCommand(string commandGroup, string commandName, WorkingSet workingSet)
        {
            ArgumentValidator.ValidateNonEmptyString(commandGroup, "commandGroup", this.GetType().Name);
            ArgumentValidator.ValidateNonEmptyString(commandName, "commandName", this.GetType().Name);

            IDbConnection connection = this.Provider.GetConnection();

            try
            {
                IDbCommand  command = connection.CreateCommand();
                
                if (workingSet == null)
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName));
                }
                else
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName), workingSet);
                }
            
                // The affected-row count is discarded.
                command.ExecuteNonQuery();
            }
            finally
            {
                // release the connection
                this.Provider.ReleaseConnection(connection);
            }
        }

        /// <summary>
        /// Execute a command that does not do Data Retreival. i.e. executes a stored procedure
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        public void ExecuteNonQueryCommand(string commandGroup, string commandName)
        {
            this.ExecuteNonQueryCommand(commandGroup, commandName, null);
        }

        /// <summary>
        /// Execute a command that does not do Data Retreival. i.e. executes a stored procedure
        /// </summary>
        /// <param name="commandName">Command name to Execute. Assumed it is part of the default command Group</param>
        public void ExecuteNonQueryCommand(string commandName)
        {
            this.ExecuteNonQueryCommand(this._defaultCommandGroup, commandName, null);
        }

        /// <summary>
        /// Execute a command that does not do Data Retreival. i.e. executes a stored procedure
        /// </summary>
        /// <param name="commandName">Command name to Execute. Assumed it is part of the default command Group</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        public void ExecuteNonQueryCommand(string commandName, WorkingSet workingSet)
        {
            this.ExecuteNonQueryCommand(this._defaultCommandGroup, commandName, workingSet);
        }
        #endregion

        #region ExecuteScalar
        /// <summary>
        /// Reutrns the Scalar results of the command
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        /// <returns>Results</returns>
        public object ExecuteScalarCommand(string commandGroup, string commandName, WorkingSet workingSet)
        {
            ArgumentValidator.ValidateNonEmptyString(commandGroup, "commandGroup", this.GetType().Name);
            ArgumentValidator.ValidateNonEmptyString(commandName, "commandName", this.GetType().Name);

            IDbConnection connection = this.Provider.GetConnection();
            object results = null;

            try
            {
                IDbCommand command = connection.CreateCommand();
                
                if (workingSet == null)
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName));
                }
                else
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName), workingSet);
                }

                // ExecuteScalar gives only the first column of the first row. Null is returned
                // when there are no rows.
                results = command.ExecuteScalar();
            }
            finally
            {
                this.Provider.ReleaseConnection(connection);
            }
            return results;
        }

        /// <summary>
        /// Reutrns the Scalar results of the command
        /// </summary>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        /// <returns>Results</returns>
        public object ExecuteScalarCommand(string commandGroup, string commandName)
        {
            return this.ExecuteScalarCommand(commandGroup, commandName, null);
        }


        /// <summary>
        /// Reutrns the Scalar results of the command
        /// </summary>
        /// <param name="commandName">Command name to Execute. Assumed it is part of the default command Group</param>
        /// <returns>Results</returns>
        public object ExecuteScalarCommand(string commandName)
        {
            return this.ExecuteScalarCommand(this._defaultCommandGroup, commandName, null);
        }


        /// <summary>
        /// Reutrns the Scalar results of the command
        /// </summary>
        /// <param name="commandName">Command name to Execute. Assumed it is part of 
        ///		the default command Group</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        /// <returns>Results</returns>
        public object ExecuteScalarCommand(string commandName, WorkingSet workingSet)
        {
            return this.ExecuteScalarCommand(this._defaultCommandGroup, commandName, workingSet);
        }
        #endregion


        /// <summary>
        /// Reutrns the DataReader for the results of the given command. Client application
        /// should call the ReleaseReader() method to release the reader
        /// </summary>
        /// <remarks>The Data Store connection assoiciated with this DataReader will remain open
        /// as long as this object instance it alive.
        /// 
        /// Client should call the ReleaseReader() method to free up the connection</remarks>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        /// <param name="readerBehavior">Specify the READER bahavior</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        /// <returns>Reader with the results of the query</returns>
        public IDataReader GetReader(string commandGroup, string commandName, CommandBehavior readerBehavior, WorkingSet workingSet)
        {
            ArgumentValidator.ValidateNonEmptyString(commandGroup, "commandGroup", this.GetType().Name);
            ArgumentValidator.ValidateNonEmptyString(commandGroup, "commandGroup", this.GetType().Name);

            IDbConnection connection = this.Provider.GetConnection();
            IDataReader theReader;
            try
            {
                IDbCommand command = connection.CreateCommand();

                if (workingSet == null)
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName));
                }
                else
                {
                    this.Provider.ApplyCommandInfo(command, this.CommandFactory.Commands(commandGroup).Command(commandName), workingSet);
                }

                // On success the connection is deliberately not released here. It stays held until
                // ReleaseReader is called with this reader.
                theReader = command.ExecuteReader(readerBehavior);
            }
            catch
            {
                this.Provider.ReleaseConnection(connection);
                throw;
            }

            // keep track of the Reader/Connection relationship
            if (this._readerConnections == null)
            {
                this._readerConnections = new Hashtable();
            }
            // Readers are keyed by hash code, so ReleaseReader must be given the same reader
            // object. Hashtable.Add throws if two readers that are still open report the same hash
            // code.
            this._readerConnections.Add(theReader.GetHashCode(), connection);

            return theReader;
        }

        /// <summary>
        /// Reutrns the DataReader for the results of the given command. Client application
        /// should call the ReleaseReader() method to release the reader
        /// </summary>
        /// <remarks>The Data Store connection assoiciated with this DataReader will remain open
        /// as long as this object instance it alive.
        /// 
        /// Client should call the ReleaseReader() method to free up the connection</remarks>
        /// <param name="commandGroup">Command Group containing the command</param>
        /// <param name="commandName">Command name to Execute</param>
        /// <param name="readerBehavior">Specify the READER bahavior</param>
        /// <returns>Reader with the results of the query</returns>
        public IDataReader GetReader(string commandGroup, string commandName, CommandBehavior readerBehavior)
        {
            return this.GetReader(commandGroup, commandName, readerBehavior, null);
        }

        /// <summary>
        /// Reutrns the DataReader for the results of the given command. Client application
        /// should call the ReleaseReader() method to release the reader
        /// </summary>
        /// <remarks>The Data Store connection assoiciated with this DataReader will remain open
        /// as long as this object instance it alive.
        /// 
        /// Client should call the ReleaseReader() method to free up the connection</remarks>
        /// <param name="commandName">Command name to Execute. Assumed it is part of the
        /// default command Group</param>
        /// <param name="readerBehavior">Specify the READER bahavior</param>
        /// <returns>Reader with the results of the query</returns>
        public IDataReader GetReader(string commandName, CommandBehavior readerBehavior)
        {
            return this.GetReader(this._defaultCommandGroup, commandName, readerBehavior, null);
        }

        /// <summary>
        /// Reutrns the DataReader for the results of the given command. Client application
        /// should call the ReleaseReader() method to release the reader
        /// </summary>
        /// <remarks>The Data Store connection assoiciated with this DataReader will remain open
        /// as long as this object instance it alive.
        /// 
        /// Client should call the ReleaseReader() method to free up the connection</remarks>
        /// <param name="commandName">Command name to Execute. Assumed it is part of the
        /// default command Group</param>
        /// <param name="readerBehavior">Specify the READER bahavior</param>
        /// <param name="workingSet">Collection of Parameter Values</param>
        /// <returns>Reader with the results of the query</returns>
        public IDataReader GetReader(string commandName, CommandBehavior readerBehavior, WorkingSet workingSet)
        {
            // Forwards to the full overload using the current default group.
            return this.GetReader(this._defaultCommandGroup, commandName, readerBehavior, workingSet);
        }

        /// <summary>
        /// The Data Store connection assoiciated with this DataReader will be closed
        /// </summary>
        /// <param name="reader">Reader whose connection is to be released</param>
        public void ReleaseReader(IDataReader reader)
        {
            ArgumentValidator.ValidateNonNullReference(reader, "reader", this.GetType().Name);

            // The reader is closed before its connection is released, so the connection is never
            // handed back while a reader is still open on it.
            reader.Close();

            // The lookup uses the same hash code as GetReader, so it still matches after Close. A
            // reader this instance did not create finds no connection, and is only closed and
            // disposed.
            IDbConnection connection = this.GetReaderConnection(reader.GetHashCode());
            if (connection != null)
            {
                this.Provider.ReleaseConnection(connection);
            }

            reader.Dispose();
        }

        /// <summary>
        /// Close the database connetion. 
        /// This should not be called if a transaction is in progress
        /// </summary>
        public void FreeConnection()
        {
            // The provider's current connection is obtained, closed and then handed back, and the
            // release runs even if Close throws.
            IDbConnection connection = this.Provider.GetConnection();
            try
            {
                connection.Close();
            }
            finally
            {
                this.Provider.ReleaseConnection(connection);
            }
        }

        IDbCommandsFactory CommandFactory
        {
            get 
            {
                if (this._commandFactory == null)
                {
                    // The factory is created lazily, once per instance, from the database type.
                    // Every command lookup in this class goes through it.
                    this._commandFactory = new DbCommandFactory(this._dbType);
                }
                return this._commandFactory;
            }    
        }

        void ValidateSingleDataTable(DataSet dataSet)
        {
            // Both zero tables and more than one table are rejected, so Tables[0] in GetDataTable
            // always exists.
            if (dataSet.Tables.Count != 1)
            {
                // The count is formatted into the localized message so the log shows how many
                // tables came back.
                string errorMessage = String.Format(CultureInfo.CurrentCulture, StringTable.GetString("ToManyDataTables"), dataSet.Tables.Count);
				EventLogger.WriteMessage(this.GetType().Name, errorMessage, MessageType.Error);
				throw new DataException(errorMessage);
            }
        }

        IDbConnection GetReaderConnection(int hashCode)
        {
            IDbConnection connection = null;
            // find the DataReader
            if (this._readerConnections != null && (this._readerConnections.Contains(hashCode) == true))
            {
                // get the connection (keep in mind this is NOT the transaction connection
                connection = (IDbConnection)this._readerConnections[hashCode];

                // now clear from the hashtable so others can use it
                this._readerConnections.Remove(hashCode);
                // The table is dropped once the last tracked reader is released, and GetReader
                // recreates it on demand.
                if (this._readerConnections.Count == 0)
                {
                    // set to NULL so Garbage Collectors reclaim the Hashtable
                    this._readerConnections = null;
                }
            }
            return connection;
        }
    }
}
