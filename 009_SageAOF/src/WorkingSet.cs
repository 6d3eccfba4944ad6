using System;
using System.Runtime.Remoting;
using System.Collections;
using System.Globalization;
using System.Threading;
using System.ComponentModel;
using System.Xml.Serialization;

using Sage.Diagnostics;
using Sage.Messaging;

namespace Sage.AOF
{
	/// <summary>
	/// A generic hastable that provides within Process and Across Process storage for name/value pairs.  This item is designed
	/// to be a shared space for storing information while process are running.  Sharing information must be done by explicitly
	/// passing the WorkingSet into methods.  WorkingSets can be serialized and deserialized as needed.  MarshalByRef is dfeined
	/// on WorkingSet so that an AppDomianScoped valid can be shared across remoting boundaries.
	/// </summary>
	[Serializable]
	public sealed class WorkingSet : MarshalByRefObject, IComponent
	{
        /// <summary>
        /// AppDomain level IDictionar 
        /// </summary>
        private readonly static Hashtable _AppDomainValues = new Hashtable();

		/// <summary>
		/// Values in this table belong to one WorkingSet instance and, unlike the static table
		/// below, are accessed without any lock.
		/// </summary>
		private readonly Hashtable _localValues = new Hashtable();

        /// <summary>
        /// AppDomain messageboard instance
        /// </summary>
        private readonly static IMessageBoard _appDomainMessageBoard = MessageBoardFactory.Make();

        /// <summary>
        /// Local messageboard instance
        /// </summary>
        private readonly IMessageBoard _localMessageBoard = MessageBoardFactory.Make();


		/// <summary>
		/// Default constructor
		/// </summary>
		public WorkingSet()
		{
		}

        /// <summary>
        /// Determines whether the key exists in the working set
        /// </summary>
        /// <param name="key">The key to search for</param>
        /// <returns>True if the item exists, false otherwise</returns>
        public Boolean Contains(String key)
        {
            // Validate input
            ArgumentValidator.ValidateNonEmptyString(key, "key", nameof(WorkingSet));

			// Both tables are checked under the AppDomain lock, so a key in either scope counts as
			// present.
			bool containsItem = false;            
			
			// Lock on the syncroot
			lock(_AppDomainValues)
			{
				containsItem = (_localValues.Contains(key) || _AppDomainValues.Contains(key));
			}

            return containsItem;
        }

        /// <summary>
        /// Determines whether the the key exists in the WorkingSet for the given scope
        /// </summary>
        /// <param name="key">The key to search</param>
		/// <param name="scope">The desired scope</param>
        /// <returns>True if the item exists, false otherwise</returns>
		public Boolean Contains(String key, WorkingSetScope scope)
        {
            // Validate input
            ArgumentValidator.ValidateNonEmptyString(key, "key", nameof(WorkingSet));
            ValidateScope(scope);

			bool containsItem = false;

			// Local values are read without a lock; only the shared AppDomain table is locked.
			if (scope == WorkingSetScope.Local)
			{
				containsItem = _localValues.Contains(key);
			}
			else
			{
				// Lock on the syncroot
				lock(_AppDomainValues)
				{
					containsItem = _AppDomainValues.Contains(key);
				}
			}
			return containsItem;
		}

		/// <summary>
		/// Adds the parameter to the WorkingSet
		/// </summary>
		/// <param name="key">Unique key identifier for the newValue being added</param>
		/// <param name="newValue">Item to be added to the Working Set</param>
        /// <param name="scope">The desired scope</param>
		public void AddValue(String key, Object newValue, WorkingSetScope scope)
        {            
            // Validate input
            ValidateInsertParameters(key, newValue, scope);

            // The value passed in cannot be a transparent proxy.  At the boundry of a remote object,
            // .NET can pass considered trasnparent proxies between domains.  This is not adequate
            // for a full fledge WorkingSet that exist across domains.
            MakeSureTheValueIsNotATrasparentProxy(newValue);

            ValidateScope(scope);

			// Hashtable.Add throws on a duplicate key, although ValidateInsertParameters has
			// already rejected keys present in this scope. The same key may still exist in the
			// other scope, because the duplicate check looks only at the scope being inserted
			// into.
			Hashtable list = (scope == WorkingSetScope.AppDomain) ? _AppDomainValues : _localValues;
			lock(_AppDomainValues)
			{
				list.Add(key, newValue);
			}
		}

        /// <summary>
		/// Adds the parameter to the WorkingSet as session scope
		/// </summary>
		/// <param name="key">Unique key identifier for the newValue being added</param>
        /// <param name="newValue">Item to be added to the Working Set</param>
        public void AddValue(String key, Object newValue)
        {
            // The two-argument overload always inserts into Local scope.
            AddValue(key, newValue, WorkingSetScope.Local);
        }

