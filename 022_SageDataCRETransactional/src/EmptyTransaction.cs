/*
 * A transaction that holds a connection and does nothing else: mode stays tmUninitialized, and
 * Commit and Rollback leave all state unchanged.
 */
namespace Sage.Data.CRE.Transactional
{
	public sealed class EmptyTransaction : IDataTransaction
	{
		private IDataConnection m_con;
		private TransactionMode m_mode;
		public EmptyTransaction(IDataConnection con)
		{
			this.m_con = con;
			this.m_mode = TransactionMode.tmUninitialized;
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
		}
		public void Rollback()
		{
		}
	}
}
