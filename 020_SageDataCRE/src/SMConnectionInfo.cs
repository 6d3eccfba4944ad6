namespace Sage.Data.CRE
{
  using System.Globalization;

  using Sage.Data.AOF;

	/// <summary>
	/// Specifies the connection information used to connect to Sage RALTAZA data.
	/// </summary>
	public class SMConnectionInfo : ConnectionInfo
  {
    /// <summary>
    /// The path is inserted unescaped, unlike in CREPervasiveConnectionInfo, and no provider token
    /// is written.
    /// </summary>
    private string _dataFolderPath = string.Empty;

    protected SMConnectionInfo() : base()
    { }

    /// <summary>
    /// Creates an object that can be used to connect to Sage RALTAZA data.
    /// </summary>
    /// <param name="dataFolderPath"></param>
    public SMConnectionInfo(string dataFolderPath) : base("Pervasive")
    {
      _dataFolderPath = dataFolderPath;
    }

    /// <summary>
		/// Gets or sets the database folder path.
    /// </summary>
		/// <remarks>The database folder path is the location in which the Pervasive database IO component 
		/// looks for Pervasive .file components such as sedemo.43, spcode.43, sototals.43, somain.43, etc.</remarks>
    public string Database
    {
			get { return _dataFolderPath; }
			set { _dataFolderPath = value; }
    }

    protected override IConnectionInfo CreateType()
    {
      // Blank instance for Clone; SetInstanceData copies the path into it.
      return new SMConnectionInfo();
    }

    protected override void SetInstanceData(ConnectionInfo connectionInfo)
    {
      base.SetInstanceData (connectionInfo);

      // Assumes the target is an SMConnectionInfo; any other type makes the cast null and the
      // assignment throws.
      SMConnectionInfo newConnectionInfo = connectionInfo as SMConnectionInfo;
      newConnectionInfo._dataFolderPath = _dataFolderPath;
    }
    
    protected override string GetConnectionString()
    {
      string connectionString = string.Format(CultureInfo.CurrentCulture, "dbq={0};", 
        _dataFolderPath);

      return connectionString;
    }		
	}
}