        /// <summary>
        /// Set the value for a given scope based on the key
        /// </summary>
        /// <param name="key">Unique key identifier of the item to set the value of</param>
        /// <param name="newValue">The value</param>
		/// <param name="scope">The desired scope</param>
        public void SetValue(String key, Object newValue, WorkingSetScope scope)
        {
            // The AppDomain table's lock is held across the check and the following update or
            // add, so another thread cannot change the table in between.
            lock(_AppDomainValues)
            {
                if(this.Contains(key, scope) == true)
                    this.UpdateValue(key, newValue, scope);
                else
                    this.AddValue(key, newValue, scope);
            }
        }
        
        /// <summary>
        /// Set the value for a given scope based on the key
        /// </summary>
        /// <param name="key">Unique key identifier of the item to set the value of</param>
        /// <param name="newValue">The value</param>
        public void SetValue(String key, Object newValue)
        {
            // Contains looks in both scopes, but AddValue inserts into Local. A key held only at
            // AppDomain scope is therefore updated there rather than added locally.
            lock(_AppDomainValues)
            {
                if (this.Contains(key) == true)
                    this.UpdateValue(key, newValue);
                else
                    this.AddValue(key, newValue);
            }
        }

        /// <summary>
        /// Find the first object that exists at the specified key.  This method tries to find the item at all the scopes.  It
        /// iterates over all the scopes and searches the scooep until it find the object.  Use the other method UpdateValue
        /// to make this method more effecient by seraching a specific scope only
        /// </summary>
		/// <param name="key">The key to look for</param>
		/// <param name="newValue">The value to replace</param>
		/// <returns>The old value that was replaced</returns>
        public Object UpdateValue(String key, Object newValue)
        {
            return InternalUpdateValue(key, newValue, null);
        }

		/// <summary>
		/// Update the WorkingSet
		/// </summary>
		/// <param name="key">The key to update</param>
		/// <param name="newValue">The new value to update with</param>
		/// <param name="scope">The associated scope</param>
		/// <returns>The old value that was replaced</returns>
		public Object UpdateValue(String key, Object newValue, WorkingSetScope scope)
        {
			// GetList rejects Machine scope before the lookup happens.
			return InternalUpdateValue(key, newValue, GetList(scope));
        }

		/// <summary>
        /// Removes an item of a specified name from the WorkingSet
        /// </summary>
        /// <param name="key">The key looh for an replace</param>
         /// <returns>The object that was removed from the WorkingSet</returns>
        public Object RemoveValue(String key)
        {
            return InternalRemoveValue(key, null);
        }

		/// <summary>
		/// Removes an item of a specified name and scope from the WorkingSet
		/// </summary>
		/// <param name="key">The key to remove</param>
		/// <param name="scope">The associated scope</param>
		/// <returns>The object that was removed from the WorkingSet</returns>
		public Object RemoveValue(String key, WorkingSetScope scope)
		{
			return InternalRemoveValue(key, GetList(scope));
		}

		/// <summary>
		/// etrieves an object of a specified name from the WorkingSet
		/// </summary>
		/// <param name="key">The key to retrieve</param>
		/// <returns>The object with the associated key</returns>
		public Object GetValue(String key)
		{
			return InternalGetValue(key, null);
		}

		/// <summary>
		/// Gets an item from the WorkingSet bases on the key and scope
		/// </summary>
		/// <param name="key">The key to look for</param>
		/// <param name="scope">The desired scope</param>
		/// <returns>The value for the associated key</returns>
		public Object GetValue(String key, WorkingSetScope scope)
		{
			return InternalGetValue(key, GetList(scope));
		}

		/// <summary>
		/// Exports values from the working set into a serializable Hashtable.
		/// </summary>
		/// <param name="keys">An array of keys to retrieve from the WorkingSet</param>
		/// <returns>A Hashtable of the values</returns>
		public Hashtable ExportValues(String[] keys)
		{
            ArgumentValidator.ValidateNonNullReference(keys, "keys", nameof(WorkingSet));

			Hashtable exportedValues = new Hashtable();
			foreach(String key in keys)
			{
				// One missing key aborts the whole export; nothing is returned for the keys that
				// were found before it.
				if (Contains(key) == false)
				{
					String msg = String.Format(CultureInfo.CurrentCulture, "Invalid export request. The key: {0} does not exxist in the WorkingSet", key);
					EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);
					throw new ArgumentException(msg, "keys");
				}

				// The unscoped GetValue prefers the Local value when both scopes hold the key.
				exportedValues.Add(key, GetValue(key));
			}
			return exportedValues;
		}

