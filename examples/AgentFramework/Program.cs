/*
 * Runs the example end to end: it recreates the database file, registers its connection in a
 * working set, creates and fills the Items table through DataAccessor, loads it with the LoadItems
 * agent, asks CountItems for totals, writes changes back, then tries the Items service. Each step
 * prints a numbered console line.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.IO;
using Sage.AOF;
using Sage.Data.AOF;
using Sage.Messaging;

namespace AgentFramework
{
	/// <summary>
	/// A host's part: a working set with a registered connection, agents from a factory, a
	/// message to them, and a table read and written through DataAccessor on the Pervasive
	/// provider (SQLite behind the stand-in).
	/// </summary>
	public static class Program
	{
		public static int Main(string[] args)
		{
			string file = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "aof-example.db");
			// File.Delete does nothing when the file is missing, and deleting first lets CREATE
			// TABLE start on a fresh file every run.
			File.Delete(file);
			string raw = DataAccessor.RawCommandsGroup;

			WorkingSet ws = new WorkingSet();
			ItemsConnectionInfo connection = new ItemsConnectionInfo(file);
			ws.AddValue("ItemsConnection", connection, WorkingSetScope.AppDomain);
			Console.WriteLine("1. working set made; connection ItemsConnection registered ({0}: {1})", connection.DBType, connection.ConnectionString);

			DataAccessor accessor = new DataAccessor(connection);
			accessor.ExecuteNonQueryCommand(raw, "CREATE TABLE Items (id INTEGER NOT NULL PRIMARY KEY, name TEXT, qty INTEGER)");
			DataTable items = accessor.GetDataTable(raw, "SELECT id, name, qty FROM Items");
			items.TableName = "Items";
			items.Rows.Add(1, "bolt", 40);
			items.Rows.Add(2, "nut", 25);
			items.Rows.Add(3, "washer", 10);
			// Every row added above is new, so this update inserts all three.
			accessor.UpdateFromDataTable(raw, "SELECT id, name, qty FROM Items", items);
			Console.WriteLine("2. table Items made through {0}; 3 rows inserted", accessor.Provider.GetType().FullName);

			IAgent load = new ReflectionAgentFactory().GetAgent("LoadItems");
			load.Activate(ws);
			DataTable loaded = (DataTable)ws.GetValue("Items");
			Console.WriteLine("3. agent LoadItems from ReflectionAgentFactory activated: Items has {0} rows in the working set", loaded.Rows.Count);

			string reply = ws.MessageBoard(WorkingSetScope.Local).SendMessage(new MessageTypeDescriptor("CountItems").Xml, null);
			// With qty 40, 25 and 10 the reply carries Count 3 and Quantity 75.
			SuccessResponse count = new MessageResponseCollection(reply).Successes.Find("CountItems");
			Console.WriteLine("4. message CountItems answered: {0} items, quantity {1}", count.ReturnParams.Find("Count").Value, count.ReturnParams.Find("Quantity").Value);

			// Rows.Find needs a primary key, so id becomes one before rows 1 and 3 are looked up.
			loaded.PrimaryKey = new DataColumn[] { loaded.Columns["id"] };
			loaded.Rows.Find(1)["qty"] = 35;
			// Delete only marks row 3, so the update below can issue its delete.
			loaded.Rows.Find(3).Delete();
			loaded.Rows.Add(4, "rivet", 100);
			accessor.UpdateFromDataTable(raw, "SELECT id, name, qty FROM Items", loaded);
			Console.WriteLine("5. Items updated through DataAccessor (bolt qty 35, washer deleted, rivet added); the table now reads:");
			foreach (DataRow row in accessor.GetDataTable(raw, "SELECT id, name, qty FROM Items ORDER BY id").Rows)
			{
				Console.WriteLine("     {0} {1,-6} {2}", row["id"], row["name"], row["qty"]);
			}

			// ItemsService makes a fresh GUID its runtime licence, so no caller holds it and the
			// refusal surfaces as the LicenseException caught below.
			IService service = new ServiceFactory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Services")).Service("Items", new string[0]);
			try
			{
				service.Execute("LoadItems");
				Console.WriteLine("6. service Items ran");
			}
			catch (LicenseException e)
			{
				Console.WriteLine("6. service Items refused without its runtime licence key: {0}", e.Message);
			}

			((IDisposable)load).Dispose();
			ws.Dispose();
			return 0;
		}
	}
}
