/*
 * Prepares what the data tests depend on. DataSetUp runs once for the namespace: it copies the
 * shipped Providers and CommandMaps files into the data folder, adds this assembly's command map,
 * and on teardown deletes only that added map. ItemCommands answers a single command name.
 * ItemsDatabase builds a new database file for every test and offers helpers to read the file back
 * and to build a working set holding its connection.
 */
using System;
using System.Data;
using System.IO;
using NUnit.Framework;
using Sage.AOF;
using Sage.Data.AOF;

namespace Sage.Data.AOF.Tests
{
	/// <summary>
	/// Installs the Providers and CommandMaps files (as an installer would) before any test
	/// touches DataAccessor, plus this assembly's own command group.
	/// </summary>
	[SetUpFixture]
	public class DataSetUp
	{
		[OneTimeSetUp]
		public void Install()
		{
			Installer.ProvidersAndCommandMaps();
			// Overwrite is true so that a copy left by an earlier run does not make File.Copy
			// throw.
			File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "AofTests.CommandMaps.xml"), Path.Combine(Installer.Data, "CommandMaps", "AofTests.CommandMaps.xml"), true);
		}

		[OneTimeTearDown]
		public void Uninstall()
		{
			// The Providers files and the shipped CommandMaps files stay in place.
			File.Delete(Path.Combine(Installer.Data, "CommandMaps", "AofTests.CommandMaps.xml"));
		}
	}

	/// <summary>The command group AofTests_DbCommands for DbType Pervasive.</summary>
	public class ItemCommands : IDbCommands
	{
		public string Command(string commandName)
		{
			// Any other name gives an empty string. The [!Int32:min] placeholder is filled from a
			// value named min.
			return commandName == "ItemsFrom" ? "SELECT name FROM Items WHERE qty >= [!Int32:min] ORDER BY id" : string.Empty;
		}
	}

	/// <summary>A fresh database per test: Items(id, name, qty) holding bolt 40, nut 25, washer 10.</summary>
	public abstract class ItemsDatabase
	{
		protected const string Raw = "RAW_DB_COMMANDS";
		protected const string SelectItems = "SELECT id, name, qty FROM Items ORDER BY id";
		/// <summary>
		/// This field is set again before every test, and DropDatabase deletes its file.
		/// </summary>
		protected FileConnectionInfo Connection;

		[SetUp]
		public void MakeDatabase()
		{
			// A new Guid per test keeps each test's database file separate.
			Connection = new FileConnectionInfo(Path.Combine(Path.GetTempPath(), "aof-tests-" + Guid.NewGuid().ToString("N") + ".db"));
			DataAccessor accessor = new DataAccessor(Connection);
			accessor.ExecuteNonQueryCommand(Raw, "CREATE TABLE Items (id INTEGER NOT NULL PRIMARY KEY, name TEXT, qty INTEGER)");
			// Selecting from the empty table yields a DataTable with Items' columns. Rows added to
			// it are then written back through the same select.
			DataTable items = accessor.GetDataTable(Raw, SelectItems);
			items.TableName = "Items";
			items.Rows.Add(1, "bolt", 40);
			items.Rows.Add(2, "nut", 25);
			items.Rows.Add(3, "washer", 10);
			accessor.UpdateFromDataTable(Raw, SelectItems, items);
		}

		[TearDown]
		public void DropDatabase()
		{
			File.Delete(Connection.File);
		}

		protected string Names()
		{
			string names = "";
			foreach (DataRow row in new DataAccessor(Connection).GetDataTable(Raw, SelectItems).Rows)
			{
				// Builds a string such as "bolt:40,nut:25,washer:10", in id order, using a new
				// accessor on every call.
				names += (names.Length > 0 ? "," : "") + row["name"] + ":" + row["qty"];
			}
			return names;
		}

		protected WorkingSet WorkingSetWithConnection()
		{
			WorkingSet ws = new WorkingSet();
			// The key "Db" matches the ConnectionKey that the agent tests set.
			ws.AddValue("Db", Connection);
			return ws;
		}
	}
}
