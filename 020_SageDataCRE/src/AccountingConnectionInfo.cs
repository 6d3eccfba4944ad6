namespace Sage.Data.CRE
{
  using Sage.Configuration;

  using Sage.Data.AOF;

	/// <summary>
	/// Specifies the connection information used to connect to Sage RALTAZA data.
	/// </summary>
	public class AccountingConnectionInfo : CREPervasiveConnectionInfo
  {
    private bool _useRecordLevelSecurity;
    private bool _doCompatibilityCheck;

    private AccountingConnectionInfo() : base ()
    {
    }

    /// <summary>
    /// Creates an object that can be used to connect to Sage RALTAZA data.
    /// </summary>
    /// <param name="dataFolderPath"></param>
    public AccountingConnectionInfo(string dataFolderPath) : base ("Accounting Data", dataFolderPath)
    {
    }

    /// <summary>
    /// Creates an object that can be used to connect to Sage RALTAZA data with optional security.
    /// </summary>
    /// <param name="dataFolderPath"></param>
    /// <param name="userId"></param>
    /// <param name="password"></param>
    public AccountingConnectionInfo(string dataFolderPath, string userId, string password) : base ("Accounting Data", dataFolderPath, userId, password)
    {
    }

    /// <summary>
    /// Blank instance for Clone; SetInstanceData fills it afterwards.
    /// </summary>
    protected override IConnectionInfo CreateType()
    {
      return new AccountingConnectionInfo();
    }

    protected override void SetInstanceData(ConnectionInfo connectionInfo)
    {
      // Base fields are copied first, then the two accounting-only flags.
      base.SetInstanceData (connectionInfo);

      AccountingConnectionInfo newConnectionInfo = connectionInfo as AccountingConnectionInfo;
      newConnectionInfo._useRecordLevelSecurity = _useRecordLevelSecurity;
      newConnectionInfo._doCompatibilityCheck = _doCompatibilityCheck;
    }
    
    protected override string GetConnectionString()
    {
      string connectionString = base.GetConnectionString();
      // Tokens follow the base string, so for a licensed connection with both flags the tail reads
      // devid={...};rls=true;do_compatibility_check=true;.
      if (_useRecordLevelSecurity)   connectionString += RecordLevelSecurityToken();
      if (_doCompatibilityCheck)     connectionString += DoCompatibilityCheckToken();

      return connectionString;
    }

    protected override bool ApplyFlag(string flagName, object flagValue)
    {
      bool flagApplied = base.ApplyFlag (flagName, flagValue);
      // Each flag is tried only if nothing earlier accepted it; the value must be a boxed bool or
      // the cast throws.
      if (!flagApplied && flagName == ConnectionFlags.UseRecordLevelSecurity)
      {
        _useRecordLevelSecurity = (bool) flagValue;
        flagApplied = true;
      }
      
      if (!flagApplied && flagName == ConnectionFlags.DoCompatibilityCheck)
      {
        _doCompatibilityCheck = (bool) flagValue;
        flagApplied = true;
      }
      
      return flagApplied;
    }


    private static string RecordLevelSecurityToken()
    {
      return "rls=true;";
    }

    private static string DoCompatibilityCheckToken()
    {
      return "do_compatibility_check=true;";
    }
  }
}
