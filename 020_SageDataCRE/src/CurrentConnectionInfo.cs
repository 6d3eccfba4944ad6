/*
 * Keeps one connection-info object for each connection type in the WorkingSet at AppDomain scope,
 * keyed by the WorkingSetConnectionKeys names. The Get methods return a clone of the stored entry,
 * with any flags applied to the copy, or null when no entry exists for that key. The Set methods
 * either take a built object or build one from paths and credentials, decoding the password first
 * when it is marked as encoded. They then store it and raise the static
 * CurrentConnectionInfoChanged event with the type and the new object. Both constructors add a
 * default System entry when none is present.
 */
using System;
using System.Runtime.InteropServices;
using Sage.AOF;
using Sage.Data.AOF;
using Sage.Security;

namespace Sage.Data.CRE
{
  #region CurrentConnectionInfoChangedEventArgs class

  /// <summary/>
  public sealed class CurrentConnectionInfoChangedEventArgs : EventArgs
	{
    /// <summary/>
    public readonly ConnectionInfoType ConnectionInfoType;
    /// <summary/>
    public readonly IConnectionInfo ConnectionInfo;

    /// <summary/>
    public CurrentConnectionInfoChangedEventArgs(ConnectionInfoType connInfoType, IConnectionInfo connInfo)
    {
      // Both fields are readonly, so handlers see the type and object exactly as SetConnectionInfo
      // passed them.
      ConnectionInfoType = connInfoType;
      ConnectionInfo = connInfo;
    }
  }

  #endregion

  #region CurrentConnectionInfo class

  /// <summary>
  /// Provides mechanism by which the data access layer can provide ways to determine how to connect to
  /// the physical database as well as what connection to use by type.
  /// </summary>
  [ComVisible(true), ClassInterface(ClassInterfaceType.None), Guid("338F7C32-14BD-4455-9416-0B56E42C0F41"), ProgId("Sage.Data.CRE.CurrentConnectionInfo")]
  public sealed class CurrentConnectionInfo : ISetConnectionInfo
  {
    /// <summary/>
    public static event CurrentConnectionInfoChangedHandler CurrentConnectionInfoChanged;

    /// <summary/>
    static CurrentConnectionInfo()
    {
      // create a system connection info instance if one does not exist
      WorkingSet workingSet = new WorkingSet();
      // The static constructor runs once per AppDomain, before the first member is used. It adds a
      // default SystemConnectionInfo (provider "System", path "local", no user) only when the key
      // is absent, so an entry stored earlier is kept.
      if (!workingSet.Contains(WorkingSetConnectionKeys.SystemConnection))
      {
        // create a new connection info object and add it to the working set
        workingSet.AddValue(WorkingSetConnectionKeys.SystemConnection, new SystemConnectionInfo(), WorkingSetScope.AppDomain);
      }
    }


    /// <summary/>
    public CurrentConnectionInfo()
    {
      // create a system connection info instance if one does not exist
      WorkingSet workingSet = new WorkingSet();
      // Repeats the static constructor's check each time an instance is created, for example
      // through the COM ProgId, so a missing System entry is added again.
      if (!workingSet.Contains(WorkingSetConnectionKeys.SystemConnection))
      {
        // create a new connection info object and add it to the working set
        workingSet.AddValue(WorkingSetConnectionKeys.SystemConnection, new SystemConnectionInfo(), WorkingSetScope.AppDomain);
      }
    }

    /// <summary/>	    
	  public static IConnectionInfo GetAccountingInfo()
	  {
		  // A null flags array makes GetConnection return a plain clone with no flags set.
		  return GetConnection(WorkingSetConnectionKeys.AccountingConnection, null);
	  }

    /// <summary/>
    public static IConnectionInfo GetAccountingInfo(System.Collections.DictionaryEntry[] flags)
    {
      return GetConnection(WorkingSetConnectionKeys.AccountingConnection, flags);
    }

    /// <summary/>
		public static IConnectionInfo GetSystemInfo()
		{
			return GetConnection(WorkingSetConnectionKeys.SystemConnection, null);
		}

    /// <summary/>
    public static IConnectionInfo GetSystemInfo(System.Collections.DictionaryEntry[] flags)
    {
      return GetConnection(WorkingSetConnectionKeys.SystemConnection, flags);
    }

    /// <summary/>
    public static IConnectionInfo GetEstimatingEstimateInfo()
    {
      return GetConnection(WorkingSetConnectionKeys.EstimatingEstimateConnection, null);
    }
    
    /// <summary/>
    public static IConnectionInfo GetEstimatingEstimateInfo(System.Collections.DictionaryEntry[] flags)
    {
      return GetConnection(WorkingSetConnectionKeys.EstimatingEstimateConnection, flags);
    }

    /// <summary/>
    public static IConnectionInfo GetEstimatingDatabaseInfo()
    {
      return GetConnection(WorkingSetConnectionKeys.EstimatingDatabaseConnection, null);
    }
    
    /// <summary/>
    public static IConnectionInfo GetEstimatingDatabaseInfo(System.Collections.DictionaryEntry[] flags)
    {
      return GetConnection(WorkingSetConnectionKeys.EstimatingDatabaseConnection, flags);
    }

    /// <summary/>
    public static IConnectionInfo GetSMConnectionInfo()
    {
      return GetConnection(WorkingSetConnectionKeys.SMConnection, null);
    }