		/// <summary>
		/// Imports values from a Hastable into this WorkingSet.
		/// </summary>
		/// <param name="values">The values to import</param>
		public void ImportValues(Hashtable values)
		{
            ArgumentValidator.ValidateNonNullReference(values, "values", nameof(WorkingSet));

			// A non-string key in the imported table throws InvalidCastException in this foreach.
			// Every imported value lands in Local scope, so it never overwrites AppDomain values.
			foreach(string key in values.Keys)
			{
				if (Contains(key, WorkingSetScope.Local))
				{
					UpdateValue(key, values[key], WorkingSetScope.Local);
				}
				else
				{
					AddValue(key, values[key], WorkingSetScope.Local);
				}
			}
        }

        /// <summary>
        /// Clears the working set based on the scope.  Scoped values are removed from the WorkingSet based on passed in parameters
        /// </summary>
        public void Clear(WorkingSetScope scope)
        {
            ValidateScope(scope);

			if (scope == WorkingSetScope.Local)
			{
				_localValues.Clear();
			}
			else
			{
				// The AppDomain table is static, so this clears it for every WorkingSet in the
				// AppDomain, under its lock.
				lock(_AppDomainValues)
				{
					_AppDomainValues.Clear();
				}
			}
        }        

        /// <summary>
        /// Clears ALL values from the working set
        /// </summary>
        public void ClearAll()
        {
            _localValues.Clear();
			// This also wipes the static AppDomain table that all instances share, not only this
			// instance's values.
			lock(_AppDomainValues)
			{
				_AppDomainValues.Clear();
			}
        }

        /// <summary>
        /// The app-domain messageboard, the one the desktop session's agents share.
        /// </summary>
        public IMessageBoard MessageBoard()
        {
            return MessageBoard(WorkingSetScope.Global);
        }

        /// <summary>
        /// Gets the messageboard for a give messageboard.  Local scope gets a local messageboard specific to this running process
        /// and Applicationdomain scoped gets a domain specific messageboard
        /// </summary>
        /// <param name="scope">The desired scope</param>
        /// <returns>The messageboard for the scope</returns>
        public IMessageBoard MessageBoard(WorkingSetScope scope)
        {
            IMessageBoard board = null;
            if (scope == WorkingSetScope.Local)
            {
                board = _localMessageBoard;
            }
            else if(scope == WorkingSetScope.AppDomain)
            {
                board = _appDomainMessageBoard;
            }
            else
            {
                // Machine scope and any undefined enum value both end up here.
                throw new InvalidOperationException(StringTable.GetString("MachineMessageboardNotSupported"));
            }

            return board;
        }
        #region Private/Internal Methods

