using System;
using System.ComponentModel;

using Sage.Diagnostics;

namespace Sage.AOF
{
	/// <summary>
	/// Tracks a single transaction and notifies listeners when it starts, is about to commit, commits or aborts
	/// </summary>
	public sealed class TransactionController
	{
		private bool _inTransaction;

		/// <summary>
		/// Default constructor
		/// </summary>
		public TransactionController()
		{
		}

		/// <summary>
		/// Starts a new transaction
		/// </summary>
		public void BeginTransaction()
		{
			if (_inTransaction)
			{
				String msg = StringTable.GetString("HaveActiveTransactionError");
				EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);
				throw new InvalidOperationException(msg);
			}

			_inTransaction = true;
			OnTransactionStarted();
		}

		/// <summary>
		/// Commits the active transaction if no listener cancels the commit
		/// </summary>
		public void CommitTransaction()
		{
			// CanCommitTransaction throws when no transaction is active, so committing outside a
			// transaction raises that error rather than UnableToCommitTransaction.
			if (CanCommitTransaction())
			{
				OnTransactionCommitted();
				// The flag is cleared only after the commit handlers return. If a handler throws,
				// the transaction stays active.
				_inTransaction = false;
			}
			else
			{
				String msg = StringTable.GetString("UnableToCommitTransaction");
				EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);
				throw new InvalidOperationException(msg);
			}
		}

		/// <summary>
		/// Aborts the active transaction
		/// </summary>
		public void AbortTransaction()
		{
			MakeSureWeAreInATransaction();
			OnAbortTransaction();
			// As with commit, an exception thrown by an abort handler leaves the transaction
			// marked active.
			_inTransaction = false;
		}

		/// <summary>
		/// Fired when a transaction has been started
		/// </summary>
		public event EventHandler TransactionStarted;

		/// <summary>
		/// Fired before a commit; listeners may cancel the commit
		/// </summary>
		public event CancelEventHandler CanCommit;

		/// <summary>
		/// Fired when a transaction has been committed
		/// </summary>
		public event EventHandler TransactionCommitted;

		/// <summary>
		/// Fired when a transaction has been aborted
		/// </summary>
		public event EventHandler TransactionAborted;

		private void OnTransactionStarted()
		{
			if (TransactionStarted != null)
			{
				TransactionStarted(this, new EventArgs());
			}
		}

		/// <summary>
		/// Asks the listeners whether the active transaction can be committed
		/// </summary>
		/// <returns>True if no listener cancelled the commit, false otherwise</returns>
		public bool CanCommitTransaction()
		{
			MakeSureWeAreInATransaction();

			bool canCommit = true;
			if (CanCommit != null)
			{
				CancelEventArgs args = new CancelEventArgs(false);
				// Every handler receives the same args object, so any one handler can veto the
				// commit and a later handler can reset the flag.
				CanCommit(this, args);
				canCommit = !args.Cancel;
			}
			return canCommit;
		}

		private void OnTransactionCommitted()
		{
			if (TransactionCommitted != null)
			{
				TransactionCommitted(this, new EventArgs());
			}
		}

		private void OnAbortTransaction()
		{
			if (TransactionAborted != null)
			{
				TransactionAborted(this, new EventArgs());
			}
		}

		private void MakeSureWeAreInATransaction()
		{
			if (!_inTransaction)
			{
				String msg = StringTable.GetString("TransactionRequiredError");
				EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);
				throw new InvalidOperationException(msg);
			}
		}
	}
}
