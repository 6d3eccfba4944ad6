/*
 * Commits the transaction named by TransactionName, then removes its ID and connection entries
 * from the working set.
 */
using System.ComponentModel;

using Diagnostics = Sage.Diagnostics;

namespace Sage.Data.AOF
{
	#region CommitTransactionAgent
	/// <summary>
	/// Commits a database transaction and removes it from the working set.
	/// </summary>
	[DescriptionAttribute("Commits a database transaction"), CategoryAttribute("Data")]
	public class CommitTransactionAgent : DataAgentBase
	{
		public CommitTransactionAgent() 
		{}

		public CommitTransactionAgent(string transactionName)
		{
			this.TransactionName = transactionName;
		}

		protected override void OnActivate() 
		{
			base.OnActivate();
			// Removal comes after the commit, so a failing commit leaves both entries in place for
			// a rollback to find.
			this.Accessor.CommitTransaction();
			workingSet.RemoveValue(this.TransactionName);
			workingSet.RemoveValue(this.WorkingSetTransactionConnectionKey);
		}
	}
	#endregion
}
