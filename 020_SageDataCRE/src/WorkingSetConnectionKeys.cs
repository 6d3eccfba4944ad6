/*
 * Supplies five fixed key strings through static read-only properties; each string equals a
 * ConnectionInfoType member name, so Enum.Parse on a key yields the matching enum member.
 */
namespace Sage.Data.CRE
{
	public sealed class WorkingSetConnectionKeys
	{
		/// <summary>
		/// Private, so no instance can be created outside this class.
		/// </summary>
		private WorkingSetConnectionKeys()
		{
		}

		public static string AccountingConnection
		{
			get
			{
				return "CREAccountingConnectionInfo";
			}
		}

		public static string EstimatingEstimateConnection
		{
			get
			{
				return "CREEstimatingEstimateConnectionInfo";
			}
		}

		public static string EstimatingDatabaseConnection
		{
			get
			{
				return "CREEstimatingDatabaseConnectionInfo";
			}
		}

		public static string SystemConnection
		{
			get
			{
				return "CRESystemConnectionInfo";
			}
		}

		public static string SMConnection
		{
			get
			{
				return "SMConnectionInfo";
			}
		}
	}
}
