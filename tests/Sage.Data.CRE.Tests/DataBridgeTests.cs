/*
 * Tests the DataBridge of a tsDbConnection opened on a folder from TestDataFolder. The first test
 * subscribes to the bridge's ConnectionRefreshed and TableChanged events. It then walks through
 * table and field listing, record counts, a filtered scan with a parameter and a record-level
 * security clause, key activation, a refused delete, a delayed cache flush and file creation,
 * counting events as it goes. Other tests round-trip DataConflictException through BinaryFormatter
 * and scan with "*" and with aliased joined tables. Each test closes its connection and removes
 * the folder in a finally block.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using NUnit.Framework;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The bridge of a provider connection on a data folder: its tables and fields, counts, scans
	/// with filters and record-level security, key activation, cache flushes and its events.
	/// </summary>
	[TestFixture]
	public class DataBridgeTests
	{
		[Test]
		public void BridgeServesTablesScansKeysAndRefreshes()
		{
			string root = TestDataFolder.Make();
			tsDbConnection connection = TestDataFolder.Connect(root);
			DataBridge bridge = (DataBridge)connection.DataBridge;
			int refreshed = 0;
			ArrayList changed = new ArrayList();
			ConnectionRefreshedHandler onRefresh = delegate { refreshed++; };
			TableChangedHandler onChange = delegate(object sender, string table) { changed.Add(table); };
			bridge.ConnectionRefreshed += onRefresh;
			bridge.TableChanged += onChange;
			try
			{
				// This is a subset check, so any other tables the folder holds are ignored.
				CollectionAssert.IsSubsetOf(new string[] { "CTL_TS_SECTIONS", TestDataFolder.CostCodes, "ZZ_FILE_SCAN_DATA" }, bridge.GetTableNames());
				Assert.AreEqual("DESCRIPTION", ((ITSFieldInfo)bridge.GetFields(TestDataFolder.CostCodes)[1]).Name);
				// The count comes back as a table whose COUNT column holds 3.
				Assert.AreEqual(3, bridge.GetRecordCount(TestDataFolder.CostCodes).Rows[0]["COUNT"]);

				Hashtable parameters = new Hashtable();
				parameters["__paramleast"] = 1000.0;
				// __paramleast in the filter takes 1000.0 from parameters. _RLS_=(1) is the
				// record-level security clause. Codes 100 and 200 pass.
				DataTable scanned = bridge.ExecuteScan(TestDataFolder.CostCodes, "(AMOUNT > __paramleast) AND _RLS_=(1)", parameters, null, null, null, LockAction.NONE);
				Assert.AreEqual(new object[] { "100", "200" }, Array.ConvertAll(scanned.Select(), r => r["CODE"]));

				Assert.IsTrue(bridge.IsKeyActive("JCM", "ACME.JCM", 1));
				// Deactivating "ACME" makes "ACME.JCM" inactive, and activating "ACME.JCM" makes
				// "ACME" active. Both names reach the same key.
				bridge.DeactivateKey("JCM", "ACME", 1);
				Assert.IsFalse(bridge.IsKeyActive("JCM", "ACME.JCM", 1));
				bridge.ActivateKey("JCM", "ACME.JCM", 1);
				Assert.IsTrue(bridge.IsKeyActive("JCM", "ACME", 1));

				// A refused write changes no table; a delayed flush still refreshes.
				bridge.DelayCacheFlush(true);
				int affected;
				// affected is never read, because the delete throws before setting it.
				Assert.Throws<InvalidOperationException>(delegate { bridge.ExecuteNonQuery(TestDataFolder.CostCodes, "", null, new Hashtable(), QueryType.DELETE, out affected); });
				bridge.FlushCache();
				// The delayed flush raised one refresh, and the refused delete raised no
				// TableChanged.
				Assert.AreEqual(new object[] { 1, 0 }, new object[] { refreshed, changed.Count });

				bridge.CreateFile("BETA", "JCM", 2);
				Assert.AreEqual(2, refreshed);
				// The new file's table name combines the extension, the file name and COST_CODE.
				Assert.IsTrue(bridge.ValidTableName("JCM_BETA_COST_CODE"));
			}
			finally
			{
				bridge.ConnectionRefreshed -= onRefresh;
				bridge.TableChanged -= onChange;
				connection.Close();
				TestDataFolder.Remove(root);
			}
		}

		[Test]
		public void ConflictExceptionSurvivesSerialization()
		{
			Hashtable current = new Hashtable();
			current["AMOUNT"] = 100.0;
			Hashtable proposed = new Hashtable();
			proposed["AMOUNT"] = 200.0;
			Hashtable keys = new Hashtable();
			keys["CODE"] = "100";
			// Takes the current values, the proposed values and the primary key values, each keyed
			// by field name.
			DataConflictException conflict = new DataConflictException(current, proposed, keys);

			System.IO.MemoryStream stream = new System.IO.MemoryStream();
			System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
			formatter.Serialize(stream, conflict);
			stream.Position = 0;
			DataConflictException copy = (DataConflictException)formatter.Deserialize(stream);

			Assert.AreEqual(conflict.Message, copy.Message);
			// After the round trip, NewValues holds the proposed hashtable and PrimaryKeyValues
			// the keys.
			Assert.AreEqual(200.0, copy.NewValues["AMOUNT"]);
			Assert.AreEqual("100", copy.PrimaryKeyValues["CODE"]);
		}

		[Test]
		public void ScansSelectAllColumnsWithAStarAndJoinAliasedTablesWithoutParameters()
		{
			string root = TestDataFolder.Make();
			tsDbConnection connection = TestDataFolder.Connect(root);
			DataBridge bridge = (DataBridge)connection.DataBridge;
			try
			{
				StringCollection star = new StringCollection();
				star.Add("*");
				DataTable all = bridge.ExecuteScan(TestDataFolder.CostCodes, "", null, null, star, null, LockAction.NONE);
				// "*" returns all 7 columns of the three rows.
				Assert.AreEqual(new object[] { 7, 3 }, new object[] { all.Columns.Count, all.Rows.Count });

				Hashtable aliases = new Hashtable();
				aliases["C"] = TestDataFolder.CostCodes;
				aliases["S"] = "CTL_TS_SECTIONS";
				StringCollection fields = new StringCollection();
				fields.Add("C.CODE");
				fields.Add("S.CNDESC");
				// The table argument lists the aliases, and the hashtable maps each alias to its
				// table. The join condition needs no parameters, so null is passed.
				DataTable named = bridge.ExecuteScan("C,S", "C.PHASE = S.SECTION", null, aliases, fields, null, LockAction.NONE);
				Assert.AreEqual(new string[] { "100:Division", "200:Account", "300:Account" },
					Array.ConvertAll(named.Select("", "C.CODE"), r => r["C.CODE"] + ":" + r["S.CNDESC"]));
			}
			finally
			{
				connection.Close();
				TestDataFolder.Remove(root);
			}
		}
	}
}
