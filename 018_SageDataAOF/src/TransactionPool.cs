using System;
using System.Collections;
using System.Data;
using System.Globalization;
using System.Threading;

using Sage.Diagnostics;

namespace  Sage.Data.AOF {
  /// <summary>
  /// Process-wide pool of open transactions keyed by integer id, with a timer that rolls back
  /// entries left idle too long.
  /// </summary>
  internal class TransactionPool
  {
    /// <summary>
    /// private constructor
    /// </summary>
    TransactionPool() {}

    /// <summary>
    ///   query transaction pool for containment of a given target transaction
    /// </summary>
    /// <param name="transactionId">transaction Id of target transaction</param>
    public static bool Contains(int transactionId) {
      // This read takes the same lock as the other members, since SortedList is not safe for
      // a read during a concurrent write.
      lock(typeof(TransactionPool)) {
        return _pool.Contains(transactionId);
      }
    }

    /// <summary>
    /// Add: adds a transaction to the pool of transactions
    /// </summary>
    /// <param name="info">transaction information associated with the session</param>
    /// <returns>The id corresponding to the session</returns>
    public static int Add(TransactionInfo info){
      // check parameter
      ArgumentValidator.ValidateNonNullReference(info, "info", "TransactionPool");

      int transactionId = 0;

      lock(typeof(TransactionPool)) {
        // Starting at Count+1 and probing upward finds a free id. For example, with ids {1,3},
        // Count is 2, 3 is taken, so 4 is used. Ids can be reused once an entry is removed.
        transactionId = _pool.Count + 1;
        while ( _pool.ContainsKey(transactionId) )
          ++transactionId;

        info.Id = transactionId;
        _pool.Add(transactionId, info);
      }
      return transactionId;
    }

    /// <summary>
    /// RemoveTransaction: removes a transaction from the pool of transactions
    /// </summary>
    /// <param name="transactionId">id of the transaction to remove</param>
    public static IDbTransaction RemoveTransaction(int transactionId) {
      IDbTransaction transaction = null;
      lock(typeof(TransactionPool)) {
        if ( _pool.ContainsKey(transactionId) ) {
          // Only the entry is removed; the caller owns the returned transaction and must commit or
          // roll it back.
          transaction = ((TransactionInfo) _pool[transactionId]).Transaction;
          _pool.Remove(transactionId);
        }
      }
      return transaction;
    }

    /// <summary>
    /// GetTransaction: finds a transaction in the pool and returns the transaction
    /// </summary>
    /// <param name="transactionId">id of the transaction to retrieve</param>
    /// <returns>the TransactionInfo corresponding to the id</returns>
    public static TransactionInfo GetTransactionInfo(int transactionId) {
      TransactionInfo info = null;
      lock(typeof(TransactionPool)) {
        if ( _pool.Contains(transactionId) ) {
          info = (TransactionInfo) _pool[transactionId];
          // Guards against a null value stored under a present key, which is reported separately
          // from a missing id.
          if ( info == null ) {
            string message = String.Format(CultureInfo.CurrentCulture, StringTable.GetString("FailedToRetrieveTransactionInfoFormat"), transactionId);
            throw new DataException(message);
          }
        } else {
          string message = String.Format(CultureInfo.CurrentCulture, StringTable.GetString("TransactionNotFoundErrorFormat"), transactionId);
          throw new DataException(message);
        }
      }
      return info;
    }

    /// <summary>
    /// TransactionMonitor: Rolls back and removes timed out transactions from the transaction pool
    /// </summary>
    /// <param name="state">unused timer state</param>
    private static void TransactionMonitor(object state) {
      ArrayList removalSet = null;

      lock (typeof(TransactionPool)) {
        foreach ( TransactionInfo info in _pool.Values ) {
          // check this transaction to see if it has timed out
          TimeSpan currentTimeSpan = new TimeSpan(DateTime.Now.Ticks);
          TimeSpan lastModifiedTimeSpan = new TimeSpan(info.LastAccessed.Ticks);
          TimeSpan difference = currentTimeSpan - lastModifiedTimeSpan;

          // A timeout of -1 exempts the transaction from automatic rollback.
          if ( info.TransactionTimeout == -1 )
            continue;

          if ( difference.TotalMinutes >= info.TransactionTimeout ) {
            if ( removalSet == null )
              removalSet = new ArrayList();

            // Ids are gathered and removed after the loop because removing from the SortedList
            // while enumerating its Values throws.
            removalSet.Add(info.Id);

            // An exception from Rollback or ReleaseConnection is logged so that later entries are
            // still checked and this pass's removals are applied.
            // Connection is read before Rollback, which ADO.NET providers may leave as null.
            IDbConnection connection = info.Transaction.Connection;
            try {
              try {
                info.Transaction.Rollback();
              } finally {
                info.Provider.ReleaseConnection(connection);
              }
            } catch (Exception ex) {
              EventLogger.WriteMessage("Transaction Pool", ex.Message, MessageType.Warning);
            }

            String messageFormat = StringTable.GetString("TransactionTimeoutFormat");
            String message = String.Format(CultureInfo.CurrentCulture, messageFormat, info.Creator, info.LastAccessed);
            EventLogger.WriteMessage("Transaction Pool", message, MessageType.Warning);
          }
        }

        if ( removalSet != null ) {
          foreach ( int transactionId in removalSet ) {
            _pool.Remove(transactionId);
          }
        }
      }
    }

    private static SortedList _pool = new SortedList();
    // interval in milliseconds in which we evaluate outstanding transactions
    private static Timer _transactionMonitor = new Timer(new TimerCallback(TransactionMonitor), null, 300000, 300000);
  }
}
