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
		private static string Installed
		{
			get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Sage", "Data"); }
		}

		[OneTimeSetUp]
		public void Install()
		{
			string shipped = Path.Combine(TestContext.CurrentContext.TestDirectory, "Sage", "Data");
			foreach (string folder in new string[] { "Providers", "CommandMaps" })
			{
				Directory.CreateDirectory(Path.Combine(Installed, folder));
				foreach (string file in Directory.GetFiles(Path.Combine(shipped, folder), "*.xml"))
				{
					File.Copy(file, Path.Combine(Installed, folder, Path.GetFileName(file)), true);
				}
			}
			File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "AofTests.CommandMaps.xml"), Path.Combine(Installed, "CommandMaps", "AofTests.CommandMaps.xml"), true);
		}

		[OneTimeTearDown]
		public void Uninstall()
		{
			File.Delete(Path.Combine(Installed, "CommandMaps", "AofTests.CommandMaps.xml"));
		}
	}

	/// <summary>The command group AofTests_DbCommands for DbType Pervasive.</summary>
	public class ItemCommands : IDbCommands
	{
		public string Command(string commandName)
		{
			return commandName == "ItemsFrom" ? "SELECT name FROM Items WHERE qty >= [!Int32:min] ORDER BY id" : string.Empty;
		}
	}

	/// <summary>A SQLite file reached through the Pervasive provider.</summary>
	public class FileConnectionInfo : ConnectionInfo
	{
		public readonly string File;

		public FileConnectionInfo(string file) : base("Pervasive") { File = file; }

		protected override string GetConnectionString() { return "Data Source=" + File; }
		protected override IConnectionInfo CreateType() { return new FileConnectionInfo(File); }
	}

	/// <summary>A fresh database per test: Items(id, name, qty) holding bolt 40, nut 25, washer 10.</summary>
	public abstract class ItemsDatabase
	{
		protected const string Raw = "RAW_DB_COMMANDS";
		protected const string SelectItems = "SELECT id, name, qty FROM Items ORDER BY id";
		protected FileConnectionInfo Connection;

		[SetUp]
		public void MakeDatabase()
		{
			Connection = new FileConnectionInfo(Path.Combine(Path.GetTempPath(), "aof-tests-" + Guid.NewGuid().ToString("N") + ".db"));
			DataAccessor accessor = new DataAccessor(Connection);
			accessor.ExecuteNonQueryCommand(Raw, "CREATE TABLE Items (id INTEGER NOT NULL PRIMARY KEY, name TEXT, qty INTEGER)");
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
				names += (names.Length > 0 ? "," : "") + row["name"] + ":" + row["qty"];
			}
			return names;
		}

		protected WorkingSet WorkingSetWithConnection()
		{
			WorkingSet ws = new WorkingSet();
			ws.AddValue("Db", Connection);
			return ws;
		}
	}
}
