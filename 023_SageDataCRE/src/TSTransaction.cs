/*
 * Wraps an IDataConnection so that it holds at most one open transaction at a time. Begin returns
 * false while one is open, and Commit or Rollback return false when none is open.
 */
using Sage.Data.CRE.Transactional;
using Sage.Data.CRE;

namespace Sage.Data.CRE
{
	public class TSTransaction : ITSTransaction
	{
		private IDataConnection _connection = null;
		private IDataTransaction _internalTransaction = null;

		public TSTransaction(IDataConnection connection)
		{
			_connection = connection;
		}

		public bool BeginTransaction()
		{
			if (_internalTransaction != null)
			{
				return false;
			}
			_internalTransaction = _connection.BeginTransaction();
			return true;
		}

		public bool CommitTransaction()
		{
			if (_internalTransaction != null)
			{
				_internalTransaction.Commit();
				// Clearing the field after commit lets BeginTransaction start a new transaction.
				_internalTransaction = null;
				return true;
			}
			else return false;
		}

		public bool RollbackTransaction()
		{
			if (_internalTransaction != null)
			{
				_internalTransaction.Rollback();
				_internalTransaction = null;
				return true;
			}
			else return false;
		}
	}
}
