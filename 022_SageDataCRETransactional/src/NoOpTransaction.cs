/*
 * A transaction that touches no data but tracks its mode: construction opens it, and Commit or
 * Rollback only set the mode to committed or rolled back.
 */
using System;

namespace Sage.Data.CRE.Transactional
{
	public sealed class NoOpTransaction : IDataTransaction
	{
		private IDataConnection m_con;
		private TransactionMode m_mode;
		public NoOpTransaction(IDataConnection con)
		{
			this.m_con = con;
			this.m_mode = TransactionMode.tmClosed;
			// A null connection throws before the mode reaches tmOpen.
			if (this.m_con == null)
			{
				throw new ArgumentException("NoOpTransaction requires a connection object.");
			}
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
			this.m_mode = TransactionMode.tmCommitted;
		}
		public void Rollback()
		{
			this.m_mode = TransactionMode.tmRolledBack;
		}
	}
}
