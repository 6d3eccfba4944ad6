/*
 * Describes one open database transaction: the transaction object, the provider it came from, an
 * id, the Windows account name at creation, a last-access time and a timeout in minutes. The
 * static constructor replaces the default timeout of -1 with 8 before any instance exists, so
 * every new instance starts with 8 minutes.
 */
using System;
using System.Data;
using System.Security.Principal;
using System.Timers;

using Sage.Diagnostics;

namespace Sage.Data.AOF {
  internal class TransactionInfo {

    /// <summary>
    /// Constructor: initialize the transaction info struct.
    /// </summary>
    /// <param name="transaction">database transaction to store</param>
    ///
    public TransactionInfo(IDbTransaction transaction, IDataAccessProvider provider) {
      ArgumentValidator.ValidateNonNullReference(transaction, "transaction", this.GetType().Name);
      ArgumentValidator.ValidateNonNullReference(provider, "provider", this.GetType().Name);

      _transaction = transaction;
      _provider = provider;
    }

    /// <summary>
    ///   properties
    /// </summary>
    public int Id {
      get {
        return _id;
      }

      // The id stays -1 until a caller assigns one.
      set {
        _id = value;
      }
    }

    public IDbTransaction Transaction {
      get {
        return _transaction;
      }

      set {
        _transaction = value;
      }
    }

    public string Creator {
      get {
        return _creator;
      }
    }

    public DateTime LastAccessed {
      get {
        return _lastAccessed;
      }

      // This time starts at construction. The pool's monitor rolls back and removes the entry once
      // it is TransactionTimeout or more minutes in the past.
      set {
        _lastAccessed = value;
      }
    }

    public int TransactionTimeout {
      get {
        return _transactionTimeout;
      }

      // A value of -1 makes the pool's monitor skip this entry, so it never times out.
      set {
        _transactionTimeout = value;
      }
    }

    /// <summary>
    ///  read only properties
    /// </summary>
    public IDataAccessProvider Provider {
      get {
        return _provider;
      }
    }

    /// <summary>
    ///  private construction
    /// </summary>
    private TransactionInfo() {}

    /// <summary>
    ///  initialization
    /// </summary>
    static TransactionInfo() {
      LoadDefaultTransactionTimeout();
    }

    /// <summary>
    ///   sets the default database transaction timeout in minutes
    /// </summary>
    static private void LoadDefaultTransactionTimeout() {
      _defaultTransactionTimeout = 8;
    }

    /// <summary>
    /// Data members
    /// </summary>
    private int _id = -1;
    private int _transactionTimeout = _defaultTransactionTimeout;
    private IDbTransaction _transaction;
    /// <summary>
    /// Read once at construction from the current Windows identity, and shown in the pool's timeout
    /// warning.
    /// </summary>
    private string _creator = WindowsIdentity.GetCurrent().Name;
    private DateTime _lastAccessed = DateTime.Now;
    private IDataAccessProvider _provider;
    static private int _defaultTransactionTimeout = -1;
  }
}
