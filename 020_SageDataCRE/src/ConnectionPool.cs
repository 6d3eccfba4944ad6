using System;
using System.Collections;
using System.Data;
using System.Threading;
using System.Text.RegularExpressions;

using Sage.AOF;
using Sage.Data.AOF;
using Sage.Diagnostics;

namespace Sage.Data.CRE
{
  /// <summary>
  /// Provides connection pooling for CRE IDbConnection objects.
  /// </summary>
  /// <remarks>All instances of this class share one pool of connections.</remarks>
  public class ConnectionPool
  {
    // Creates and initializes a new instance of the ConnectionPool class.
    public ConnectionPool()
    { }

    // Get a connection for a particular connection string.
    public IDbConnection GetConnection(string connectionString)
    {
      // Null or empty strings are rejected before the pool is locked.
      ArgumentValidator.ValidateNonEmptyString(connectionString, "connectionString", GetType().Name);

      IDbConnection connection = null;
      // The whole lookup and any new open run under the single static lock, so a slow Open blocks
      // every other pool caller.
      lock (_pool)
      {
        // if we find a non-used connection with the connection string
        // then use that one
        if (_pool.ContainsKey(connectionString))
        {
          ArrayList connections = (ArrayList)_pool[connectionString];

          foreach (ConnectionPoolInfo connectionPoolInfo in connections)
          {
            // Only idle connections that are still open are reused; closed entries stay until
            // release or cleanup removes them.
            if (!connectionPoolInfo.InUse && connectionPoolInfo.Connection.State == ConnectionState.Open)
            {
              connectionPoolInfo.InUse = true;
              connection = connectionPoolInfo.Connection;
              break;
            }
          }
        }

        // if we didn't find a non-used connection
        // then create a new one
        if (connection == null)
        {
          // A newly opened connection is not added to the list here; it joins the pool only when
          // it is first released.
          connection = new tsDbConnection();
          connection.ConnectionString = connectionString;
          connection.Open();
        }
      }

      return connection;
    }

    // Release a connection.
    public void ReleaseConnection(IDbConnection connection)
    {
      ArgumentValidator.ValidateNonNullReference(
        connection, "connection", GetType().Name);

      string connectionString = connection.ConnectionString;
      // Connections whose string contains pool=false, in any case, are closed and disposed rather
      // than kept.
      bool canConnectionBePooled = ConnectionCanBePooled(connectionString);

      if (canConnectionBePooled == true)
      {
        lock (_pool)
        {
          if (!_pool.ContainsKey(connectionString))
          {
            _pool.Add(connectionString, new ArrayList());
          }

          ConnectionPoolInfo info = null;
          ArrayList connections = (ArrayList)_pool[connectionString];

          // locate the connection in the list and set the InUse
          // flag to false.
          foreach (ConnectionPoolInfo connectionPoolInfo in connections)
          {
            if (connectionPoolInfo.Connection == connection)
            {
              connectionPoolInfo.InUse = false;

              // if the connection should be closed then do so
              if (connectionPoolInfo.CloseOnRelease == true)
              {
                connection.Close();
              }

              info = connectionPoolInfo;

              if (connection.State == ConnectionState.Open)
                break;
              else
              {
                // Remove the connection if it is closed.
                connections.Remove(connectionPoolInfo);
                break;
              }
            }
          }

          // if the connection isn't in the list and is open
          // add it, otherwise just ignore it...
          if (info == null && connection.State == ConnectionState.Open)
          {
            info = new ConnectionPoolInfo(connection);
            ((ArrayList)_pool[connectionString]).Add(info);
          }
        }
      }
      else
      {
        CloseConnection(connection);
      }
    }

    // Release all connections in the pool for this connection string.
    public void RemoveConnections(string connectionString)
    {
      ArgumentValidator.ValidateNonEmptyString(connectionString, "connectionString", GetType().Name);

      lock (_pool)
      {
        if (_pool.ContainsKey(connectionString))
        {
          ArrayList connections = (ArrayList) _pool[connectionString];
          
          // Iterates backwards so RemoveAt does not shift entries not yet visited.
          for (int i = connections.Count - 1; i >= 0; i--)
          {
            ConnectionPoolInfo connectionPoolInfo = connections[i] as ConnectionPoolInfo;
            if (connectionPoolInfo != null)
            {
              if (connectionPoolInfo.InUse)
              {
                connectionPoolInfo.CloseOnRelease = true;
              }
              else
              {
                connections.RemoveAt(i);
                CloseConnection(connectionPoolInfo.Connection);
              }
            }
          }

          // if we removed all of the pooled connections
          // then remove the entry as well
          if (connections.Count == 0)
          {
            _pool.Remove(connectionString);
          }
        }
      }
    }