        /// <summary>
        /// Validates insert paramers
        /// </summary>
        /// <param name="key">The key for the new item</param>
        /// <param name="newValue">The new value</param>
        /// <param name="scope">The desired scope to insert at</param>
        void ValidateInsertParameters(String key, Object newValue, WorkingSetScope scope)
        {
            // Validate input   
            ArgumentValidator.ValidateNonEmptyString(key, "key", nameof(WorkingSet));
            // Null values are rejected, so a stored value is never null.
            ArgumentValidator.ValidateNonNullReference(newValue, "newValue", nameof(WorkingSet));

            // Do not allow duplicate key names
			if (Contains(key, scope))
            {
                String msg = String.Format(CultureInfo.CurrentCulture, StringTable.GetString("WorkingSetKeyExistsErrorFormat"), key);
                EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);                
				throw new ArgumentException(msg, "key");
            };
		}

        /// <summary>
        /// Validates the scope.  We cannot support machine scope at this time so throw an exception
        /// </summary>
        /// <param name="scope">The scope to validate</param>
        void ValidateScope(WorkingSetScope scope)
        {
            // Only Machine is rejected here; an undefined enum value passes this check and is
            // handled as AppDomain by the two-way branches that follow.
            if (scope == WorkingSetScope.Machine)
            {
                String msg = StringTable.GetString("MachineLevelScopeNotSupported");
                EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);
                throw new ArgumentException(msg, "scope");
            }
        }

        /// <summary>
        /// Makes sure that the newValue passed in isn't a transparent proxy.  Transparent proxies invalidate the WorkingSet
        /// </summary>
        /// <param name="newValue">The object to check</param>
        void MakeSureTheValueIsNotATrasparentProxy(Object newValue)
        {
            if (RemotingServices.IsTransparentProxy(newValue) == true)
            {
                String msg = StringTable.GetString("WorkingSetTransparentProxyError");
                EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);
                throw new ArgumentException(msg, "newValue");
            }
        }

		/// <summary>
		/// A null list means searching Local first and then AppDomain. A non-null list restricts
		/// the operation to that one scope.
		/// </summary>
		Object InternalUpdateValue(String key, Object newValue, Hashtable list)
        {
			// Validate input
            ArgumentValidator.ValidateNonEmptyString(key, "key", nameof(WorkingSet));
            ArgumentValidator.ValidateNonNullReference(newValue, "newValue", nameof(WorkingSet));

            MakeSureTheValueIsNotATrasparentProxy(newValue);

            // The lookup and the write below hold the AppDomain table's lock.
            lock(_AppDomainValues)
            {
            if (list == null)
			{
				list = GetListWithKey(key);
			}
			else
			{
				if (list.Contains(key) == false)
				{
					list = null;
				}
			}

			if (list == null)
			{
				String msg = String.Format(CultureInfo.CurrentCulture, "The key: {0}, does not exists in the WorkingSet", key);
				EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);
				throw new ArgumentException(msg, "key");
			}

			// Because the existing value is returned to the caller, one call can be used as a
			// swap.
			Object oldValue = list[key];
            list[key] = newValue;

            return oldValue;
            }
        }

		/// <summary>
		/// Does the actual remove
		/// </summary>
		/// <param name="key">The key to remove</param>
		/// <param name="list">The list to remove from, or null to search all lists</param>
		/// <returns>The removed value</returns>
		Object InternalRemoveValue(String key, Hashtable list)
		{
			// Validate input
            ArgumentValidator.ValidateNonEmptyString(key, "key", nameof(WorkingSet));

            // A null list means the key is removed from whichever scope holds it, with Local
            // searched first.
            lock(_AppDomainValues)
            {
            if (list == null)
			{
				list = GetListWithKey(key);
			}
			else
			{
				if (list.Contains(key) == false)
				{
					list = null;
				}
			}

			if (list == null)
			{
				String msg = String.Format(CultureInfo.CurrentCulture, "The key: {0}, does not exists in the WorkingSet", key);
				EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);
				throw new ArgumentException(msg, "key");
			}

			Object oldValue = list[key];
			list.Remove(key);
			return oldValue;
            }
		}

		/// <summary>
		/// Does the actGets the item of the specified keyual item retrieval.
		/// </summary>
		/// <param name="key">The key to look for</param>
		/// <param name="list">Tha list to look in</param>
		/// <returns>The item for the fiven key</returns>
		Object InternalGetValue(String key, Hashtable list)
		{
			// Validate input
            ArgumentValidator.ValidateNonEmptyString(key, "key", nameof(WorkingSet));

            if (list == null)
			{
				list = GetListWithKey(key);
			}
			else
			{
				if (list.Contains(key) == false)
				{
					list = null;
				}
			}

			if (list == null)
			{
				String msg = String.Format(CultureInfo.CurrentCulture, "The key: {0}, does not exists in the WorkingSet", key);
				EventLogger.WriteMessage(this.GetType().Name, msg, MessageType.Error);
				throw new ArgumentException(msg, "key");
			}

			return list[key];
		}

		/// <summary>
		/// Gets the list hastable for the given scope
		/// </summary>
		/// <param name="scope">The scope to use</param>
		/// <returns>The list of the give scope</returns>
		Hashtable GetList(WorkingSetScope scope)
		{
			ValidateScope(scope);
			
			Hashtable list = null;
			// Since ValidateScope already rejected Machine, the only value that reaches the null
			// return is an undefined enum value.
			if (scope == WorkingSetScope.Local)
			{
				list = _localValues;
			}
			else if (scope == WorkingSetScope.AppDomain)
			{
				list = _AppDomainValues;
			}
			return list;
		}

		/// <summary>
		/// Tries to find the hashtable where the key exists in it.  Because the only way a key can be removed is to call RemoveValue
		/// we can assume that once a key is found it can only exist in one list.  We search working set from most scoped to 
		/// least scoped
		/// </summary>
		/// <param name="key">The key to search for</param>
		/// <returns>The list to reutrn from the serach</returns>
		Hashtable GetListWithKey(String key)
		{
			Hashtable list = null;
            // When both scopes hold the key, the Local entry shadows the AppDomain one.
            if (_localValues.Contains(key))
            {
                list = _localValues;
            }
            else if (_AppDomainValues.Contains(key))
            {
                list = _AppDomainValues;
            }

			return list;
		}

		#endregion Private/Internal Methods

        #region IComponent Implementation

        /// <summary>
        /// Notification sink
        /// </summary>
        [field:NonSerialized()]
        public event EventHandler Disposed = null;

        /// <summary>
        /// Clears the local values and raises the Disposed event
        /// </summary>
        public void Dispose()
        {
			// Get rid of all the values in the local scoped object
			this.Clear(WorkingSetScope.Local);

            // Only Local values are cleared on Dispose; AppDomain values outlive the instance.
            if (Disposed != null)
            {
                Disposed(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Backing field for the site property
        /// </summary>
        private ISite _site = null;

        /// <summary>
        /// Gets / Sets the site property
        /// </summary>
        [XmlIgnore()]
        [Browsable(false)]
        public ISite Site
        {
            get
            {
                return this._site;
            }
            set
            {
                this._site = value;
            }
        }
        #endregion IComponent Implementation
    }
}
