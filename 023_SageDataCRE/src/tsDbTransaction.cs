/*
 * Wraps the transaction object that the connection's DataBridge hands out. BeginTransaction must
 * run first, because it fetches and starts that object; Commit and Rollback only forward to it and
 * would meet a null _transaction before then.
 */
namespace Sage.Data.CRE
{
	using System.Data;

	/// <summary>
	/// A transaction on a tsDbConnection, run by the bridge's ITSTransaction.
	/// </summary>
	public class tsDbTransaction : IDbTransaction
	{
		private tsDbConnection _connection = null;
		private ITSTransaction _transaction = null;

		public void BeginTransaction(tsDbConnection connection)
		{
			_connection = connection;
			_transaction = connection.DataBridge.GetTransaction();
			_transaction.BeginTransaction();
		}

		public void Commit()
		{
			_transaction.CommitTransaction();
		}

		public void Rollback()
		{
			_transaction.RollbackTransaction();
		}

		public IDbConnection Connection
		{
			get { return _connection; }
		}

		public IsolationLevel IsolationLevel
		{
			get { return IsolationLevel.Unspecified; }
		}

		public void Dispose()
		{
		}
	}
}
