using System;
using System.Collections;
using System.Collections.Specialized;
using Sage.AOF;

namespace Sage.Business.Shared
{
	/// <summary>
	/// An agent that can be used to manipulate desired working set values
	/// </summary>
	public class WorkingSetManipulatorAgent : Agent
	{
		private Hashtable _valuesToAdd = new Hashtable();
		private Hashtable _valuesToSet = new Hashtable();
		private StringCollection _valuesToRemove = new StringCollection();
		
		/// <summary>
		/// Constructor
		/// </summary>
		public WorkingSetManipulatorAgent()
		{
		}

		/// <summary>
		/// Manipulate values in the working set depending on what's stored in this agent
		/// </summary>
		protected override void OnActivate()
		{
			// Adds run first, then sets, then removals, so a key in both the add and remove lists
			// ends up absent.
			foreach (string key in this._valuesToAdd.Keys)
			{
				this.workingSet.AddValue(key, this._valuesToAdd[key]);
			}
			foreach (string key in this._valuesToSet.Keys)
			{
				this.workingSet.SetValue(key, this._valuesToSet[key]);
			}
			foreach (string key in this._valuesToRemove)
			{
				// Keys that are not present are skipped, so removal does not depend on the key
				// already existing.
				if (this.workingSet.Contains(key))
				{
					this.workingSet.RemoveValue(key);
				}
			}
		}

		/// <summary>
		/// Provides a method to safely hook up a value add for a given working set
		/// </summary>
		/// <param name="key">Working set key</param>
		/// <param name="value">Working set value</param>
		public void AddWorkingSetValueOnActivate(string key, object value)
		{
			// The indexer replaces an earlier entry for the same key instead of throwing as Add
			// would.
			this._valuesToAdd[key] = value;
		}

		/// <summary>
		/// Provides a method to safely hook up a value set for a given working set
		/// </summary>
		/// <param name="key">Working set key</param>
		/// <param name="value">Working set value</param>
		public void SetWorkingSetValueOnActivate(string key, object value)
		{
			this._valuesToSet[key] = value;
		}

		/// <summary>
		/// Provides a method to safely hook up a value removal for a given working set
		/// </summary>
		/// <param name="key">Working set key</param>
		public void RemoveWorkingSetValueOnActivate(string key)
		{
			// Duplicate keys are kept, but the Contains check on activation makes the repeats
			// harmless.
			this._valuesToRemove.Add(key);
		}
	}
}