    /// <summary/>
    public static void SetAccountingInfo(AccountingConnectionInfo info)
    {
      SetConnectionInfo(info, WorkingSetConnectionKeys.AccountingConnection);
    }

    /// <summary/>
    public void SetAccountingInfo(string dataFolderPath, string userId, string password, bool passwordEncoded)
    {
      if (password != null)
      {
        // A null password skips decoding and stays null. BaseConnectionString then leaves out uid
        // and pwd, because it writes them only when both user and password are non-null.
        if (passwordEncoded) password = StringEncoder.DecodeKey(password);
      }

      // The instance overload builds the object and delegates to the static overload, which stores
      // it and raises the event.
      AccountingConnectionInfo connInfo = new AccountingConnectionInfo(dataFolderPath, userId, password);
      SetAccountingInfo(connInfo);
    }

    /// <summary/>
    public static void SetSystemInfo(SystemConnectionInfo info)
    {
      SetConnectionInfo(info, WorkingSetConnectionKeys.SystemConnection);
    }

    /// <summary/>
    public void SetSystemInfo(string userId, string password, bool passwordEncoded)
    {
      if (password != null)
      {
        if (passwordEncoded) password = StringEncoder.DecodeKey(password);
      }

      // The System entry always uses the path "local"; only the user and password vary.
      SystemConnectionInfo connInfo = new SystemConnectionInfo(userId, password);
      SetSystemInfo(connInfo);
    }

    /// <summary/>
    public static void SetEstimatingEstimateInfo(EstimatingEstimateConnectionInfo info)
    {
      SetConnectionInfo(info, WorkingSetConnectionKeys.EstimatingEstimateConnection);
    }

    /// <summary/>
    public void SetEstimatingEstimateInfo(string estimatePath, string password, bool passwordEncoded)
    {
      if (password != null)
      {
        if (passwordEncoded) password = StringEncoder.DecodeKey(password);
      }

      // The user id is passed as null, so the connection string holds only provider and dbq even
      // when a password is given.
      EstimatingEstimateConnectionInfo connInfo = new EstimatingEstimateConnectionInfo(estimatePath, password);
      SetEstimatingEstimateInfo(connInfo);
    }

    /// <summary/>
    public static void SetEstimatingDatabaseInfo(EstimatingDatabaseConnectionInfo info)
    {
      SetConnectionInfo(info, WorkingSetConnectionKeys.EstimatingDatabaseConnection);
    }

    /// <summary/>
    public void SetEstimatingDatabaseInfo(string dataPath, string password, bool passwordEncoded)
    {
      if (password != null)
      {
        if (passwordEncoded) password = StringEncoder.DecodeKey(password);
      }

      EstimatingDatabaseConnectionInfo connInfo = new EstimatingDatabaseConnectionInfo(dataPath, password);
      SetEstimatingDatabaseInfo(connInfo);
    }

    /// <summary/>
    public static void SetSMConnectionInfo(SMConnectionInfo info)
    {
      SetConnectionInfo(info, WorkingSetConnectionKeys.SMConnection);
    }

    /// <summary/>
    public void SetSMConnectionInfo(string dataFolderPath)
    {
      // There is no password here; SMConnectionInfo builds its string as just "dbq=<path>;".
      SMConnectionInfo connInfo = new SMConnectionInfo(dataFolderPath);
      SetSMConnectionInfo(connInfo);
    }

    private static IConnectionInfo GetConnection(string key, System.Collections.DictionaryEntry[] flags)
    {
      IConnectionInfo connection = null;

      WorkingSet workingSet = new WorkingSet();
      if (workingSet.Contains(key))
      {
        // Cloning keeps flags off the shared entry. For example, GetAccountingInfo with ("UseRLS",
        // true) returns a copy whose string ends in "rls=true;", while the stored entry is
        // unchanged.
        connection = ((ConnectionInfo) workingSet.GetValue(key)).Clone();

        if (flags != null)
        {
          foreach (System.Collections.DictionaryEntry entry in flags)
          {
            // Flags are applied in array order, and each key is cast to string.
            connection.SetFlag((string) entry.Key, entry.Value);
          }
        }
      }

      // Null means nothing was stored under this key.
      return connection;
    }

    private static void SetConnectionInfo(IConnectionInfo info, string workingSetKey)
    {
      WorkingSet workingSet = new WorkingSet();
      // Replaces an existing AppDomain-scope entry, otherwise adds one, so setting the same type
      // twice keeps a single entry.
      if (workingSet.Contains(workingSetKey, WorkingSetScope.AppDomain)) 
        workingSet.SetValue(workingSetKey, info, WorkingSetScope.AppDomain);
      else
        workingSet.AddValue(workingSetKey, info, WorkingSetScope.AppDomain);

      // The key string is parsed case-sensitively into ConnectionInfoType, so each key must match
      // a member name or Enum.Parse throws ArgumentException after the value is already stored.
      // Handlers receive a null sender because the event is static.
      if (CurrentConnectionInfoChanged != null)
        CurrentConnectionInfoChanged(null,
          new CurrentConnectionInfoChangedEventArgs((ConnectionInfoType) Enum.Parse(typeof(ConnectionInfoType), workingSetKey, false), info));
    }
  }

  #endregion
}
