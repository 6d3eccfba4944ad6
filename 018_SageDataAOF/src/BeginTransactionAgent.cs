/*
 * Starts a database transaction on the agent's connection and records it in the working set. The
 * transaction name maps to the integer ID from the accessor, and a derived key maps to the
 * connection info. Activation validates the name, applies the base agent's queued working-set
 * changes, rejects a name already present, then begins the transaction.
 */
using System;
using System.Data;
using System.ComponentModel;
using System.Globalization;

using Diagnostics = Sage.Diagnostics;

namespace Sage.Data.AOF
{
	#region BeginTransactionAgent
	/// <summary>
	/// Begins a database transaction and stores its ID and connection in the working set.
	/// </summary>
	[DescriptionAttribute("Begins a database transaction"), CategoryAttribute("Data")]
	public class BeginTransactionAgent : DataAgentBase
	{
		public BeginTransactionAgent() 
		{}

		public BeginTransactionAgent(string transactionName)
		{
			this.TransactionName = transactionName;
		}

		protected override void OnActivate() 
		{
			#region Parameter Validation
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.TransactionName, "TransactionName", this.GetType().Name);
			#endregion

			base.OnActivate();

			// Create an accessor and start the transaction
			if (workingSet.Contains(this.TransactionName))
			{
				throw new Exception(String.Format(
					CultureInfo.CurrentCulture,
					Sage.Data.AOF.StringTable.GetString("WorkingSetContainsTransaction"),
					this.TransactionName));
			}

			DataAccessor accessor = new DataAccessor(DataConnection);

			int tran = 0;
			// Testing the flag instead of IsoLevel means that explicitly assigning Unspecified
			// still uses the overload that takes a level.
			if (_isoLevelSpecified)
				tran = accessor.BeginTransaction(IsoLevel);
			else 
				tran = accessor.BeginTransaction();
			
			this.workingSet.AddValue(TransactionName, tran);
			// The key is the name plus "Connection", for example "Tran1Connection";
			// DataAgentBase.Accessor needs both entries to join this transaction.
			this.workingSet.AddValue(WorkingSetTransactionConnectionKey, this.DataConnection);
		}


		#region Members
		private bool _isoLevelSpecified = false;
		private IsolationLevel _isoLevel = IsolationLevel.Unspecified; // use DB default 
		#endregion

		#region Properties
		[DescriptionAttribute("A desired isolation level for the transaction, if supported by the database provider")]
		public IsolationLevel IsoLevel
		{
			get { return _isoLevel; }
			set 
			{
				_isoLevel = value;
				_isoLevelSpecified = true;
			}
		}
		#endregion
	}
	#endregion
}
