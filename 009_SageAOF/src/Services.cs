/*
 * Lazily builds three ServiceFactory instances, one per tier, each reading the *.xml files in its
 * own folder under the user's application data directory. Each public getter takes a lock on the
 * Services type and creates its factory only while the field is still null. Every later call then
 * returns that same instance. A folder that does not exist yields a factory with no services
 * rather than an error.
 */
using System;
using System.Globalization;
using System.Threading;

namespace Sage.AOF
{
	/// <summary>
	/// Provides access to the presentation, domain and data service factories.
	/// </summary>
	public sealed class Services
	{
		private static ServiceFactory _presentationServices = null;
		private static ServiceFactory _domainServices = null;
		private static ServiceFactory _dataServices = null;
        private static string BaseServiceConfigurationPath
        {
            get
            {
                CultureInfo culture = Thread.CurrentThread.CurrentCulture; 
                // Produces a path of the form <ApplicationData>\Sage\AOFServices.
                // ServiceConfigurationPath appends the tier folder.
                return string.Format(culture, @"{0}\Sage\AOFServices", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData));   
            }
        }
        private static string ServiceConfigurationPath(string serviceType)
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture; 
            // For serviceType "Domain" this gives <ApplicationData>\Sage\AOFServices\Domain, the
            // directory the domain factory scans.
            return string.Format(culture, @"{0}\{1}", BaseServiceConfigurationPath, serviceType);   
        }
        private static string PresentationConfigurationPath { get { return ServiceConfigurationPath("Presentation"); } }
        private static string DomainConfigurationPath { get { return ServiceConfigurationPath("Domain"); } }
        private static string DataConfigurationPath { get { return ServiceConfigurationPath("Data"); } }

        /// <summary>
        /// The private constructor limits the class to its static members.
        /// </summary>
        private Services() {}

        #region Static Properties
        /// <summary>
        /// Static property returns the presentation service factory.
        /// </summary>
        public static IServiceFactory PresentationServices
        {
            get
            {
                // The lock covers both the null check and the construction, so concurrent first
                // callers build only one factory. All three getters share this lock, so they also
                // wait on each other's first load.
                lock(typeof(Services))
                {
                    if (_presentationServices == null)
                    {
                        InitializePresentationFactory();
                    }
                }

                return _presentationServices;
            }
        }
        /// <summary>
        /// Property returns the domain service factory.
        /// </summary>
        public static IServiceFactory DomainServices
        {
            get
            {
                lock(typeof(Services))
                {
                    if (_domainServices == null)
                    {
                        InitializeDomainFactory();
                    }
                }

                return _domainServices;
            }
        }

        /// <summary>
        /// Property returns the data service factory.
        /// </summary>
        public static IServiceFactory DataServices
        {
            get
            {
                lock(typeof(Services))
                {
                    if (_dataServices == null)
                    {
                        InitializeDataFactory();
                    }
                }

                return _dataServices;
            }
        }
        #endregion

        #region Static Initializers
        private static void InitializePresentationFactory()
        {
            // The ServiceFactory constructor reads its configuration immediately, so the first
            // getter call pays for parsing every file in the folder.
            _presentationServices = new ServiceFactory(PresentationConfigurationPath);
        }

        private static void InitializeDomainFactory()
        {
            _domainServices = new ServiceFactory(DomainConfigurationPath);
        }

        private static void InitializeDataFactory()
        {
            _dataServices = new ServiceFactory(DataConfigurationPath);
        }
        #endregion
    }
}
