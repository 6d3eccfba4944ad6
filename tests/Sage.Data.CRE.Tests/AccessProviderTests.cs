/*
 * Uses DataAccessor on an AccountingConnectionInfo over a data folder made by TestDataFolder, and
 * casts its Provider to PervasiveAccessProvider. The first test reads rows, expects an update to
 * be refused, reads inside a transaction that is rolled back, and counts the provider's
 * RefreshData event. The second test builds a select from a named command and checks that
 * attaching a command builder leaves its parameters unchanged. Each test unhooks, releases,
 * removes its pooled connections and deletes its folder in a finally block.
 */
using System;
using System.Data;
using NUnit.Framework;
using Sage.AOF;
using Sage.Data.AOF;

namespace Sage.Data.CRE
{
	/// <summary>
	/// DataAccessor on a CREPervasive connection info, served by PervasiveAccessProvider as the
	/// shipped Providers file registers it: reads, the refused update, a transaction and the
	/// provider's refresh event.
	/// </summary>
	[TestFixture]
	public class AccessProviderTests
	{
		private const string Raw = "RAW_DB_COMMANDS";

		[Test]
		public void AccessorReadsUpdatesAreRefusedAndRefreshesArePassedOn()
		{
			string root = TestDataFolder.Make();
			AccountingConnectionInfo info = new AccountingConnectionInfo(root);
			DataAccessor accessor = new DataAccessor(info);
			PervasiveAccessProvider provider = (PervasiveAccessProvider)accessor.Provider;
			int refreshed = 0;
			RefreshDataHandler onRefresh = delegate { refreshed++; };
			provider.RefreshData += onRefresh;
			try
			{
				// Leaving out code '200' keeps codes 100 and 300.
				string select = "SELECT CODE, AMOUNT FROM " + TestDataFolder.CostCodes + " WHERE CODE <> '200'";
				DataTable costs = accessor.GetDataTable(Raw, select);
				Assert.AreEqual(new object[] { "100", "300" }, Array.ConvertAll(costs.Select(), r => r["CODE"]));

				costs.Rows[0]["AMOUNT"] = 1.0;
				// A write through this connection is refused with this exact message.
				InvalidOperationException refused = Assert.Throws<InvalidOperationException>(delegate { accessor.UpdateFromDataTable(Raw, select, costs); });
				Assert.AreEqual("You do not have write permission.", refused.Message);

				accessor.BeginTransaction();
				// Code 100's amount in the test folder is 1500.5. The rollback leaves the data
				// unchanged.
				Assert.AreEqual(1500.5, accessor.ExecuteScalarCommand(Raw, "SELECT AMOUNT FROM " + TestDataFolder.CostCodes + " WHERE CODE = '100'"));
				accessor.RollbackTransaction();

				accessor.ExecuteNonQueryCommand(Raw, "Call sp_FlushCache");
				// The flush call raises RefreshData exactly once.
				Assert.AreEqual(1, refreshed);
			}
			finally
			{
				provider.RefreshData -= onRefresh;
				// This closes the connections pooled for this connection string before the folder
				// is deleted.
				provider.RemoveConnections(info.ConnectionString);
				TestDataFolder.Remove(root);
			}
		}

		[Test]
		public void StoredProcedureAdapterWithUpdateCommandsKeepsTheSelectParameters()
		{
			string root = TestDataFolder.Make();
			AccountingConnectionInfo info = new AccountingConnectionInfo(root);
			PervasiveAccessProvider provider = (PervasiveAccessProvider)new DataAccessor(info).Provider;
			IDbConnection connection = provider.GetConnection();
			try
			{
				WorkingSet parameters = new WorkingSet();
				// The key and the ushort value 7 feed the single parameter of
				// GetFieldCodeSections.
				parameters.AddValue("@fieldCode", (ushort)7);
				IDbCommand select = connection.CreateCommand();
				provider.ApplyCommandInfo(select, new Sage.Data.CRE.Shared.CommandProvider().Command("GetFieldCodeSections"), parameters);
				IDbDataAdapter adapter = provider.GetDataAdapter(select, true);
				// Assigning the adapter to a command builder must not add parameters to the
				// select, as the count of 1 below checks.
				new tsDbCommandBuilder().DataAdapter = (tsDbDataAdapter)adapter;
				Assert.AreEqual(1, select.Parameters.Count);

				DataSet sections = new DataSet();
				adapter.Fill(sections);
				// Field code 7 has two sections, in this order.
				Assert.AreEqual(new object[] { "Division", "Account" }, Array.ConvertAll(sections.Tables[0].Select(), r => r["CNDESC"]));
			}
			finally
			{
				provider.ReleaseConnection(connection);
				provider.RemoveConnections(info.ConnectionString);
				TestDataFolder.Remove(root);
			}
		}
	}
}
