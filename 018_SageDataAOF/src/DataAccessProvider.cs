using System;
using System.Globalization;
using System.Data;
using System.Threading;
using System.Text.RegularExpressions;
using Sage.AOF;
using Sage.Diagnostics;


namespace Sage.Data.AOF
{
	/// <summary>
	/// The class contains the implementation of the DataAccessProvider, a class
	/// defined to abstract database operations.
    /// Overridable functions are defined.
	/// </summary>
	public abstract class DataAccessProvider : IDataAccessProvider 
	{
        // Methods for initializing the DataAccessProvider

        internal void Initialize(string connectionString)
        {
            _connectionString = connectionString;
        }

        internal void Initialize(int transactionId)
        {
            _transactionId = transactionId;
        }

        // Members for notifying on changes to data

        public virtual event RefreshDataHandler RefreshData;
        public virtual event DatabaseTableChangedHandler TableChanged;


        /// <summary>
        /// GetConnection returns the connection a DataAccessProvider uses to access
        /// the database for read and write operations.
        /// Without an active transaction, the connection is created using the connection
        /// string that was set by the DataAccessProvider initialization method and opened.
        /// With an active transaction, the connection of that transaction is returned.
        /// </summary>
        public IDbConnection GetConnection()
        {
            IDbConnection connection = null;

            if (HaveActiveTransaction())
            {
                // Use the existing timeout and transaction information already available
                // in the transaction pool. Transaction information includes connection,
                // and the connection existing with the transaction object is used instead 
                // creating a different one.

                // Creating a new connection would not have been a problem, but, it would 
                // be wasting resources.

                // Another reason for not creating another connection is that, with some
                // database drivers (MSJet, for example), after we start one transaction, 
                // we cannot Open another connection. This connection could be opened in
                // one situation: the transaction it is trying to enlist into is timing out.
                // If the transaction is timing out, though, opening a connection is no point -
                // because the transaction is going to be rolled back...

                lock (typeof(DataAccessProvider))
                {
                    // Look for the transaction in the pool of currently active transactions.
                    if (TransactionPool.Contains(_transactionId))
                    {
                        // Transaction found; retrieve connection associated 
                        TransactionInfo transactionInfo = TransactionPool.GetTransactionInfo(_transactionId);
                        if (transactionInfo == null)
                        {
                            string errorMessage = string.Format(CultureInfo.CurrentCulture,
                                StringTable.GetString("FailedToRetrieveTransactionInfo")
                                ,_transactionId);
                            throw new DataException(errorMessage);
                        }

                        transactionInfo.LastAccessed = DateTime.Now;

                        IDbTransaction transaction = transactionInfo.Transaction;
                        if (transaction == null)
                        {
                            string errorMessage = string.Format(CultureInfo.CurrentCulture,
                                StringTable.GetString("NoTransactionFoundForID")
                                ,_transactionId);
                            throw new DataException(errorMessage);
                        }

                        connection = transaction.Connection;
                        if (connection == null)
                        {
                            string errorMessage = string.Format(CultureInfo.CurrentCulture,
                                StringTable.GetString("NullConnectionForTransaction")
                                ,_transactionId);
                            throw new DataException(errorMessage);
                        }
                    }
                    else
                    {
                        string errorMessage = string.Format(CultureInfo.CurrentCulture,
                            StringTable.GetString("TransactionNotFoundErrorFormat")
                            , _transactionId);
                        throw new DataException(errorMessage);
                    }
                }
            }
            else
            {
                // Create a connection and open it
                connection = CreateConnection(_connectionString);
                if (connection.State != ConnectionState.Open)
                {
                    connection.Open();
                }
            }

            return connection;
        }

