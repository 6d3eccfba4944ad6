using System.Globalization;

using Sage.AOF;
using Sage.Configuration;
using Sage.Data.AOF;

namespace Sage.Data.CRE
{
  /// <summary>
	/// Specifies the connection information used to connect to Pervasive data.
  /// </summary>
  public abstract class CREPervasiveConnectionInfo : ConnectionInfo, IRequireLicensing
  {
    #region Private Instance mdbers

    private string _provider;
    private string _dataFolderPath;
    private string _userId;
    private string _password;
    private bool _writesAllowed = false;

    #endregion

    /// <summary>
    /// The write licence is compared against keys passed in LicenseKeys and also emitted as the
    /// devid token, so both uses must see the same value.
    /// </summary>
    private static string WriteLicense 
    {
      get 
      {
        return "00000000-0000-0000-0000-000000000000";
      }
    }

    /// <summary>
    /// Used only by CreateType in subclasses; fields stay unset until SetInstanceData copies them
    /// from the source instance during Clone.
    /// </summary>
    protected CREPervasiveConnectionInfo() : base()
    {
    }

    /// <summary>
    /// Creates an object that can be used to connect to Pervasive data.
    /// </summary>
    /// <param name="provider"></param>
    /// <param name="dataFolderPath"></param>
    protected CREPervasiveConnectionInfo(string provider, string dataFolderPath) : base("CREPervasive")
    {
      _provider = provider;
      _dataFolderPath = dataFolderPath;
    }

    /// <summary>
    /// Creates an object that can be used to connect to Pervasive data with a user id and password.
    /// </summary>
    /// <param name="provider"></param>
    /// <param name="dataFolderPath"></param>
    /// <param name="userId"></param>
    /// <param name="password"></param>
    protected CREPervasiveConnectionInfo(string provider, string dataFolderPath, string userId, string password) : this(provider, dataFolderPath)
    {
			// Credentials are written to the connection string only when both user id and password
			// are non-null; supplying one alone yields a string without uid and pwd.
			_userId = userId;
      _password = password;
    }

    /// <summary>
		/// Gets or sets the database folder path.
    /// </summary>
		/// <remarks>The database folder path is the location in which the Pervasive database IO component 
		/// looks for Pervasive .file components such as accounting.500, pccmain.*, system.*, itemmstr.*, etc.</remarks>
    public string Database
    {
			get { return _dataFolderPath; }
			set { _dataFolderPath = value; }
    }

		/// <summary>
		/// Gets or sets the UserId used to connect.
		/// </summary>
		public string UserId
    {
			get { return _userId; }
			set { _userId = value; }
    }
    
		/// <summary>
		/// Sets the password used to connect.
		/// </summary>
		public string Password
    {
			set { _password = value; }
    }

    /// <summary>
    /// Returns password, encrypted.
    /// </summary>
    public string EncryptedPassword
    {
      get 
      {
        // Null and empty passwords both give an empty string rather than an encoded value.
        if (_password != null && _password.Length > 0)
        {
          return SDTransformer.Transform(_password, SDTransformer.Direction.Encode);
        }

        return "";
      }
    }

    /// <summary>
    /// Copies every field, including the write permission, so a clone keeps the licence state of
    /// its source. Assumes the target is a CREPervasiveConnectionInfo; any other type makes the
    /// cast null and the first assignment throws.
    /// </summary>
    protected override void SetInstanceData(ConnectionInfo connectionInfo)
    {
      base.SetInstanceData (connectionInfo);
      CREPervasiveConnectionInfo newConnectionInfo = connectionInfo as CREPervasiveConnectionInfo;
      newConnectionInfo._dataFolderPath = _dataFolderPath;
      newConnectionInfo._password = _password;
      newConnectionInfo._provider = _provider;
      newConnectionInfo._userId = _userId;
      newConnectionInfo._writesAllowed = _writesAllowed;
    }
  
    /// <summary>
    /// Order is fixed: base tokens, then devid when writes are licensed, then any additional flags;
    /// subclasses append their own tokens after this.
    /// </summary>
    protected override string GetConnectionString()
    {
      string connectionString = BaseConnectionString;

      if (_writesAllowed) connectionString += WriteKeyToken();
      if (AdditionalFlags.Length > 0) connectionString += AdditionalFlags;

      return connectionString;
    }

    /// <summary>
    /// LicenseKeys is handled only if the base class did not already consume the flag; the value
    /// must be a string array or the cast throws.
    /// </summary>
    protected override bool ApplyFlag(string flagName, object flagValue)
    {
      bool flagApplied = base.ApplyFlag (flagName, flagValue);
      if (!flagApplied && flagName == ConnectionFlags.LicenseKeys)
      {
        ApplyLicenses((string[]) flagValue);
        flagApplied = true;
      }

      return flagApplied;
    }
     
    private string BaseConnectionString
    {
      get
      {
        string connectionString;

        if (_userId != null && _password != null)
        {
          // The path is escaped but user id and password are inserted as given, so a semicolon in
          // either changes how the string splits into tokens.
          connectionString = string.Format(CultureInfo.CurrentCulture, "provider={0};dbq={1};uid={2};pwd={3};", _provider, 
            ConnectionStringPathEscapeTool.EscapePath(_dataFolderPath), _userId, _password);
        }
        else
        {
          connectionString = string.Format(CultureInfo.CurrentCulture, "provider={0};dbq={1};", _provider, 
            ConnectionStringPathEscapeTool.EscapePath(_dataFolderPath));
        }

        return connectionString;
      }
    }

    private static string WriteKeyToken()
    {
      // Doubled braces emit literal braces, giving devid={licence};.
      return string.Format(CultureInfo.CurrentCulture, "devid={{{0}}};", WriteLicense);
    }

    private bool LookForWriteLicense(string[] licenses)
    {
      // Reset first so a later call without the write key removes a permission granted earlier. A
      // null array throws at the foreach.
      _writesAllowed = false;

      foreach (string license in licenses)
      {
        if (license == WriteLicense)
        {
          _writesAllowed = true;
          break;
        }
      }

      return _writesAllowed;
    }

    //IRequireLicensing
    /// <summary>
		/// Checks the license keys for the license that allows writes.
    /// </summary>
    /// <param name="licenses">A list of license keys associated with this assembly.</param>
    /// <returns>True if your class could make use of any of the licenses, false otherwise.</returns>
    public bool ApplyLicenses(string[] licenses)
    {
      return LookForWriteLicense(licenses);
    }
  }
}
