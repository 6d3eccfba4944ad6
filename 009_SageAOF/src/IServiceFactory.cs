using System;

namespace Sage.AOF
{
	/// <summary>
	/// The IServiceFactory interface is the main entry point for constructing objects that implement the 
	/// AOF IService interface. 
	/// </summary>
	public interface IServiceFactory
	{
		/// <summary>
		/// Gets the list of service names that are known to this ServiceFactory.
		/// </summary>
		string[] Services
		{
			// These are the names this factory can construct; each one should answer true from
			// Contains.
			get;
		}

		/// <summary>
		/// Determines if the factory knows about the service with the given identifier.
		/// </summary>
		/// <param name="serviceName">The identifier for the service to check for.</param>
		/// <returns>True if the service is known, false otherwise.</returns>
		bool Contains(String serviceName);

		/// <summary>
		/// Constructs a IService with the given service progid.
		/// </summary>
		/// <param name="serviceName">The progid of the service to make.</param>
		/// <param name="licenseKeys">The license keys for the service.</param>
		/// <returns>A Service object that must be cast into the correct type.</returns>
		IService Service(String serviceName, String[] licenseKeys);
	}
}
