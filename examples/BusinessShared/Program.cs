/*
 * Tries the shared business library in numbered steps, printing each outcome. It checks government
 * numbers with one validator, then makes a SQLite file of Items and reads it into the working set
 * with ServiceCallerAgent. Every later step reuses that table: a SIN check whose warning reaches a
 * listener, XML-driven updates and inserts written back to the file, and an XML data update whose
 * exception is printed as a refusal. Agents then set working-set values, make a column read-only
 * and copy a column to another table. Last, a Listener counts a message sent on the event board.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Xml;
using Sage.AOF;
using Sage.Business.Shared;
using Sage.Business.Shared.GovernmentFields;
using Sage.Data.AOF;
using Sage.Messaging;

namespace BusinessShared
{
	/// <summary>
	/// A host's part for Sage.Business.Shared: government field checks, the row agents on a
	/// table of a SQLite file (Pervasive provider), the service callers, the XML data updates
	/// service behind its licence, the working-set and message-board agents.
	/// </summary>
	public static class Program
	{
		public static int Main(string[] args)
		{
			GovernmentFieldValidation check = new GovernmentFieldValidation();
			foreach (string sin in new string[] { "999-999-998", "123-456-789" })
			{
				// The "1." step label goes only on the first number, which starts with 9; the
				// other line is indented to match.
				Console.WriteLine("{0} SIN {1}: {2}", sin.StartsWith("9") ? "1." : "  ", sin, check.IsValidSin(sin) ? "valid, " + check.FormattedSin : "invalid: " + check.ErrorInfo);
			}
			Console.WriteLine("   business number 999999998RP0001: {0}; routing number 123456780: {1}",
				check.IsValidBusinessNumber("999999998RP0001"), check.IsValidBankRoutingNumber("123456780"));

			string file = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "business-shared-example.db");
			// A new file each run, so CREATE TABLE and the fixed ids of the INSERT do not clash
			// with an earlier run.
			File.Delete(file);
			Items items = new Items(file);
			DataAccessor accessor = new DataAccessor(items);
			accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "CREATE TABLE Items (id INTEGER PRIMARY KEY, name TEXT, qty INTEGER, sin TEXT)");
			accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "INSERT INTO Items VALUES (1, 'bolt', 40, ''), (2, 'nut', 25, ''), (3, 'washer', 10, '')");
			WorkingSet ws = new WorkingSet();
			ws.AddValue("Db", items);
			// The caller below gets only a service and a command; DefaultConnectionKey names "Db",
			// the Items connection.
			ws.AddValue("DefaultConnectionKey", "Db");

			ServiceCallerAgent caller = new ServiceCallerAgent();
			caller.Service = DataAccessor.RawCommandsGroup;
			caller.Command = "SELECT id, name, qty, sin FROM Items ORDER BY id";
			// "Items" is the working-set key the result is read back from, as a DataTable, on the
			// next line.
			caller.ReturnParams.Add("Items");
			caller.Activate(ws);
			DataTable table = (DataTable)ws.GetValue("Items");
			Console.WriteLine("2. ServiceCallerAgent called {0}:{1} on {2}: Items has {3} rows", caller.Service, caller.Command, file, table.Rows.Count);

			SocialInsuranceNumberValidationAgent sinAgent = new SocialInsuranceNumberValidationAgent();
			sinAgent.DataTableName = "Items";
			sinAgent.SocialInsuranceNumberColumns.Add("sin");
			sinAgent.Activate(ws);
			Listener warnings = new Listener();
			// Registered on the working set's local board before the SIN is typed, so the Warning
			// raised by that change has a target; its argument is then read as a
			// RowColumnException.
			ws.MessageBoard(WorkingSetScope.Local).TargetCache.AddRunningTarget("Warning", warnings);
			table.Rows[0]["sin"] = "123-456-789";
			Console.WriteLine("3. SIN 123-456-789 typed for bolt: warning \"{0}\"", ((RowColumnException)warnings.Argument).Message);

			XmlDocument xml = new XmlDocument();
			// With bolt 40, nut 25 and washer 10, only washer matches qty < 20 and is set to 20;
			// the insert adds rivet with id 4 and qty 100, and gives no sin.
			xml.LoadXml("<Updates><UpdateRows DataTableName='Items'><UpdateRow Select='qty &lt; 20'><qty>20</qty></UpdateRow></UpdateRows>"
				+ "<InsertRows DataTableName='Items'><InsertRow><id>4</id><name>rivet</name><qty>100</qty></InsertRow></InsertRows></Updates>");
			ws.AddValue("UpdateRowsNode", xml.DocumentElement.SelectSingleNode("UpdateRows"));
			ws.AddValue("InsertRowsNode", xml.DocumentElement.SelectSingleNode("InsertRows"));
			new UpdateRowsFromXmlAgent().Activate(ws);
			// Both agents report under the same key, so each count is read right after its own
			// agent runs.
			Console.WriteLine("4. rows updated from XML: {0}", ws.GetValue("XmlNodesProcessed"));
			new InsertRowsFromXmlAgent().Activate(ws);
			Console.WriteLine("   rows inserted from XML: {0}", ws.GetValue("XmlNodesProcessed"));
			// The agents changed only the DataTable; this writes it to the file, and the fresh
			// select below shows what was stored.
			accessor.UpdateFromDataTable(DataAccessor.RawCommandsGroup, "SELECT id, name, qty, sin FROM Items ORDER BY id", table);
			foreach (DataRow row in accessor.GetDataTable(DataAccessor.RawCommandsGroup, "SELECT id, name, qty, sin FROM Items ORDER BY id").Rows)
			{
				Console.WriteLine("     {0} {1,-6} {2,3} {3}", row["id"], row["name"], row["qty"], row["sin"]);
			}

			xml.LoadXml("<Updates><UpdateRows DataTableName='Items'><GetCommand Service='RAW_DB_COMMANDS' Command='SELECT * FROM Items'><ReturnParam Name='Items'/></GetCommand>"
				+ "<UpdateCommand Service='RAW_DB_COMMANDS' Command='SELECT * FROM Items'/><UpdateRow><qty>0</qty></UpdateRow></UpdateRows></Updates>");
			// Any exception from this agent is unwrapped to its innermost one and printed instead
			// of ending the run.
			ws.AddValue("XmlDataUpdatesNode", xml);
			try
			{
				new XmlDataUpdatesAgent().Activate(ws);
			}
			catch (Exception e)
			{
				while (e.InnerException != null) e = e.InnerException;
				Console.WriteLine("5. XmlDataUpdatesAgent through SharedBusinessCommands: refused: {0}", e.Message);
			}

			WorkingSetManipulatorAgent manipulator = new WorkingSetManipulatorAgent();
			manipulator.SetWorkingSetValueOnActivate("Mode", "edit");
			manipulator.RemoveWorkingSetValueOnActivate("XmlNodesProcessed");
			manipulator.Activate(ws);
			ReadOnlyColumnsAgent readOnly = new ReadOnlyColumnsAgent();
			readOnly.DataTableName = "Items";
			readOnly.ReadOnlyColumns.Add("id");
			readOnly.Activate(ws);
			DataTable totals = new DataTable("Totals");
			totals.Columns.Add("lastName");
			// Totals has one row with an empty lastName, the destination of the name column mapped
			// below.
			totals.Rows.Add("");
			ws.AddValue("Totals", totals);
			TableColumnFieldPropagateAgent propagate = new TableColumnFieldPropagateAgent();
			propagate.SourceDataTableName = "Items";
			propagate.DestinationDataTableName = "Totals";
			propagate.ColumnMappingTable = new Hashtable();
			propagate.ColumnMappingTable.Add("name", "lastName");
			propagate.Activate(ws);
			// Row 2 is washer, as rows stay in id order 1 to 4; it is renamed after the propagate
			// agent is activated, and Totals.lastName is printed to show what reached it.
			table.Rows[2]["name"] = "spring washer";
			Console.WriteLine("6. working set: Mode {0}, XmlNodesProcessed kept: {1}; Items.id read-only: {2}; Totals.lastName after a rename: {3}",
				ws.GetValue("Mode"), ws.Contains("XmlNodesProcessed"), table.Columns["id"].ReadOnly, totals.Rows[0]["lastName"]);

			Listener events = new Listener();
			// A new MessageBoardProvider gives the board named EVENT_CHANNEL, the one the agent
			// below posts to; the target is registered for "Items.Changed", the type of the
			// message sent.
			new MessageBoardProvider().GetMessageBoard(DesktopMessageBoardCommandAgent.EVENT_CHANNEL).TargetCache.AddRunningTarget("Items.Changed", events);
			DesktopMessageBoardCommandAgent post = new DesktopMessageBoardCommandAgent();
			post.MessageBoardName = DesktopMessageBoardCommandAgent.EVENT_CHANNEL;
			post.Message = new MessageTypeDescriptor("Items.Changed").Xml;
			post.MessagingProtocol = DesktopMessageBoardCommandAgent.MessagingProtocols.SEND_MESSAGE;
			post.Activate(ws);
			Console.WriteLine("7. Items.Changed sent on the EVENT board: {0} target reached", events.Count);
			return 0;
		}
	}

	/// <summary>
	/// Keeps the argument of the messages it is registered for.
	/// </summary>
	public class Listener : IMessageTargetWithReturn
	{
		/// <summary>
		/// Argument holds the argument of the last message received and Count the number received;
		/// each message gets a success response back.
		/// </summary>
		public object Argument;
		public int Count;

		public string ReceiveMessage(string xmlTypeDescriptor, object argument)
		{
			Argument = argument;
			Count++;
			return new SuccessResponse().Xml;
		}
	}

	/// <summary>
	/// A SQLite file reached through the "Pervasive" provider.
	/// </summary>
	public class Items : ConnectionInfo
	{
		private readonly string _file;

		public Items(string file) : base("Pervasive") { _file = file; }

		protected override string GetConnectionString() { return "Data Source=" + _file; }
		protected override IConnectionInfo CreateType() { return new Items(_file); }
	}
}
