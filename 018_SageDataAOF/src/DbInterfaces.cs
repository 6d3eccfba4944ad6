using System;  
using System.Data;

using Sage.AOF;

namespace Sage.Data.AOF {
  /// <summary>
  ///   IDatabaseTableChangedHandler: Delegate declaration representing the type of routine
  ///   that can be attached to the IDataAccessObjectProvider.DatabaseUpdated event
  /// </summary>
  public delegate void DatabaseTableChangedHandler(object sender, string tablename);

  /// <summary>
  ///   IRefreshDataHandler: Delegate declaration representing the type of routine that can
  ///   be attached to the IDataAccessObjectProviderEvents.IDataObjectProviderEvent_RefreshData
  ///   event
  /// </summary>
  public delegate void RefreshDataHandler(object sender);

  /// <summary>
  ///   interfaces
  /// </summary>
  /// 
  
  public interface IDataAccessProvider {
    /// interface methods
    /// <summary>
    ///   Connection retrieval
    /// </summary>
    IDbConnection GetConnection();

    /// <summary>
    ///   releases database connection. If the connection is associated with a transaction,
    ///   the connection is released but recorded in the transaction pool for later retrieval
    /// </summary>
    void ReleaseConnection(IDbConnection connection);

    /// <summary>
    ///   apply command definition from command name
    /// </summary>
    void ApplyCommandInfo(IDbCommand command, String commandText);

    /// <summary>
    ///   appy command definition and parameters from command name
    /// </summary>
    void ApplyCommandInfo(IDbCommand command, String commandText, WorkingSet parameters);

    /// <summary>
    ///   create a data adapter from the supplied select command
    /// </summary>
    IDbDataAdapter GetDataAdapter(IDbCommand selectCommand, bool buildUpdateCommands);

    /// <summary>
    ///   builds a dataset from the supplied command object
    /// </summary>
    DataSet GetDataSet(IDbCommand command);

    /// <summary>
    ///   transaction management support functions
    /// </summary>
    int BeginTransaction(IsolationLevel isoLevel);
    /// <summary>
    /// Both overloads return an int; TransactionPool hands out integer ids and Provider(dbType,
    /// transactionId) takes such an id.
    /// </summary>
    int BeginTransaction();

    /// <summary>
    ///   commit transaction: flushes any changes to the database
    /// </summary>
    void CommitTransaction();

    /// <summary>
    ///   rollback transaction: discards changes to the database made during
    ///   the course of the current transaction
    /// </summary>
    void RollbackTransaction();

    /// <summary>
    ///   database update support: BeginUpdate and EndUpdate provide hooks for database notification. The
    ///   routines are primarily for databases such as access that are susceptible to corruption due to
    ///   concurent access of the database file; they send notification to the server that the database is
    ///   updating so that the server can wait until it is complete before accessing the database file
    /// </summary>
    void BeginUpdate(IDbConnection connection);
    /// <summary>
    /// Must pair with BeginUpdate on the same connection, because the server waits for the update
    /// to finish before it accesses the database file.
    /// </summary>
    void EndUpdate(IDbConnection connection);

    /// interface properties
    /// <summary>
    ///   Refresh data event
    /// </summary>
    event RefreshDataHandler RefreshData;

    /// <summary>
    ///   TableChanged event
    /// </summary>
    event DatabaseTableChangedHandler TableChanged;
  }

  /// <summary>
  /// Maps a logical command name to command text; RawCommandProvider returns the name itself.
  /// </summary>
  public interface IDbCommands {
    //Accessors
    string Command( string commandName );
  }

  /// <summary>
  /// Groups command providers by name; callers test Contains before Commands.
  /// </summary>
  public interface IDbCommandsFactory {
    bool    Contains( string commandGroup );
    IDbCommands  Commands( string commandGroup );
  }

  /// <summary>
  /// Carries the database type key used to look up DbProviders, together with the connection string
  /// passed to the provider.
  /// </summary>
  public interface IConnectionInfo {
    string    DBType { get; }
    string    ConnectionString { get; }
    /// <summary>
    /// The flag names and values are interpreted by the implementation.
    /// </summary>
    void      SetFlag(string flagName, object flagValue);
  }

  /// <summary>
  /// Lets a data adapter be given the WorkingSet that supplies its command parameter values.
  /// </summary>
  public interface IDataAdapterExtensions {
    void SetWorkingSet(WorkingSet ws);
  }
}
