using System.Data;
using Sage.Diagnostics;

namespace Sage.Data.CRE
{
  /// <summary>
  /// This class represents the connection information that will be stored
  /// in the connection pool for a connection.
  /// </summary>
  public class ConnectionPoolInfo
  {
    /// <summary>
    /// Changed only while the pool lock is held.
    /// </summary>
    bool _inUse;
    private IDbConnection _connection;
    /// <summary>
    /// Set when RemoveConnections finds the connection in use; ReleaseConnection then closes it.
    /// </summary>
    private bool _closeOnRelease = false;

    // Creates and initializes an instance of the ConnectionPoolInfo class.
    public ConnectionPoolInfo(IDbConnection connection)
    {
      ArgumentValidator.ValidateNonNullReference(
        connection, "connection", GetType().Name);
      
      _connection = connection;
    }

    // Gets or sets a flag indicating whether the connection is in use.
    public bool InUse
    {
      get { return _inUse; }
      set { _inUse = value; }
    }
    
    public bool CloseOnRelease
    {
      get { return _closeOnRelease; }
      set { _closeOnRelease = value; }
    }

    // Gets the underlying connection object.
    public IDbConnection Connection
    {
      get { return _connection; }
    }
  }
}
