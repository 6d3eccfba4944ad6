using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using Sage.AOF;

using Diagnostics = Sage.Diagnostics;

namespace Sage.Data.AOF
{
	#region DataAgentBase
	/// <summary>
	/// DataAgents are used to execute commands against underlying databases.  These commands are issued by
	/// using a named command group and command that correspond to commands defined in the back end database.
	/// </summary>
	public class DataAgentBase : Agent
	{
		#region Constructors
		public DataAgentBase() {}
		#endregion


		#region Agent overrides
		/// <summary>
		/// Typicaly Agents do not need to expose values for adding working set values since they are agnostic
		/// to the working set and the operations they perform on it.  But for DataAgents it makes sense to
		/// add values to the working set prior to the execution of the an agent itself due to the need for 
		/// a composite agent in the hierarchy to obtain the connection information prior to the agent being
		/// executed.  This method provides the solution to construct a DataAgent with values that will
		/// be added to the working set "That is, a set of values" prior to the execution of the agent itself.
		/// </summary>
		protected override void OnActivate()
		{
			// Queued values are applied in a fixed order: adds first, then unconditional sets,
			// then removals. A key both queued to add and queued to remove ends up absent. The
			// queues are never cleared, so every activation replays them.
			foreach (string key in _valuesToAdd.Keys)
				workingSet.AddValue(key, _valuesToAdd[key]);
			foreach (string key in _valuesToSet.Keys)
				workingSet.SetValue(key, _valuesToSet[key]);
			foreach (string key in _valuesToRemove)
			{
				// Removal is guarded so that a key queued for removal but already absent is
				// skipped rather than passed to RemoveValue.
				if (workingSet.Contains(key))
					workingSet.RemoveValue(key);
			}
		}
		#endregion

		public void AddWorkingSetValueOnActivate(string key, object value)
		{
			// Indexer assignment keeps only the last value queued for a key. The working-set add
			// itself happens later in OnActivate.
			_valuesToAdd[key] = value;
		}

		public void SetWorkingSetValueOnActivate(string key, object value)
		{
			_valuesToSet[key] = value;
		}

		public void RemoveWorkingSetValueOnActivate(string key)
		{
			// Duplicate keys are kept in the collection, but the Contains guard in OnActivate
			// makes any repeat a no-op.
			_valuesToRemove.Add(key);
		}

		#region Properties
		/// <summary>
		/// Specify the name of the connection key for accessing an IConnectionInfo value that represents
		/// a connection string to an underlying database.
		/// </summary>
		[CategoryAttribute("Agent Properties"), 
		DescriptionAttribute("The name of the working set key that contains the IConnectionInfo to use to access data")]
		public string ConnectionKey
		{
			get {return _connectionKey;}
			set {_connectionKey = value;}
		}


		/// <summary>
		/// Get or set the name of the working set value that contains the Transaction ID (integer) to be used.
		/// </summary>
		[DescriptionAttribute("Optional: the name of the transaction to use")]
		public string TransactionName
		{
			get {return _transactionName;}
			set {_transactionName = value;}
		}


		/// <summary>
		/// Optionally specify whether to require that when a transaction is supplied, it must exist.
		/// When true, in the presence of a non-null transaction name, a load of the agent will fail
		/// if the transaction is missing.
		/// </summary>
		[DescriptionAttribute("Optional: if a transaction is named, it may or may not be in the working set based on how this agent is being used.  Set this value to true to treat this condition as an error.")]
		public bool TransactionRequired
		{
			get { return _transactionRequired; }
			set { _transactionRequired = value; }
		}
		#endregion

		protected DataAccessor Accessor 
		{
			get
			{
				// The accessor is built once and cached for the life of the agent. Changing
				// TransactionName or the working set afterwards does not affect it.
				if (_accessor == null)
				{
					// If a transaction ID and connection are both in the working set, look at the connection info on the transaction
					// and use that whenever executing data methods.  
					if (TransactionName != null && TransactionName.Length > 0)
					{
						// Both the transaction ID and its "<name>Connection" entry must be present
						// to join the transaction. If either is missing, the agent falls back to a
						// plain connection unless TransactionRequired is set.
						if (workingSet.Contains(WorkingSetTransactionConnectionKey) && workingSet.Contains(TransactionName))
						{
							// The stored transaction value is passed through Convert.ToInt32, so
							// any value that converts to an int is accepted.
							_accessor = new DataAccessor((IConnectionInfo)workingSet.GetValue(WorkingSetTransactionConnectionKey),
								Convert.ToInt32(workingSet.GetValue(TransactionName)));
						}
						else
						{
							if (TransactionRequired)
								throw new ArgumentException("Data Agents with specified transactions require transaction parameters to exist in the working set.\nUse the BeginTransactionAgent to correctly configure your transaction.");
							else // Just connect
								_accessor = new DataAccessor(DataConnection);
						}
					}
					else // Just connect
					{	
						_accessor = new DataAccessor(DataConnection);
					}
				
				}
				return _accessor;
			}
		}

		protected IConnectionInfo DataConnection
		{
			get
			{
				IConnectionInfo currentConnection = null;
				// An explicit ConnectionKey takes precedence. The indirect "DefaultConnectionKey"
				// lookup is used only when ConnectionKey is empty. If no key resolves, null is
				// returned.
				if (ConnectionKey.Length > 0)
				{
					if (workingSet.Contains(ConnectionKey))
					{
						currentConnection = (IConnectionInfo) workingSet.GetValue(ConnectionKey);
					}
				}
				else
				{
					// "DefaultConnectionKey" holds the name of another working-set key, not the
					// connection itself. Two lookups are needed to reach the IConnectionInfo.
					if (workingSet.Contains("DefaultConnectionKey"))
					{
						// We have been given a specific default connection key to use.
						string defaultConnectionKey = (string) workingSet.GetValue("DefaultConnectionKey");
						if (defaultConnectionKey != null && defaultConnectionKey.Length > 0)
						{
							if (workingSet.Contains(defaultConnectionKey))
							{
								currentConnection = (IConnectionInfo) workingSet.GetValue(defaultConnectionKey);
							}
						}
					}
				}

				return currentConnection;
			}
		}

		/// <summary>
		/// With an empty TransactionName this returns "". Otherwise it returns the name plus
		/// "Connection", e.g. "Tran1" becomes "Tran1Connection".
		/// </summary>
		protected string WorkingSetTransactionConnectionKey
		{
			get
			{
				string key = "";
				if (TransactionName.Length > 0)
				{
					key = GetWorkingSetConnectionKeyForTransactionName(TransactionName);
				}
				return key;
			}
		}

		/// <summary>
		/// Begin, commit, rollback and the accessor all derive the connection key through this
		/// method, so all of them must agree on the suffix.
		/// </summary>
		internal static string GetWorkingSetConnectionKeyForTransactionName(string transactionName)
		{
			return transactionName + "Connection";
		}


		#region Members
		private DataAccessor _accessor;
		private Hashtable _valuesToAdd = new Hashtable(); // a set of key-value pairs that will be added to the working set prior the activation of this agent.
		private Hashtable _valuesToSet = new Hashtable(); // a set of key-value pairs that will be used for unconditionally setting values in the working set prior the activation of this agent.
		private System.Collections.Specialized.StringCollection _valuesToRemove = new System.Collections.Specialized.StringCollection(); // a set of keys that will be removed from the working set prior the activation of this agent.
		private string _connectionKey = "";
		private string _transactionName = "";
		private bool _transactionRequired = false;
		#endregion
	}
	#endregion
}
