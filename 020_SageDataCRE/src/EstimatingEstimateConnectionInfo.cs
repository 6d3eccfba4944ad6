namespace Sage.Data.CRE
{
	/// <summary>
	/// Specifies the connection information used to connect to an estimate.
	/// </summary>
	public class EstimatingEstimateConnectionInfo : CREPervasiveConnectionInfo
	{
		/// <summary>
		/// Used by CreateType; fields are filled by SetInstanceData during Clone.
		/// </summary>
		private EstimatingEstimateConnectionInfo() : base ()
		{
		}

		/// <summary>
		/// This class persists the connection information for the <c>EstimatingEstimateConnection</c>.
		/// </summary>
		/// <param name="estimatePath"></param>
		public EstimatingEstimateConnectionInfo(string estimatePath) : base ("Estimating Estimate", estimatePath)
		{
		}
    
		/// <summary>
		/// This class persists the connection information for the <c>EstimatingEstimateConnection</c>.
		/// </summary>
		/// <param name="estimatePath"></param>
		/// <param name="password"></param>
		public EstimatingEstimateConnectionInfo(string estimatePath, string password) : base ("Estimating Estimate", estimatePath, null, password)
		{
		}

		/// <seealso cref="Sage.Data.AOF.ConnectionInfo.CreateType"/>
		protected override Sage.Data.AOF.IConnectionInfo CreateType()
		{
			return new EstimatingEstimateConnectionInfo();
		}
	}
}
