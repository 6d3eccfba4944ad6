using System;
using Sage.Diagnostics;
using Sage.Configuration;
using System.Collections;


namespace Sage.AOF
{
	/// <summary>
	/// Class capable of storing and locating the network locations of distributed Services, whose types are stored in the <see cref="DataRegistry"/>. 
	/// </summary>
	/// <remarks>
	/// ServiceLocator uses a loosely-coupled service directory service that relies on the use of 
	/// <strong>Universal Resource Indentifiers</strong> (URI) to bind a service type to its location on the network.<br/>
	/// Service locations that are looked up are cached so that subsequent lookups are faster.
	/// </remarks>
    public sealed class ServiceLocator
    {
        private ServiceLocator() {}

        /// <summary>
        /// Explicitly sets the location of the service whose registered identifier is <paramref name="serviceName"/> so that it can be located.
        /// </summary>
        /// <remarks>
        /// This method should be used with caution. It will forcibly set the URI to the newly specified value, subverting the normal registry
        /// lookup for a service.
        /// </remarks>
        /// <param name="serviceName">The name of the service to locate</param>
        /// <param name="location">The new value to treat as specifying the service's location.</param>
        /// <returns>The previously cached location if one existed, otherwise null.</returns>
        /// <exception cref="System.ArgumentNullException">Thrown if a null <see cref="System.String"/> is passed into <paramref name="serviceName"/>.</exception>
        public static string SetServiceLocation(string serviceName, string location)
        {
            ArgumentValidator.ValidateNonEmptyString(serviceName, "ServiceName", "ServiceLocator");
            
            string oldLocation = null;
            
            // Setting a location on an entry that does not exist adds it, and the method then
            // returns null.
            lock (_serviceList)
            {
                if (_serviceList.Contains(serviceName))
                {
                    oldLocation = (string)_serviceList[serviceName];
                    _serviceList[serviceName] = location;
                }
                else
                {
                    _serviceList.Add(serviceName, location);
                }
            }
            
            return oldLocation;
        }
        /// <summary>
        /// Removes the cache entry for the given <paramref name="serviceName"/> if it exists.
        /// </summary>
        /// <param name="serviceName">The name of the service to locate.</param>
        /// <exception cref="System.ArgumentNullException">Thrown if a null <see cref="System.String"/> is passed into <paramref name="serviceName"/>.</exception>
        public static void RemoveFromCache(string serviceName)
        {
            ArgumentValidator.ValidateNonEmptyString(serviceName, "ServiceName", "ServiceLocator");
            
            lock (_serviceList)
            {
                if (_serviceList.Contains(serviceName))
                {
                    _serviceList.Remove(serviceName);
                }
            }
        }
        /// <summary>
        /// Removes all entries from the ServiceLocator's cache. This will increase the lookup time for services, 
        /// but will ensure that the most up-to-date location is found for services after their configuration changes.
        /// </summary>
        public static void ClearCache()
        {
            lock (_serviceList) { _serviceList.Clear(); }
        }

        /// <summary>
        /// Retrieves the network location of the service identified by the given <paramref name="serviceName"/>.
        /// </summary>
        /// <remarks>
        /// Once the network location of a service has been looked up, it is cached in memory, so that future lookups 
        /// for the same service can be satisfied without reading the registry again.
        /// </remarks>
        /// <param name="serviceName">The name of the service to locate.</param>
        /// <returns>The location of the service if found, otherwise null.</returns>
        public static string Locate(string serviceName)
        {
            string service = null;
            
            lock(_serviceList)
            {
                if (_serviceList.Contains(serviceName))
                {
                    service = (string)_serviceList[serviceName];
                }
                else
                {
                    // The registry is read while the lock is held, so lookups wait on each other.
                    // A miss caches null, so a location added to the registry later is not seen
                    // until the cache is cleared.
                    service = LookupServiceLocation(serviceName);
                    _serviceList.Add(serviceName, service);
                }
            }

            return service;
        }

        private static string LookupServiceLocation(string serviceName)
        {
            string serviceLocation = null;
            IKeyedValues serviceSetTypes = DataRegistry.OpenKeyedValueSet(DataScope.LocalMachine, "Services", "ServiceLocations");
            
            if (serviceSetTypes.Contains("Locations", serviceName))
            {
                serviceLocation = serviceSetTypes.GetValue("Locations", serviceName);
                // The comparison is case-insensitive, so "localhost" in any case is returned as
                // null, the same as not found.
                if (string.Compare(serviceLocation, "localhost", true, System.Threading.Thread.CurrentThread.CurrentCulture) == 0)
                {
                    serviceLocation = null;
                }
            }
            return serviceLocation;
        }
		private static System.Collections.Hashtable _serviceList = new System.Collections.Hashtable();
	}
}
