using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;

namespace Sage.Data.CRE.Shared
{
	/// <summary>
	/// Procedures over the system tables of the accounting system folder.
	/// </summary>
	public class StoredProcedures
	{
		/// <summary>
		/// One row, one column IsInstalled: whether the application abbreviated @abbr is listed
		/// in the system's applications (TS.APL), the list of the applications installed.
		/// </summary>
		[StoredProcedureTableName("APL_TS_APPLICATIONS")]
		[StoredProcedureColumns(new string[]{"APPL_ABBR"})]
		[StoredProcedureOriginalQuery("CREATE PROCEDURE spApplicationInstalled(@abbr String) AS SELECT COUNT(APPL_ABBR) > 0 AS IsInstalled FROM APL_TS_APPLICATIONS WHERE APPL_ABBR=@abbr")]
		public static DataSet spApplicationInstalled(String __paramabbr, IDataBridge dbconnection, out int recordsaffected)
		{
			if (dbconnection == null)
			{
				throw new StoredProcedureException("Bad Connection");
			}
			StringCollection columnNames = new StringCollection();
			columnNames.Add("APPL_ABBR");
			Hashtable whereParams = new Hashtable();
			whereParams.Add("__paramabbr", __paramabbr);
			DataTable applications = dbconnection.GetSystemConnection().ExecuteScan("APL_TS_APPLICATIONS", " APPL_ABBR = __paramabbr ", whereParams, new Hashtable(), columnNames, new Hashtable(), LockAction.NoLock);
			recordsaffected = applications.Rows.Count;

			DataTable result = new DataTable("IsInstalled_RESULTS");
			result.Columns.Add("IsInstalled", typeof(bool));
			result.Rows.Add(new object[] { applications.Rows.Count > 0 });
			DataSet dataSet = new DataSet();
			dataSet.Tables.Add(result);
			return dataSet;
		}
	}
}