    /// <summary>
    /// Static, so every ConnectionPool instance shares one pool keyed by connection string.
    /// </summary>
    private static SortedList _pool = new SortedList();
    /// <summary>
    /// Runs CleanPool every 300000 ms (five minutes), first after the same delay, on a thread-pool
    /// thread.
    /// </summary>
    private static Timer _cleanPoolTimer = new Timer(new TimerCallback(CleanPool), null, 300000, 300000);


    // Determine if the connection string allows for connection pooling.
    private static bool ConnectionCanBePooled(string connectionString)
    {
      bool canBePooled = true;

      // Lower-casing makes the match case-insensitive, so "Pool=False" also disables pooling.
      if (connectionString.ToLower(Thread.CurrentThread.CurrentCulture).IndexOf("pool=false") >= 0)
      {
        canBePooled = false;
      }

      return canBePooled;
    }
  
    // Determine if the connection should be removed from the
    // connection pool if it is not in-use.
    private static bool AutoRemoveConnection(string connectionString)
    {
      bool autoRemoveConnection = true;

      if (connectionString.ToLower(Thread.CurrentThread.CurrentCulture).IndexOf("autoremove=false") >= 0)
      {
        autoRemoveConnection = false;
      }

      return autoRemoveConnection;
    }

    // Periodically cleans the connection pools by removing unneeded connections.
    internal static void CleanPool(object state)
    {
      lock (_pool)
      {
        // Walks backwards because empty entries are removed by index.
        for (int i = _pool.Count - 1; i >= 0; i--)
        {
          ArrayList connections = (ArrayList) _pool.GetByIndex(i);
          CleanActiveConnections((string) _pool.GetKey(i), connections);

          // if we removed all of the pooled connections
          // then remove the entry as well
          if (connections.Count == 0)
          {
            _pool.RemoveAt(i);
          }
        }
      }
    }

    // Cleans an active pool of connections.
    private static void CleanActiveConnections(string connectionString, ArrayList activeConnections)
    {
      // Strings containing autoremove=false are never cleaned by the timer.
      if (AutoRemoveConnection(connectionString) == true)
      {
        bool closeAllConnections = ConnectionsShouldBeClosed(connectionString);

        for (int i = activeConnections.Count - 1; i >= 0;  i--)
        {
          ConnectionPoolInfo info = (ConnectionPoolInfo) activeConnections[i];
          if (info.InUse == false)
          {
            // Idle connections are dropped when closed or broken, or all idle ones when the
            // working set now points at another database for this provider.
            if (info.Connection.State == ConnectionState.Closed || 
              info.Connection.State == ConnectionState.Broken || (closeAllConnections && !info.InUse))
            {
              activeConnections.RemoveAt(i);
              CloseConnection(info.Connection);
            }
          }
        }
      }
    }

    // Closes the connection regardless of state.
    private static void CloseConnection(IDbConnection connection)
    {
      // Close only when open; Dispose is always called.
      if (connection.State == ConnectionState.Open)
      {
        connection.Close();
      }

      connection.Dispose();
    }

    // Checks the concurrency of the 3 connection types to determine if they are mixed
    // or different from the connectionString provided.
    private static bool ConnectionsShouldBeClosed(string connectionString)
    {
      // True when any of the three cached connection infos has a different dbq than this string
      // for the same provider.
      return !CachedDatabaseIsCurrent(
        WorkingSetConnectionKeys.AccountingConnection, 
        "provider=Accounting Data", 
        connectionString) 
        || 
        !CachedDatabaseIsCurrent(
        WorkingSetConnectionKeys.EstimatingEstimateConnection, 
        "provider=Estimating Estimate", 
        connectionString) 
        || 
        !CachedDatabaseIsCurrent(
        WorkingSetConnectionKeys.EstimatingDatabaseConnection, 
        "provider=Estimating Database", 
        connectionString);
    }

    // Checks to see if the connection has changed.
    private static bool CachedDatabaseIsCurrent(
      string workingSetKey,
      string providerKey,
      string connectionString)
    {
      bool isCurrent = true;
      WorkingSet workingSet = new WorkingSet();
      // Reports current unless the key exists and this string has the matching provider text; the
      // provider match is case-sensitive.
      if (workingSet.Contains(workingSetKey) && connectionString.IndexOf(providerKey) >= 0)
      {
        string cachedDatabase = string.Empty;
        string connectionDatabase = string.Empty;
        // Takes the first dbq=...; token from each string. Strings without one compare as empty,
        // and the comparison ignores case.
        Regex regex = new Regex(@"dbq=[^;]+;");

        MatchCollection matches = regex.Matches(((IConnectionInfo) workingSet.GetValue(workingSetKey)).ConnectionString);
        if (matches.Count >= 1)
          cachedDatabase = matches[0].Value;

        matches = regex.Matches(connectionString);
        if (matches.Count >= 1)
          connectionDatabase = matches[0].Value;

        isCurrent = (String.Compare(cachedDatabase, connectionDatabase, true, Thread.CurrentThread.CurrentCulture) == 0);
      }

      return isCurrent;
    }
  }
}