        /// <summary>
        /// ApplyCommandInfo operates on the IDbCommand. If the IDbCommand instance that is passed
        /// is null, or the command text is empty, an exception is thrown. Assuming this is not the case,
        /// we check for the prefix "Call " through the method IsStoredProcedureCall. 
        /// If it is a stored procedure call, we make some adjustments to the CommandText property 
        /// and set the CommandType property to StoredProcedure.
        /// If it is not a stored procedure call, then the command text is assigned to the
        /// IDbCommand instance unchanged, and the CommandType is set to Text.
        /// </summary>
        /// <param name="command">The instance of the IDbCommand that will be prepared for 
        /// executing a data access operation.</param>
        /// <param name="commandText">A string containing the command text for the IDbCommand.
        /// This command text contains the type of command - direct text, or stored procedure.
        /// It may contain the identification of stored procedure parameters, if a 
        /// stored procedure is being called.</param>
        public void ApplyCommandInfo(
            IDbCommand command,
            string     commandText)
        {
            ArgumentValidator.ValidateNonNullReference(command, "command", 
                                               this.GetType().Name);
            ArgumentValidator.ValidateNonEmptyString(commandText, "CommandText", 
                                     this.GetType().Name);

            if (IsStoredProcedureCall(commandText))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = PrepareStoredProcedureText(commandText);
            }
            else
            {
                command.CommandType = CommandType.Text;
                command.CommandText = commandText;
            }

            ApplyTransactionToCommand(command);
        }

        /// <summary>
        /// ApplyCommandInfo operates on the IDbCommand. If the IDbCommand instance that is passed
        /// is null, or the command text is empty, an exception is thrown. Assuming this is not the case,
        /// we check for the prefix "Call " through the method IsStoredProcedureCall. 
        /// If it is a stored procedure call, we make some adjustments to the CommandText property, 
        /// set the CommandType property to StoredProcedure and build the parameters collection.
        /// If it is not a stored procedure call, the parameter values are bound into the command
        /// text, and the CommandType is set to Text.
        /// </summary>
        /// <param name="command">The instance of the IDbCommand that will be prepared for 
        /// executing a data access operation.</param>
        /// <param name="commandText">A string containing the command text for the IDbCommand.
        /// This command text contains the type of command - direct text, or stored procedure.
        /// It may contain the identification of stored procedure parameters, if a 
        /// stored procedure is being called.</param>
        /// <param name="parameters">An instance of Sage.AOF.WorkingSet class containing any parameters
        /// expected by the IDbCommand instance.</param>
        public void ApplyCommandInfo(
            IDbCommand command,
            string     commandText,  
            WorkingSet parameters)
        {
            ArgumentValidator.ValidateNonNullReference(command, "command",
                                               this.GetType().Name);
            ArgumentValidator.ValidateNonEmptyString(commandText, "commandText",
                                    this.GetType().Name);

            if (IsStoredProcedureCall(commandText))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = PrepareStoredProcedureText(commandText);

                BuildParametersCollection(command, commandText, parameters);
            }
            else
            {
                command.CommandType = CommandType.Text;
                command.CommandText = BindParametersToCommandText(commandText, parameters);
            }

