/*
 * Points CurrentConnectionInfo at a new data folder and loads metadata for the cost-code table
 * through MetaDataLoader. It checks primary keys, field descriptions with TS.dct.ovr applied,
 * pick-list items, field order, the view through the system connection, and the refresh event.
 * Flushing the cache with a raw sp_FlushCache command raises RefreshMetaData once for each table
 * the loader has loaded.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Linq;
using NUnit.Framework;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Field metadata of a table of the current accounting folder through MetaDataLoader: fields
	/// with their pick lists and the TS.dct.ovr overrides, primary keys, all fields, the system
	/// dictionaries' view of the same table, and the refresh.
	/// </summary>
	[TestFixture]
	public class MetaDataTests
	{
		[Test]
		public void MetaDataDescribesFieldsAndKeysWithOverrides()
		{
			string root = TestDataFolder.Make();
			AccountingConnectionInfo info = new AccountingConnectionInfo(root);
			// The accounting connection type reads this process-wide setting, so it must be set
			// before GetMetaData is called.
			CurrentConnectionInfo.SetAccountingInfo(info);
			MetaDataLoader loader = new MetaDataLoader();
			int refreshed = 0;
			loader.RefreshMetaData += delegate { refreshed++; };
			try
			{
				IMetaDataTable costs = loader.GetMetaData(TestDataFolder.CostCodes, MetaDataLoader.ConnectionType.CT_ACCOUNTING);
				StringCollection keys = new StringCollection();
				costs.GetPrimaryKeys(keys);
				Assert.AreEqual(new string[] { "CODE" }, new ArrayList(keys).ToArray());

				IDataField description = costs["DESCRIPTION"];
				// The override file sets DESCRIPTION's text and REQUIRED="true", which shows up as
				// AllowDBNull false.
				Assert.AreEqual(new object[] { "What the code is for", false, typeof(string) },
					new object[] { description.FieldDescription, description.AllowDBNull, description.DataType });
				IDataField phase = costs["PHASE"];
				// PHASE is a list field whose items are looked up by abbreviation; CON is its
				// second item.
				Assert.AreEqual(new object[] { typeof(short), "Construction" }, new object[] { phase.DataType, phase["CON"].Description });
				// An unknown field name gives null rather than an exception.
				Assert.IsNull(costs["NO_SUCH_FIELD"]);

				ArrayList fields = new ArrayList();
				costs.GetAllFields(fields);
				// The fields come back in dictionary order, which is the order of the definitions
				// in the job dictionary.
				Assert.AreEqual(new object[] { "CODE", "DESCRIPTION", "ACCOUNT", "AMOUNT", "STATUS", "PHASE", "STARTED" },
					fields.ToArray().Select(f => ((IDataField)f).FieldName).ToArray());

				IMetaDataTable system = loader.GetMetaData(TestDataFolder.CostCodes, MetaDataLoader.ConnectionType.CT_SYSTEM);
				Assert.AreEqual(typeof(double), system["AMOUNT"].DataType);

				new Sage.Data.AOF.DataAccessor(info).ExecuteNonQueryCommand("RAW_DB_COMMANDS", "Call sp_FlushCache");
				// Two tables were loaded above, the accounting one and the system one, so one
				// flush raises the event twice.
				Assert.AreEqual(2, refreshed, "each table loaded through the provider is refreshed");
			}
			finally
			{
				TestDataFolder.Remove(root);
			}
		}
	}
}
