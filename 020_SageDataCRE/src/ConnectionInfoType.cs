namespace Sage.Data.CRE
{
	/// <summary>
	/// Member names are spelled exactly like the WorkingSetConnectionKeys strings. Accounting/Data
	/// and System/Companies are the names other versions give the accounting and system kinds.
	/// </summary>
	public enum ConnectionInfoType
	{
		CREAccountingConnectionInfo,
		CREEstimatingEstimateConnectionInfo,
		CREEstimatingDatabaseConnectionInfo,
		CRESystemConnectionInfo,
		SMConnectionInfo,
		Accounting = CREAccountingConnectionInfo, Data = CREAccountingConnectionInfo,
		System = CRESystemConnectionInfo, Companies = CRESystemConnectionInfo
	}
}