            ApplyTransactionToCommand(command);
        }

        private void ApplyTransactionToCommand(IDbCommand command)
        {
            lock(typeof(DataAccessProvider))
            {
                if (TransactionPool.Contains(_transactionId))
                {
                    command.Transaction = TransactionPool.GetTransactionInfo(_transactionId).Transaction;
                }
            };
        }

        /// <summary>
        /// Returns a DataAdapter to the caller. An NullReference argument exception is thrown if a null
        /// IDbCommand instance is passed. The call to the CreateDataAdapter method returns an IDbDataAdapter
        /// instance. If requested, the update commands are built on this IDbDataAdapter instance, which
        /// is then returned to the caller.
        /// </summary>
        /// <param name="selectCommand">The selectCommand to be executed by the down adapter, if there's a need
        /// to fill the results of the query on a DataSet instance.</param>
        /// <param name="buildUpdateCommands">A bool which, if true, means that the provider should use the 
        /// BuildUpdateCommands virtual method to generate the respective update operations in the 
        /// Update, Insert, and Delete command properties to the DataAdapter</param>
        /// <returns>An instance of an IDbDataAdapter to be used by the caller to populate a DataSet, or to
        /// persist the changes to the database.</returns>
        public IDbDataAdapter GetDataAdapter(IDbCommand selectCommand, bool buildUpdateCommands)
        {
            ArgumentValidator.ValidateNonNullReference(selectCommand, "selectCommand", 
                                               this.GetType().Name);

            IDbDataAdapter dataAdapter = CreateDataAdapter(selectCommand);
            if (buildUpdateCommands)
            {
                if (selectCommand.CommandType == CommandType.StoredProcedure)
                {
                    // Stored procs, ADO classes, and service layer: we need to route updates to the same set of
                    // stored procedures. It is pretty straightforward to extract the _UPDATE/_INSERT/_DELETE
                    // stored procs and associate them with the select command.

                    IDbCommand tempcommand = selectCommand.Connection.CreateCommand();
                    tempcommand.CommandType = CommandType.StoredProcedure;
                    tempcommand.CommandText = selectCommand.CommandText.TrimEnd(null) + "_UPDATE";
                    dataAdapter.UpdateCommand = tempcommand;

                    tempcommand = selectCommand.Connection.CreateCommand();
                    tempcommand.CommandType = CommandType.StoredProcedure;
                    tempcommand.CommandText = selectCommand.CommandText.TrimEnd(null) + "_INSERT";
                    dataAdapter.InsertCommand = tempcommand;

                    tempcommand = selectCommand.Connection.CreateCommand();
                    tempcommand.CommandType = CommandType.StoredProcedure;
                    tempcommand.CommandText = selectCommand.CommandText.TrimEnd(null) + "_DELETE";
                    dataAdapter.DeleteCommand = tempcommand;
                }
                // for anything other than stored procedures, we let each database provider figure out how to
                // generate the required update commands.
                BuildUpdateCommands(dataAdapter);
            }
            return dataAdapter;
        }

        /// <summary>
        /// Returns a DataSet to the caller. It receives an IDbCommand instance, and pass it it to the
        /// FillDataSet method where a DataSet instance is populated using the DataAdapter obtained
        /// via GetDataAdapter.
        /// </summary>
        /// <param name="command">The IDbCommand instance with the select command by which the DataSet
        /// should be populated. </param>
        /// <returns>A filled in instance of a DataSet class.</returns>
        public DataSet GetDataSet(IDbCommand command)
        {
            return FillDataSet(command);
        }

        /// <summary>
        /// BeginTransaction - begins a new transaction on the underlying connection.
        /// The mechanism by which a connection is retrieved is provider-specific.
        /// </summary>
        /// <param name="isoLevel">The desired isolation level of the transaction: unspecified, read uncommitted
        /// read committed, repeatable read, serializable, chaos.</param>
        /// <returns>The identifier of the new transaction.</returns>
        public int BeginTransaction(IsolationLevel isoLevel)
        {
            ValidateNoActiveTransaction();

            IDbTransaction transaction = GetConnection().BeginTransaction(isoLevel);
            TransactionInfo transactionInfo = new TransactionInfo(transaction, (IDataAccessProvider)this);

            _transactionId = TransactionPool.Add(transactionInfo);
            return _transactionId;
        }

        /// <summary>
        /// BeginTransaction - begins a new transaction on the underlying connection.
        /// The mechanism by which a connection is retrieved is provider-specific.
        /// The isolation level of the transaction is left to the default of the connection.
        /// </summary>
        public int BeginTransaction()
        {
            ValidateNoActiveTransaction();

            IDbTransaction transaction = GetConnection().BeginTransaction();
            TransactionInfo transactionInfo = new TransactionInfo(transaction, (IDataAccessProvider)this);

            _transactionId = TransactionPool.Add(transactionInfo);
            return _transactionId;
        }
 

        /// <summary>
        /// CommitTransaction commits the active transaction.
        /// </summary>
        public void CommitTransaction()
        {
            ValidateActiveTransaction();

            // Retrieve the transaction
            IDbTransaction transaction = TransactionPool.RemoveTransaction(_transactionId);

            // Retrieve the connection object so it can be cleaned up after committing the transaction.
            IDbConnection connection = transaction.Connection;
            
            try
            {
                _transactionId = -1;    // By setting the _transactionId to -1,
                                        // ReleaseConnection closes and disposes
                                        // the connection afterwards.
                transaction.Commit();
            }
            finally
            {
                ReleaseConnection(connection);
            }
        }



        /// <summary>
        /// RollbackTransaction rolls back the active transaction. 
        /// </summary>
        public void RollbackTransaction()
        {
            ValidateActiveTransaction();

            // Retrieve the transaction
            IDbTransaction transaction = TransactionPool.RemoveTransaction(_transactionId);

            // Retrieve the connection object so it can be cleaned up after rolling back the transaction.
            IDbConnection connection = transaction.Connection;
            
            try
            {
                _transactionId = -1;    // By setting the _transactionId to -1,
                                        // ReleaseConnection closes and disposes
                                        // the connection afterwards.
                transaction.Rollback();
            }
            finally
            {
                // Close the connection properly
                ReleaseConnection(connection);
            }
        }
     
        
        public virtual void BeginUpdate(IDbConnection connection) {}
        public virtual void EndUpdate(IDbConnection connection) {}
        
        
        private bool IsStoredProcedureCall(string commandText)
        {
            return 0 == string.Compare(commandText, 0, "Call ", 0, 
                                        5, true,
                                        Thread.CurrentThread.CurrentCulture);
        }
		
        private string PrepareStoredProcedureText(string commandText)
        {
            string procedureText = commandText.Remove(0, 5);

            int indexOfStartParm = procedureText.IndexOf("[!");

            if (indexOfStartParm > 0)
            {
                procedureText = procedureText.Substring(0, indexOfStartParm-1);
            }
				
            return(procedureText);
        }

        private void BuildParametersCollection(
            IDbCommand command,
            string     commandText,
            WorkingSet parameters)
        {
            ParameterInfo[] parms = GetDefinedParameters(commandText);
            IDbDataParameter parm;
        
            foreach(ParameterInfo parmInfo in parms)
            {
                parm = command.CreateParameter();
                parm.DbType = parmInfo.Type;
                parm.ParameterName = parmInfo.Name;
                parm.Value = parameters.GetValue(parmInfo.Name);
                command.Parameters.Add(parm);
            }
        }

        private string BindParametersToCommandText(
            string     commandText,
            WorkingSet parameters)
        {
            string boundCommandText = commandText;
            ParameterInfo[] parms = GetDefinedParameters(commandText);
        
            foreach(ParameterInfo parmInfo in parms)
            {
                boundCommandText = boundCommandText.Replace(parmInfo.Token,
                    Convert.ToString(parameters.GetValue(parmInfo.Name), Thread.CurrentThread.CurrentCulture).Replace("'", "''"));
            }

            return boundCommandText;
        }

        private ParameterInfo[] GetDefinedParameters(string commandText)
        {
            ParameterInfo[] parms = null;

            // Parameters in the formatted as:
            // [!{data-type}:{field-name}]
            Regex regex = new Regex(@"\[!\w+\:[^\]]+\]");

            // Retrieve all occurrences of the regular expression from the commandtext.
            MatchCollection matches = regex.Matches(commandText);
            
            parms = new ParameterInfo[matches.Count];
            
            for(int index = 0; index < matches.Count; index++)
            {               
                /*
                   Parameters are identified in the command text.
                   They appear in the following format:
                   [!{data-type}:{parameter-name}]
                   e.g.: [!String:aFirstNameParameter]
                   we use the Regular expression engine to locate all parameters,
                   then we use the String.Split method to separate them into the
                   parameter type and the parameter name.
                */
                
                // Capture the text matched in the current iteration
                // We need to remove a couple of characters at each end 
                // of the token to be able to use the String.Split() method.
                // In other words ("[!DateTime:MyDate]").Split(':') would
                // not produce the desired 2 strings on the result array.
                // We need to strip the "[!" and the "]" character to be
                // able to use it in other operations.
                string tokenStr = matches[index].Value;
            
                // Remove the first two characters, and the last character
                // This will produce a string in the format {data-type}:{paramer-name}
                string parmInfoStr = tokenStr.Substring(2, tokenStr.Length-3);

                // Identify the parameter name and the parameter type
                string[] parmTypeSubstrings = parmInfoStr.Split(':');
                if (parmTypeSubstrings.Length != 2)
                {
                    throw new System.ArgumentException(
                        StringTable.GetString("InvalidParameterToken"), "commandText");
                }
            
                // Create a ParamInfo wrapper to retrieve information about the parameter
                // into a structure.
                parms[index] = new ParameterInfo(
                    parmTypeSubstrings[1],
                    (DbType)Enum.Parse(typeof(DbType), parmTypeSubstrings[0], true),
                    tokenStr);
            }
            return parms;
        }

        #region IDataAccessProvider Protected Methods

        /// <summary>
        /// This function indicates whether an active transaction is attached to this DataAccessProvider. It
        /// uses the _transactionId attribute to make the decision.
        /// </summary>
        /// <returns> true if an transaction id has been assigned to the transactionId attribute
        /// otherwise false </returns>
        protected bool HaveActiveTransaction()
        {
            return (_transactionId != -1);
        }

        #endregion

        #region IDataAccessProvider Private Methods

        private void ValidateNoActiveTransaction()
        {
            if (HaveActiveTransaction())
            {
                throw new DataException(StringTable.GetString("TransactionAlreadyOpenError"));
            }
        }

        private void ValidateActiveTransaction()
        {
            if (!HaveActiveTransaction())
            {
                throw new DataException(StringTable.GetString("NoActiveTransactionError"));
            }
        }

        #endregion

        #region IDataAccessProvider Members

        /// <summary>
        /// ReleaseConnection closes and disposes the connection when no transaction
        /// is active.
        /// </summary>
        public virtual void ReleaseConnection(IDbConnection connection)
        {
            ArgumentValidator.ValidateNonNullReference(connection, "connection", 
                                               this.GetType().Name);
            if (_transactionId == -1)
            {
                connection.Close();
                connection.Dispose();
            }
        }

        /// <summary>
        /// Use the data adapter to fill in the DataSet that will be returned to the caller.
        /// </summary>
        protected virtual DataSet FillDataSet(IDbCommand command)
        {
            IDataAdapter adapter = GetDataAdapter(command, false);

            DataSet dataSet = new DataSet();
            dataSet.Locale = Thread.CurrentThread.CurrentCulture;

            // Fill the dataset with the requested data.
            adapter.Fill(dataSet);

            return (dataSet);
        }

        #endregion

        #region IDataAccessProvider Abstract Methods

        /// <summary>
        /// IDataAccessProvider.CreateConnection must be implemente by each vendor-specific
        /// DataAccessProvider.
        /// </summary>
        /// <param name="connectionString">The connection string to use.</param>
        /// <returns>An instance of an IDbConnection, that can be used for the creation of several types
        /// of IDbCommand implemente by the actual provider.</returns>
        protected abstract IDbConnection CreateConnection(string connectionString);
        protected abstract IDbDataAdapter CreateDataAdapter(IDbCommand selectCommand);

        /// <summary>
        /// IDataAccessProvider.BuildUpdateCommands must be implemented by each vendor-specific
        /// DataAccessProvider.
        /// </summary>
        /// <param name="adapter">An IDbDataAdapter instance in which the commands will be built based on
        /// the vendor specific way to update, insert, and delete records in the underlying database.</param>
        protected abstract void BuildUpdateCommands(IDbDataAdapter adapter);

        #endregion

        #region Private Members
        private string _connectionString;

        private int _transactionId = -1;    
        #endregion
	}
}
