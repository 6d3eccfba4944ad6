using System;
using System.Collections;
using System.IO;
using System.Xml.XPath;
using System.Globalization;
using System.Threading;
using Sage.Diagnostics;
using Sage.Xml;

namespace Sage.AOF
{
	/// <summary>
	/// Summary description for ServiceFactory.
	/// </summary>
	public class ServiceFactory : IServiceFactory
	{
        #region Constants for Configuration/XML
        private static string ConfigurationFileFilter { get { return "*.xml"; } }
		private static string ServiceNodesXPathExpression { get { return "//Services/Service"; } }
		private static string NameAttribute { get { return "Name"; } }
		private static string AssemblyAttribute { get { return "Assembly"; } }
        private static string TypeAttribute { get { return "Type"; } }
		private static string CodebaseAttribute { get { return "Codebase"; } }
        private static string UriAttribute { get { return "Uri"; } }
		private static string ChannelTypeAttribute { get { return "ChannelType"; } }
		#endregion

		private readonly Hashtable _serviceInfoSets = new Hashtable();

        #region Constructors
        /// <summary>
        /// Constructs an instance that uses configuration files in the specified directory to create services ready for execution.
        /// </summary>
        /// <param name="configurationPath">
        /// The path of the directory containing <i>*.xml</i> configuration files 
        /// that specify <see cref="ServiceInfoSet"/> structures indicating how to create services.
        /// </param>
		public ServiceFactory (string configurationPath)
		{
			ArgumentValidator.ValidateNonEmptyString(configurationPath, "configurationPath", GetType().Name);
			LoadServerInfo(configurationPath);
		}
        #endregion

        #region Initialization/Helpers
        private void LoadServerInfo(string configurationPath)
		{
			// Only load services if the deployment directory exists.
			if (Directory.Exists(configurationPath))
			{
				foreach (string configFile in Directory.GetFiles(configurationPath, ConfigurationFileFilter))
				{
					// Errors are caught per file, so one bad file is logged and skipped. Services
					// already added from that file before the failure stay registered.
					try
					{
						XPathNavigator configNav = new XPathDocument(configFile).CreateNavigator();
						XPathNodeIterator serviceNodeIt = configNav.Select(ServiceNodesXPathExpression);

						while (serviceNodeIt.MoveNext())
						{
							string name = XPathHelper.GetRequiredAttribute(serviceNodeIt, NameAttribute);

							ServiceInfoSet si = null;

							// An Assembly attribute selects a local .NET type; otherwise Uri and
							// ChannelType are both required.
							if (XPathHelper.AttributeExists(serviceNodeIt, AssemblyAttribute))
							{
								string assembly = XPathHelper.GetRequiredAttribute(serviceNodeIt, AssemblyAttribute);
								string type = XPathHelper.GetRequiredAttribute(serviceNodeIt, TypeAttribute);
								string codeBase = null;
                                
								if (XPathHelper.AttributeExists(serviceNodeIt, CodebaseAttribute))
								{
									codeBase = serviceNodeIt.Current.GetAttribute(CodebaseAttribute, string.Empty);
								}
								
								si = new ServiceInfoSet(name, assembly, type, codeBase);
							}
							else 
							{
								string uri = XPathHelper.GetRequiredAttribute(serviceNodeIt, UriAttribute);
                                string channel = XPathHelper.GetRequiredAttribute(serviceNodeIt, ChannelTypeAttribute);
								si = new ServiceInfoSet(name, uri, channel);
							}

							// A duplicate Name, even one in another file, throws and aborts the
							// rest of that file.
							_serviceInfoSets.Add(si.Name, si);
						}
					}
					catch (Exception exc)
					{
						CultureInfo culture = Thread.CurrentThread.CurrentCulture;
						string serviceLoadErrorFormat = StringTable.GetString("ServiceLoadErrorFormat");
						string exceptionMessage = string.Format(culture, serviceLoadErrorFormat, configFile, exc.Message);
						
						EventLogger.WriteMessage(GetType().Name,
							exceptionMessage,
							MessageType.Error);
					}
				}
			}
		}
        #endregion

        #region IServiceFactory Members
		/// <summary>
		/// Gets the services defined for the service factory.
		/// </summary>
		/// <value>A list of strings that represent the services</value>
		public string[] Services
		{
			get
			{ 
				// The order follows Hashtable enumeration order, not file order.
				string[] serviceIDs = new string[_serviceInfoSets.Count];
				int count = 0;

				foreach (ServiceInfoSet serviceInfo in _serviceInfoSets.Values)
				{
					serviceIDs[count] = serviceInfo.Name;
					count++;
				}
	
				return serviceIDs;
			}
		}

        /// <summary>
        /// Indicates whether the <see cref="IServiceFactory"/> can create a service named <paramref name="serviceName"/>.
        /// </summary>
        /// <param name="serviceName">The name of the service to locate.</param>
        /// <returns>true if the factory can create a service with the specified name; otherwise false.</returns>
        public bool Contains(string serviceName)
        {
            return _serviceInfoSets.Contains(serviceName);
        }        

		/// <summary>
        /// Gets a new instance of an <see cref="IService"/> capable of performing a set of actions, as indicated by its <paramref name="serviceName"/> property.
		/// </summary>
		/// <param name="serviceName">
        /// The ID of a service as defined in a configuration file in the directory 
        /// specified by this <see cref="ServiceFactory"/>'s constructor arguments.
        /// </param>
        /// <param name="licenseKeys">
        /// The license keys of the licensable <see cref="Service">Sage.AOF.Services</see> 
        /// installed in your organization to which it wants to contribute. These 
        /// keys allow the factory to create notion of a single distributed application.
        /// </param>
		/// <returns> An <see cref="IService"/>, ready to perform actions.</returns>
		public IService Service(string serviceName, string[] licenseKeys)
        {
			IService service = null;

			if (_serviceInfoSets.Contains(serviceName))
			{
				// This returns null for URI-based entries, because CreateService builds only
				// assembly-based services.
				service = ((ServiceInfoSet)_serviceInfoSets[serviceName]).CreateService();
			}

			// The result of ApplyLicenses is ignored, so an unlicensed service is still returned
			// and then throws on Execute.
			if(service is IRequireLicensing)
			{
				((IRequireLicensing)service).ApplyLicenses(licenseKeys);				
			}			
			return service;
		}
        #endregion
    }
}
