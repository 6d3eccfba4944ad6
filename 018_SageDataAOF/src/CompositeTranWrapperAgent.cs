using System;
using System.Data;
using System.ComponentModel;
using Sage.AOF;

namespace Sage.Data.AOF
{
	/// <summary>
	/// This is intended to use with the composite object to set up
	/// transactions and to be able to handle the management of rollbacks in the case of errors during the execution
	/// of the set of agents to which it is subordinate.
	/// </summary>
	[CategoryAttribute("Data"), DescriptionAttribute("Composite that intended for use in wrapping transactions to handle exceptions thrown from the data layer to abort/rollback those transactions")]
	public class CompositeTranWrapperAgent : CompositeAgent
	{
		// If the user sets AutoCreateTransaction to true, then TransactionName will be used to create a working set value and the
		// agent with handle the creation and committing of that transaction itself.  If this value is false, then TransactionName
		// represents a working set transaction that must already exist by the time this agent is executed.
		#region Members
		private string _transactionName = "";
		private bool _autoCreateTransaction = true;
		#endregion


		public CompositeTranWrapperAgent()
		{
			// Every activation error is routed to the handler that rolls back the named
			// transaction.
			this.ActivationError += new OnActivateErrorEventHandler(this.OnActivationError);
		}


		#region CompositeAgent overrides
		protected override void OnActivate() 
		{
			// Parameters:
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.TransactionName, "TransactionName", this.GetType().Name);

			// With AutoCreateTransaction off, TransactionName must already name an open
			// transaction for rollback on error to find it.
			if (AutoCreateTransaction)
			{
				// Create and activate the transaction here to encapsulate all subsequent work:
				BeginTransactionAgent tran = new BeginTransactionAgent(this.TransactionName);
				tran.Activate(this.workingSet);

				// Ensure that all subordinate composite data agents are operating within this transaction unless overridden:
				foreach (IAgent agent in this.SubAgents)
				{
					// Only direct sub-agents with no transaction name are bound to this
					// transaction. Deeper agents and ones with their own name are left alone.
					if (agent is DataAgentBase)
					{
						DataAgentBase t_agent = (DataAgentBase)agent;

						if (t_agent.TransactionName == string.Empty || t_agent.TransactionName == null)
							t_agent.TransactionName = this.TransactionName;
					}
				}

				// Activate children and commit transaction...
				base.OnActivate();
				// The commit runs only when every sub-agent activated without throwing. A failure
				// goes to OnActivationError instead.
				CommitTransactionAgent committer =  new CommitTransactionAgent(this.TransactionName);
				committer.Activate(this.workingSet);
			}
			else
			{
				// No Transaction Management - Just activate the children...
				base.OnActivate();
			}
		}
		#endregion
		#region Properties
		/// <summary>
		/// Gets or sets the name of the transaction.
		/// </summary>
		/// <value>The name of the transaction.</value>
		[DescriptionAttribute("The name of the working set value that will be used to store the resulting Transaction ID")]
		public string TransactionName
		{
			get { return _transactionName; }
			set { _transactionName = value; }
		}


		/// <summary>
		/// Get or set whether to AutoCreate the transaction
		/// </summary>
		[DescriptionAttribute("Controls whether a transaction is automatically managed (begin & commit) by this agent")]
		public bool AutoCreateTransaction
		{
			get { return _autoCreateTransaction; }
			set { _autoCreateTransaction = value; }
		}
		#endregion


		private void OnActivationError(object sender, OnAgentErrorEventArgs args)
		{
			// Rollback happens only when the transaction ID is still present. After a successful
			// commit has removed it, there is nothing to roll back.
			if (this.TransactionName.Length > 0)
			{
				if (args.WorkingSet.Contains(this.TransactionName))
				{
					Diagnostics.ArgumentValidator.ValidateNonNullReference(this.workingSet.GetValue(this.TransactionName),
						"TransactionName", this.GetType().Name);

					// A direct (int) cast is used here, so the stored ID must be a boxed int. The
					// Accessor property's Convert.ToInt32 is more lenient.
					DataAccessor accessor = new DataAccessor(
						(IConnectionInfo)this.workingSet.GetValue(DataAgentBase.GetWorkingSetConnectionKeyForTransactionName(this.TransactionName)), 
						(int)this.workingSet.GetValue(this.TransactionName));

					accessor.RollbackTransaction();
				
					// Both entries are removed after rollback, so the name can be reused by a
					// later begin.
					args.WorkingSet.RemoveValue(this.TransactionName);
					args.WorkingSet.RemoveValue(DataAgentBase.GetWorkingSetConnectionKeyForTransactionName(this.TransactionName));

					// Log error if possible.
					string eventLogComponent;
					// A failure while logging is swallowed so that it cannot mask the rethrow
					// below.
					try
					{
						eventLogComponent = string.Format("Activation error in {0}", this.GetType().Name);
						if (this.GetType().Name != this.InstanceName)
						{
							eventLogComponent += string.Format("({0})", this.InstanceName);
						}
					
						Diagnostics.EventLogger.WriteMessage(this.GetType().ToString(), eventLogComponent, Sage.Diagnostics.MessageType.Error);
					} 
					catch
					{}

					// Get innermost exception for report
					Exception innerException = args.Error;
					// The message uses the innermost cause, while the full original chain is kept
					// as the inner exception.
					while (innerException.InnerException != null)
						innerException = innerException.InnerException;

					throw new DataException(string.Format(StringTable.GetString("TransactionFailed"), innerException.Message), args.Error);
				}
			}
		}
	}
}
