/*
 * Runs a transaction on a data folder through the xio calls, using the connection's transaction
 * group. The constructor needs both a connection and a folder, and it starts the transaction.
 * Commit and Rollback first ask tsio_is_in_transaction whether the group is in a transaction. They
 * then end it with the matching xio call and record the outcome in the mode. Status values go to
 * CheckStatus as ints.
 */
using System;

namespace Sage.Data.CRE.Transactional
{
	public sealed class XioTransaction : IDataTransaction
	{
		private IDataConnection m_con;
		private IVirtualDataFolder m_df;
		private TransactionMode m_mode;
		/// <summary>
		/// Each access reads Handle again from the folder, so the pointer follows the folder's
		/// current handle.
		/// </summary>
		private unsafe void* DataFolder
		{
			get
			{
				return (void*)this.m_df.Handle;
			}
		}
		public unsafe XioTransaction(IDataConnection con, IVirtualDataFolder df)
		{
			this.m_con = con;
			this.m_df = df;
			this.m_mode = TransactionMode.tmClosed;
			// If either argument is null, no native call is made and ArgumentException is thrown
			// with the mode still tmClosed.
			if (this.m_con != null && this.m_df != null)
			{
				short group = (short)this.m_con.TransactionGroup;
				int status = Module.xio_start_transaction(this.DataFolder, group);
				string message = "Error starting transaction";
				// Mode becomes open only after the start status has gone to CheckStatus.
				Module.CheckStatus(status, 0, false, message, "");
				this.m_mode = TransactionMode.tmOpen;
				return;
			}
			throw new ArgumentException();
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
		public unsafe void Commit()
		{
			if (this.m_mode == TransactionMode.tmOpen)
			{
				this.m_mode = TransactionMode.tmClosed;
			}
			short group = (short)this.m_con.TransactionGroup;
			if (Module.tsio_is_in_transaction(group))
			{
				int status = Module.xio_commit_transaction(this.DataFolder, group);
				string message = "Error committing transaction";
				Module.CheckStatus(status, 0, false, message, "");
				this.m_mode = TransactionMode.tmCommitted;
				return;
			}
			throw new InvalidOperationException("May only commit when a transaction is in progress.");
		}
		public unsafe void Rollback()
		{
			// As in Commit, an open mode becomes closed before the group check, so a failed check
			// leaves it closed.
			if (this.m_mode == TransactionMode.tmOpen)
			{
				this.m_mode = TransactionMode.tmClosed;
			}
			short group = (short)this.m_con.TransactionGroup;
			if (Module.tsio_is_in_transaction(group))
			{
				int status = Module.xio_rollback_transaction(this.DataFolder, group);
				string message = "Error rolling back transaction";
				Module.CheckStatus(status, 0, false, message, "");
				this.m_mode = TransactionMode.tmRolledBack;
				return;
			}
			throw new InvalidOperationException("May only rollback when a transaction is in progress.");
		}
	}
}
