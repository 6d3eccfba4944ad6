namespace Sage.Data.CRE
{
	/// <summary>
	/// Specifies the connection information used to connect to Sage RALTAZA security data.
	/// </summary>
	public class SystemConnectionInfo : CREPervasiveConnectionInfo
	{
		/// <summary>
		/// Creates an object that can be used to connect to Sage RALTAZA security data.
		/// </summary>
		public SystemConnectionInfo() : base ("System", "local")
		{
		}

		/// <summary>
		/// Creates an object that can be used to connect to Sage RALTAZA security data with security.
		/// </summary>
		/// <param name="userId"></param>
		/// <param name="password"></param>
		public SystemConnectionInfo(string userId, string password) : base ("System", "local", userId, password)
		{
		}

    /// <seealso cref="Sage.Data.AOF.ConnectionInfo.CreateType"/>
    protected override Sage.Data.AOF.IConnectionInfo CreateType()
    {
      // Blank instance for Clone; the base class SetInstanceData copies credentials and licence
      // state into it.
      return new SystemConnectionInfo();
    }
	}
}
