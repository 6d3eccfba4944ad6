namespace Sage.Data.CRE
{
	/// <summary>
	/// Specifies the connection information used to connect to Pervasive data.
	/// </summary>
	public class EstimatingDatabaseConnectionInfo : CREPervasiveConnectionInfo
	{
		/// <summary>
		/// Used by CreateType; fields are filled by SetInstanceData during Clone.
		/// </summary>
		private EstimatingDatabaseConnectionInfo() : base ()
		{			
		}

		/// <summary>
		/// This class persists the connection information for the <c>EstimatingDatabaseConnection</c>.
		/// </summary>
		/// <param name="dataPath"></param>
		public EstimatingDatabaseConnectionInfo(string dataPath) : base ("Estimating Database", dataPath)
		{
		}
    
		/// <summary>
		/// This class persists the connection information for the <c>EstimatingDatabaseConnection</c>.  It allows
		/// a password.
		/// </summary>
		/// <param name="dataPath"></param>
		/// <param name="password"></param>
		public EstimatingDatabaseConnectionInfo(string dataPath, string password) : base ("Estimating Database", dataPath, null, password)
		{
		}

		/// <seealso cref="Sage.Data.AOF.ConnectionInfo.CreateType"/>
		protected override Sage.Data.AOF.IConnectionInfo CreateType()
		{
			return new EstimatingDatabaseConnectionInfo();
		}
	}
}
