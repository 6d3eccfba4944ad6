using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Collections;
using System.Timers;
using System.Xml.XPath;

using Sage.Diagnostics;
using Sage.AOF;

namespace Sage.Data.AOF {
  /// <summary>
  /// Static registry of database types read once from XML files; every access is serialized by
  /// locking the map.
  /// </summary>
  internal class DbProviders {

    /// <summary>
    ///   Default private constructor
    /// </summary>
    private DbProviders() {}

    /// <summary>
    ///   Determines whether or not the receiver contains a provider corresponding
    ///   to the supplied database type (ex. SQL, ODBC, Oracle)
    /// </summary>
    /// <param name="dbType">the database type to search for</param>
    /// <returns>true if the receiver contains the supplied db type, false otherwise</returns>
    ///
    public static bool Contains(string dbType) {
      bool containsDbType = false;

      // The map is locked even for reads because Hashtable permits only one writer alongside
      // readers, and the loader writes under this same lock.
      lock (_providerMap) {
        containsDbType = _providerMap.Contains(dbType);
      }

      return containsDbType;
    }

    /// <summary>
    /// Retrieves the database provider associated with a given database type
    /// </summary>
    /// <param name="dbType">Database type associated with the desired provider</param>
    /// <param name="connectionString">Connection string used to initialize the provider</param>
    /// <returns>Reference to the appropriate provider</returns>
    ///
    public static IDataAccessProvider Provider(string dbType, string connectionString) {
      IDataAccessProvider provider = null;
      
      lock (_providerMap) {
        // An unknown database type gives null, not an exception; callers must check the result.
        if (_providerMap.Contains(dbType))
          provider = ((DataAccessProviderFactory) (_providerMap[dbType])).GetProvider(connectionString);
      }

      return provider;
    }

    /// <summary>
    ///   Retrieves the database provider associated with a given database type within the
    ///   scope of the supplied transaction
    /// </summary>
    /// <param name="dbType">Database type associated with the desired provider</param>
    /// <param name="transactionId">transaction id</param>
    /// <returns>Reference to the appropriate provider</returns>
    ///
    public static IDataAccessProvider Provider(string dbType, int transactionId) {
      IDataAccessProvider provider = null;
      
      lock (_providerMap) {
        if (_providerMap.Contains(dbType))
          provider = ((DataAccessProviderFactory) (_providerMap[dbType])).GetProvider(transactionId);
      }

      return provider;
    }

    /// <summary>
    ///   LoadDbProviderMap: loads the provider map associated with this instance of the Db Interface.
    ///   The map is constructed from a series of XML files located in the Providers subdirectory
    ///   of the common application data folder. The Provider entries in the XML documents provide the description
    ///   of the database types and the assembly and type used to create the instance
    /// </summary>
    private static void LoadDbProviderMap() {
      // Runs once from the static constructor; an exception here, such as a missing directory or
      // malformed XML, makes the type unusable for the rest of the process.
      lock (_providerMap) {
        // find all the xml databases in the Providers subdirectory and process
        foreach (string filename in Directory.GetFiles(ProvidersDirectory, "*.xml")) {
          XPathNavigator nav = new XPathDocument(filename).CreateNavigator();
          XPathNodeIterator nodeIterator = nav.Select("//Providers/Provider");

          while (nodeIterator.MoveNext()) {
            // retrieve db type, assembly, type and codebase proxy
            string dbType = nodeIterator.Current.GetAttribute("DbType", String.Empty);
            string assembly = nodeIterator.Current.GetAttribute("Assembly", String.Empty);
            string type = nodeIterator.Current.GetAttribute("Type", String.Empty);
            string codebase = nodeIterator.Current.GetAttribute("Codebase", String.Empty);

            // create provider and apped to provider map
            DataAccessProviderFactory provider = new DataAccessProviderFactory(assembly, type, codebase);
            // Add throws on a repeated DbType, so the same type registered in two files, or twice
            // in one file, aborts the whole load.
            _providerMap.Add(dbType, provider);
          }
        }
      }
    }

    /// <summary>
    ///   database provider map
    /// </summary>
    static private readonly Hashtable _providerMap;

    /// <summary>
    ///   properties
    /// </summary>
    static private string ProvidersDirectory {
      get {
        // For example, with the common data folder at C:\ProgramData this gives
        // C:\ProgramData\Sage\Data\Providers.
        return String.Format(CultureInfo.CurrentCulture, "{0}\\Sage\\Data\\Providers", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData));
      }
    }

    /// <summary>
    ///   initialization: load the provider map
    /// </summary>
    static DbProviders() {
      // The map must exist before LoadDbProviderMap, which locks and fills it.
      _providerMap = new Hashtable();
      LoadDbProviderMap();
    }
  }
}
