/*
 * Runs a transaction through the tsio calls for the connection's transaction group. The
 * constructor starts it. Commit or Rollback check that the group is in a transaction, end it and
 * record the outcome in the mode. Each native status goes to CheckShortStatus with an error
 * message.
 */
using System;

namespace Sage.Data.CRE.Transactional
{
	public sealed class TsioTransaction : IDataTransaction
	{
		private IDataConnection m_con;
		private TransactionMode m_mode;
		public TsioTransaction(IDataConnection con)
		{
			this.m_con = con;
			this.m_mode = TransactionMode.tmClosed;
			// A null connection is rejected before any native call, so the mode stays tmClosed.
			if (this.m_con == null)
			{
				throw new ArgumentException();
			}
			string message;
			short status;
			short group = (short)this.m_con.TransactionGroup;
			status = Module.tsio_start_transaction(false, group);
			message = "Error starting transaction";
			// Mode becomes open only after the start status has gone to CheckShortStatus.
			Module.CheckShortStatus((int)status, 0, false, message, "");
			this.m_mode = TransactionMode.tmOpen;
		}
		public IDataConnection Connection
		{
			get
			{
				return this.m_con;
			}
		}
		public TransactionMode Mode
		{
			get
			{
				return this.m_mode;
			}
		}
		public void Commit()
		{
			// An open mode turns to closed first, so if the group is not in a transaction the
			// object is left closed when the exception is thrown.
			if (this.m_mode == TransactionMode.tmOpen)
			{
				this.m_mode = TransactionMode.tmClosed;
			}
			short group = (short)this.m_con.TransactionGroup;
			if (Module.tsio_is_in_transaction(group))
			{
				string message;
				short status = Module.tsio_commit_transaction(false, group);
				message = "Error committing transaction";
				Module.CheckShortStatus((int)status, 0, false, message, "");
				// Committed is set only after CheckShortStatus returns.
				this.m_mode = TransactionMode.tmCommitted;
				return;
			}
			throw new InvalidOperationException("May only commit when a transaction is in progress.");
		}
		public void Rollback()
		{
			if (this.m_mode == TransactionMode.tmOpen)
			{
				this.m_mode = TransactionMode.tmClosed;
			}
			short group = (short)this.m_con.TransactionGroup;
			if (Module.tsio_is_in_transaction(group))
			{
				string message;
				short status = Module.tsio_rollback_transaction(false, group);
				message = "Error rolling back transaction";
				Module.CheckShortStatus((int)status, 0, false, message, "");
				this.m_mode = TransactionMode.tmRolledBack;
				return;
			}
			throw new InvalidOperationException("May only rollback when a transaction is in progress.");
		}
	}
}
