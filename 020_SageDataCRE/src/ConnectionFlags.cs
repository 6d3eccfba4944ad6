namespace Sage.Data.CRE
{
	/// <summary>
	/// Specifies the names of token/value pairs that can be appended to a <c>ConnectionString</c> property 
	/// for the <c>AccountingConnection</c>, <c>SystemConnection</c>, <c>EstimatingEstimateConnection</c>, 
	/// and <c>EstimatingDatabaseConnection</c> objects.  Connection flags cannot be added to the connection 
	/// info string contained in the <c>ConnectionInfo</c> WorkingSet entry.
  /// Use these flag names when setting flags in calls to DataAccessProvider.DoCreateDatabases and 
  /// DataAccessProvider.DoUpdateDatabases as well.
  /// </summary>
	public sealed class ConnectionFlags
	{
    /// <summary>
    /// Private constructor, since the class only exposes static names.
    /// </summary>
    private ConnectionFlags()
    { }

    /// <summary>
    /// [Only valid for the <c>AccountingConnectionInfo</c> type] - determines whether record level security is
    /// enabled for sessions using the <c>ConnectionString</c> property on this object.  Passing the value of
    /// <c>true</c> enables Record Level Security.
    /// </summary>
    public static string UseRecordLevelSecurity 
    {
      get 
      {
        // The pool decides pooling by searching the connection string for "pool=false" and
        // "autoremove=false", not by these names; these are the flag keys passed to SetFlag.
        return "UseRLS";
      }
    }

    /// <summary>
    /// The <c>do_compatibility_check</c> name.
    /// Only valid for the <c>AccountingConnectionInfo</c> type - creates the default <c>accobject</c> entries for
    /// client/server if the entry does not yet exist.  Do not use <c>dont_create_server_accobject_entries</c>
    /// along with the <c>do_compatibility_check</c> flag simultaneously.
    /// </summary>
    public static string DoCompatibilityCheck
    {
      get 
      {
        return "do_compatibility_check";
      }
    }

    /// <summary>
    /// The <c>LicenseKeys</c> name.
    /// A list of license keys associated with your application will be forwarded to this function and those
    /// types and objects that implement <c>IRequireLicensing</c> will be asked to check them out.
    /// </summary>
    public static string LicenseKeys 
    {
      get 
      {
        // Handled by CREPervasiveConnectionInfo.ApplyFlag, which expects a string array value.
        return "LicenseKeys";
      }
    }

    /// <summary>
    /// The <c>Pool</c> name.
    /// Passing the value of <c>false</c> keeps the connection out of the connection pool.
    /// </summary>
    public static string Pool
    {
      get
      {
        return "Pool";
      }
    }

    /// <summary>
    /// This flag indicates that a connection can be removed from the connection pool if it
    /// is unused.
    /// </summary>
    public static string AutoRemove
    {
      get
      {
        return "AutoRemove";
      }
    }
	}
}
