namespace Sage.Data.CRE
{
  using System;
  using System.Data;

  /// <summary>
  /// This class works with the consitent IDbDataAdapter, affectionately known as fat/dumb, as opposed
  /// to the thread/thin IDbDataReader.
  /// </summary>
  public class PervasiveAccessProvider : Sage.Data.AOF.DataAccessProvider
  {
    /// <summary>
    /// The pool state is static, so every provider instance shares the same connections.
    /// </summary>
    private ConnectionPool _connectionPool = new ConnectionPool();

    /// <summary>Default constructor</summary>
    public PervasiveAccessProvider()
    {			
    }

    #region DataAccessProvider implementation

    /// <seealso cref="Sage.Data.AOF.DataAccessProvider.CreateConnection"/>
    protected override IDbConnection CreateConnection(string connectionString)
    {
      IDbConnection connection = _connectionPool.GetConnection(connectionString);

      // Handlers are added on every CreateConnection; tsDbConnection ignores a handler it already
      // holds, so a pooled connection handed out again raises these events once.
      if (connection is tsDbConnection)
      {
        ((tsDbConnection) connection).ConnectionRefreshed += new ConnectionRefreshedHandler(tsDbConnection_ConnectionRefreshed);
        ((tsDbConnection) connection).TableChanged += new TableChangedHandler(tsDbConnection_TableChanged);
      }

      return connection;
    }

    /// <seealso cref="Sage.Data.AOF.DataAccessProvider.CreateDataAdapter"/>
    protected override IDbDataAdapter CreateDataAdapter(IDbCommand selectCommand)
    {
      IDbDataAdapter adapter = new tsDbDataAdapter();
      adapter.SelectCommand = selectCommand;

      return adapter;
    }

    /// <seealso cref="Sage.Data.AOF.DataAccessProvider.BuildUpdateCommands"/>
    protected override void BuildUpdateCommands(IDbDataAdapter adapter)
    {
      tsDbCommandBuilder builder = new tsDbCommandBuilder();
      builder.DataAdapter = (tsDbDataAdapter) adapter;
    }

    /// <seealso cref="Sage.Data.AOF.DataAccessProvider.FillDataSet"/>
    protected override DataSet FillDataSet(IDbCommand command)
    {
      int recordsAffected;
      // The command must be a tsDbCommand, or the cast throws; the affected-record count is
      // discarded.
      DataSet dataSet = (DataSet)((tsDbCommand) command).Execute(out recordsAffected);

      return dataSet;
    }

    /// <summary>Return a Connection to the connection pool or let it go.</summary>
    /// <remarks>
    /// If a transaction is active do not release the connection. This prevents
    /// a bug in Btrieve Isolated Transactions where the transaction SQL is applied
    /// to the connection object, and they stay open until the transaction is completed.
    /// </remarks>
    public override void ReleaseConnection(IDbConnection connection)
    {
      // don't release the connection if there is an active transaction
      if (HaveActiveTransaction() == false)
      {
        _connectionPool.ReleaseConnection(connection);
      }
    }

    /// <summary>Cache database updates until EndUpdate is called.</summary>
    public override void BeginUpdate(IDbConnection connection)
    {
      // The StartTableCaching must be called for the calls 
      // to RefreshTable to be actually preformed.
      tsDbConnection tsConnection = connection as tsDbConnection;
      if (tsConnection != null)
      {
        // Connections of other types are ignored here.
        tsConnection.StartTableCaching();
      }
    }

    /// <summary>Perform all cached database updates.</summary>
    public override void EndUpdate(IDbConnection connection)
    {
      // The StopTableCaching must be called for the calls
      // to RefreshTable to be actually preformed.
      tsDbConnection tsConnection = connection as tsDbConnection;
      if (tsConnection != null)
      {
        tsConnection.StopTableCaching();
      }
    }

    /// <summary/>
    public override event Sage.Data.AOF.RefreshDataHandler RefreshData;

    /// <summary/>
    public override event Sage.Data.AOF.DatabaseTableChangedHandler TableChanged;

    #endregion

    /// <summary>
    /// Removes all open connections from the connection pool.
    /// </summary>
    public void RemoveConnections(string connectionString)
    {
      _connectionPool.RemoveConnections(connectionString);
    }

    #region Event Handlers

    private void tsDbConnection_ConnectionRefreshed(object sender, EventArgs e)
    {
      // Raised with this provider as the source, not the connection.
      if (RefreshData != null)
        RefreshData(this);
    }

    private void tsDbConnection_TableChanged(object sender, string tableName)
    {
      if (TableChanged != null)
        TableChanged(sender, tableName);
    }

    #endregion
  }
}
