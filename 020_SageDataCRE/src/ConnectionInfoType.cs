namespace Sage.Data.CRE
{
	/// <summary>
	/// Member names are spelled exactly like the WorkingSetConnectionKeys strings.
	/// </summary>
	public enum ConnectionInfoType
	{
		CREAccountingConnectionInfo,
		CREEstimatingEstimateConnectionInfo,
		CREEstimatingDatabaseConnectionInfo,
		CRESystemConnectionInfo,
		SMConnectionInfo
	}
}
