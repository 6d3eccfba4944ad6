/*
 * Tests the shared agents against a temporary items table (bolt 40, nut 25, washer 10) and against
 * in-memory DataTables held in a WorkingSet. Catcher acts as a message target that counts what an
 * agent sends and keeps the last argument. StockCommands is the agent factory that the
 * service-calling tests name as their Service. Agents that run commands find the file through the
 * DefaultConnectionKey entry that WorkingSetWithConnection adds. SetUp creates a new file for each
 * test, and TearDown deletes it.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Xml;
using NUnit.Framework;
using Sage.AOF;
using Sage.Business.Shared.GovernmentFields;
using Sage.Data.AOF;
using Sage.Data.AOF.Tests;
using Sage.Messaging;

namespace Sage.Business.Shared.Tests
{
	/// <summary>
	/// Keeps the last argument of the messages it is registered for.
	/// </summary>
	public class Catcher : IMessageTargetWithReturn
	{
		public object Argument;
		public int Count;

		public string ReceiveMessage(string xmlTypeDescriptor, object argument)
		{
			Argument = argument;
			Count++;
			// Answers with a success response for the message id read from the type descriptor.
			return new SuccessResponse(new MessageTypeDescriptorReader(xmlTypeDescriptor).MessageId).Xml;
		}
	}

	/// <summary>
	/// The test service StockCommands: CountFrom counts the items of at least @min in stock,
	/// Restock adds 10 to those below @min.
	/// </summary>
	public class StockCommands : IAgentFactory
	{
		public IAgent GetAgent(string agentId)
		{
			// CountFrom counts items with qty >= @min, e.g. 2 for @min 20 on the starting rows.
			// Any id other than CountFrom and Restock returns null.
			if (agentId == "CountFrom")
			{
				GetScalarDataAgent count = new GetScalarDataAgent();
				count.CommandGroup = DataAccessor.RawCommandsGroup;
				count.Command = "SELECT COUNT(*) FROM Items WHERE qty >= [!Int32:@min]";
				count.ResultingObjectName = "Count";
				return count;
			}
			ExecuteNonQueryCommandAgent restock = new ExecuteNonQueryCommandAgent();
			restock.CommandGroup = DataAccessor.RawCommandsGroup;
			restock.Command = "UPDATE Items SET qty = qty + 10 WHERE qty < [!Int32:@min]";
			return agentId == "Restock" ? restock : null;
		}
	}

	[TestFixture]
	public class SharedJobTests
	{
		private const string Select = "SELECT id, name, qty FROM Items ORDER BY id";
		private FileConnectionInfo _connection;

		[SetUp]
		public void Items()
		{
			_connection = new FileConnectionInfo(Path.Combine(Path.GetTempPath(), "shared-tests-" + Guid.NewGuid().ToString("N") + ".db"));
			DataAccessor accessor = new DataAccessor(_connection);
			accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "CREATE TABLE Items (id INTEGER NOT NULL PRIMARY KEY, name TEXT, qty INTEGER)");
			// Reading the empty table first gives the new rows the table's columns;
			// UpdateFromDataTable then writes the three added rows.
			DataTable items = ItemsTable();
			items.Rows.Add(1, "bolt", 40);
			items.Rows.Add(2, "nut", 25);
			items.Rows.Add(3, "washer", 10);
			accessor.UpdateFromDataTable(DataAccessor.RawCommandsGroup, Select, items);
		}

		[TearDown]
		public void DropItems()
		{
			File.Delete(_connection.File);
		}

		private DataTable ItemsTable()
		{
			DataTable items = new DataAccessor(_connection).GetDataTable(DataAccessor.RawCommandsGroup, Select);
			items.TableName = "Items";
			return items;
		}

		private WorkingSet WorkingSetWithConnection()
		{
			WorkingSet ws = new WorkingSet();
			// DefaultConnectionKey names the entry, here Db, that holds the connection.
			ws.AddValue("DefaultConnectionKey", "Db");
			ws.AddValue("Db", _connection);
			return ws;
		}

		[Test]
		public void SinAgentWarnsOfABadSinAfterTheChange()
		{
			WorkingSet ws = new WorkingSet();
			DataTable employees = new DataTable("Employees");
			employees.Columns.Add("SIN");
			employees.Rows.Add("999-999-998");
			ws.AddValue("Employees", employees);
			SocialInsuranceNumberValidationAgent agent = new SocialInsuranceNumberValidationAgent();
			agent.DataTableName = "Employees";
			agent.SocialInsuranceNumberColumns.Add("SIN");
			// The agent is activated before the catcher is registered, so only warnings raised by
			// later edits are counted.
			agent.Activate(ws);
			Catcher warnings = new Catcher();
			ws.MessageBoard(WorkingSetScope.Local).TargetCache.AddRunningTarget("Warning", warnings);

			// The changed value is kept in the row, and the test expects a RowColumnException
			// naming column SIN as the warning.
			employees.Rows[0]["SIN"] = "123-456-789";
			RowColumnException warning = (RowColumnException)warnings.Argument;
			Assert.AreEqual("SIN", warning.BadColumnName);
			Assert.AreEqual("123-456-789", employees.Rows[0]["SIN"]);

			employees.Rows[0]["SIN"] = "999 999 998";
			// Setting 999 999 998 raises no second warning, so the spaced form is accepted.
			Assert.AreEqual(1, warnings.Count);
		}

		[Test]
		public void XmlDataUpdatesAreRefusedWithoutTheServiceLicence()
		{
			XmlDocument updates = new XmlDocument();
			updates.LoadXml("<Updates><UpdateRows DataTableName='Items'><GetCommand Service='StockCommands' Command='CountFrom'/>"
				+ "<UpdateCommand Service='StockCommands' Command='Restock'/><UpdateRow><qty>1</qty></UpdateRow></UpdateRows></Updates>");
			WorkingSet ws = WorkingSetWithConnection();
			ws.AddValue("XmlDataUpdatesNode", updates);

			// The LicenseException may arrive wrapped, so the loop walks InnerException until it
			// reaches it or the innermost exception.
			Exception e = Assert.Throws<Exception>(delegate { new XmlDataUpdatesAgent().Activate(ws); });
			while (!(e is LicenseException) && e.InnerException != null)
			{
				e = e.InnerException;
			}
			Assert.AreEqual("The caller is not licensed to use the service XmlDataUpdatesService: no runtime licence key of the service was given.", e.Message);
			// Washer still at 10 shows that Restock never ran.
			Assert.AreEqual(10, ItemsTable().Rows[2]["qty"]);
		}

		[Test]
		public void UpdateRowsFromXmlUpdatesTheSelectedRowsOfThisCulture()
		{
			WorkingSet ws = new WorkingSet();
			DataTable items = ItemsTable();
			ws.AddValue("Items", items);
			XmlDocument node = new XmlDocument();
			// qty < 30 selects nut and washer. The unknown colour element does not stop the
			// update, and bolt keeping its name shows the xx-XX row was not applied.
			node.LoadXml("<UpdateRows DataTableName='Items'><UpdateRow Select='qty &lt; 30'><qty>30</qty><colour>red</colour></UpdateRow>"
				+ "<UpdateRow Culture='xx-XX'><name>none</name></UpdateRow></UpdateRows>");
			ws.AddValue("UpdateRowsNode", node.DocumentElement);

			new UpdateRowsFromXmlAgent().Activate(ws);

			// Integers come back from the file as Int64, hence 40L. XmlNodesProcessed holds only
			// the UpdateRow that was applied.
			Assert.AreEqual(new object[] { 40L, 30L, 30L }, new object[] { items.Rows[0]["qty"], items.Rows[1]["qty"], items.Rows[2]["qty"] });
			Assert.AreEqual("bolt", items.Rows[0]["name"]);
			Assert.AreEqual("<UpdateRow Select=\"qty &lt; 30\"><qty>30</qty><colour>red</colour></UpdateRow>", ws.GetValue("XmlNodesProcessed"));
		}

		[Test]
		public void InsertRowsFromXmlInsertsUnlessOnATrialRun()
		{
			WorkingSet ws = new WorkingSet();
			DataTable items = ItemsTable();
			ws.AddValue("Items", items);
			XmlDocument node = new XmlDocument();
			node.LoadXml("<InsertRows DataTableName='Items'><InsertRow><id>4</id><name>rivet</name><qty>100</qty></InsertRow></InsertRows>");
			ws.AddValue("InsertRowsNode", node.DocumentElement);

			InsertRowsFromXmlAgent agent = new InsertRowsFromXmlAgent();
			// A trial run adds nothing but still records the node in XmlNodesProcessed.
			agent.TrialRun = true;
			agent.Activate(ws);
			Assert.AreEqual(3, items.Rows.Count);
			Assert.AreEqual("<InsertRow><id>4</id><name>rivet</name><qty>100</qty></InsertRow>", ws.GetValue("XmlNodesProcessed"));

			agent.TrialRun = false;
			agent.Activate(ws);
			Assert.AreEqual("rivet", items.Rows[3]["name"]);
			// The new row stays in the DataTable in Added state.
			Assert.AreEqual(DataRowState.Added, items.Rows[3].RowState);
		}

		[Test]
		public void InsertRowsFromXmlRefusesAValueTheColumnCannotHold()
		{
			WorkingSet ws = new WorkingSet();
			DataTable items = ItemsTable();
			ws.AddValue("Items", items);
			XmlDocument node = new XmlDocument();
			node.LoadXml("<InsertRows DataTableName='Items'><InsertRow><id>4</id><name>rivet</name><qty>a dozen</qty></InsertRow></InsertRows>");
			ws.AddValue("InsertRowsNode", node.DocumentElement);

			// qty cannot hold "a dozen", and the row count stays 3, so no half-filled row is left
			// behind.
			Assert.Catch(delegate { new InsertRowsFromXmlAgent().Activate(ws); });
			Assert.AreEqual(3, items.Rows.Count);
		}

		[Test]
		public void ServiceCallerImportsWhatTheServiceReturns()
		{
			WorkingSet ws = WorkingSetWithConnection();
			// An empty list under OutputParameterNames; the agent adds to it each name it imports,
			// here Stocked.
			ws.AddValue("OutputParameterNames", new System.Collections.Specialized.StringCollection());
			ServiceCallerAgent agent = new ServiceCallerAgent();
			// With the raw commands group as Service, Command runs as SQL, and its result table is
			// stored under the return parameter's name.
			agent.Service = DataAccessor.RawCommandsGroup;
			agent.Command = "SELECT name FROM Items WHERE qty >= 25 ORDER BY id";
			agent.ReturnParams.Add("Stocked");

			agent.Activate(ws);

			DataTable stocked = (DataTable)ws.GetValue("Stocked");
			Assert.AreEqual(new object[] { "bolt", "nut" }, new object[] { stocked.Rows[0]["name"], stocked.Rows[1]["name"] });
			Assert.AreEqual(2, stocked.Rows.Count);
			Assert.IsTrue(((System.Collections.Specialized.StringCollection)ws.GetValue("OutputParameterNames")).Contains("Stocked"));
		}

		[Test]
		public void ConditionalServiceCallerCallsOnSuccessOrOnFailure()
		{
			ConditionalServiceCallerAgent agent = new ConditionalServiceCallerAgent();
			agent.Service = "StockCommands";
			agent.Command = "CountFrom";
			agent.InputParamNames.Add("@min");
			agent.ConditionalReturnParamName = "Count";
			agent.ConditionSuccessValue = "3";
			agent.OnFailure.Service = "StockCommands";
			agent.OnFailure.Command = "Restock";
			agent.OnFailure.InputParamNames.Add("@min");
			agent.OnSuccess.Service = "StockCommands";
			agent.OnSuccess.Command = "Restock";
			agent.OnSuccess.InputParams.Add("@min", 30);

			WorkingSet ws = WorkingSetWithConnection();
			ws.AddValue("@min", 20);
			// Trace with @min 20: the first run counts qty >= 20 as 2, not "3", so OnFailure
			// restocks with @min from the working set and washer goes from 10 to 20. The second
			// run counts 3, so OnSuccess restocks with its own @min of 30: nut goes from 25 to 35,
			// washer from 20 to 30, and bolt is untouched.
			agent.Activate(ws);
			Assert.AreEqual(new object[] { 25L, 20L }, new object[] { ItemsTable().Rows[1]["qty"], ItemsTable().Rows[2]["qty"] });

			agent.Activate(ws);
			Assert.AreEqual(new object[] { 35L, 30L }, new object[] { ItemsTable().Rows[1]["qty"], ItemsTable().Rows[2]["qty"] });
		}

		[Test]
		public void WorkingSetManipulatorAddsSetsThenRemoves()
		{
			WorkingSet ws = new WorkingSet();
			ws.AddValue("Mode", "browse");
			ws.AddValue("Old", 1);
			WorkingSetManipulatorAgent agent = new WorkingSetManipulatorAgent();
			agent.AddWorkingSetValueOnActivate("New", 2);
			agent.SetWorkingSetValueOnActivate("Mode", "edit");
			agent.RemoveWorkingSetValueOnActivate("Old");
			// Removing a name the working set lacks does not throw.
			agent.RemoveWorkingSetValueOnActivate("Missing");

			agent.Activate(ws);

			Assert.AreEqual(new object[] { 2, "edit", false }, new object[] { ws.GetValue("New"), ws.GetValue("Mode"), ws.Contains("Old") });
		}

		[Test]
		public void ReadOnlyColumnsAgentLocksTheListedColumns()
		{
			WorkingSet ws = new WorkingSet();
			DataSet stock = new DataSet();
			stock.Tables.Add(ItemsTable().Copy());
			ws.AddValue("Stock", stock);
			ReadOnlyColumnsAgent agent = new ReadOnlyColumnsAgent();
			agent.DataSetWorkingSetName = "Stock";
			agent.DataTableName = "Items";
			agent.ReadOnlyColumns.Add("id");

			agent.Activate(ws);

			// Only id is locked; qty in the same row can still be set.
			Assert.Throws<ReadOnlyException>(delegate { stock.Tables[0].Rows[0]["id"] = 9; });
			stock.Tables[0].Rows[0]["qty"] = 9;
		}

		[Test]
		public void TableColumnFieldPropagateCopiesChangesIntoTheFirstRow()
		{
			WorkingSet ws = new WorkingSet();
			DataTable items = ItemsTable();
			DataTable totals = new DataTable("Totals");
			totals.Columns.Add("lastName");
			// The destination needs a row to copy into, and the agent writes into its first row.
			totals.Rows.Add("");
			ws.AddValue("Items", items);
			ws.AddValue("Totals", totals);
			TableColumnFieldPropagateAgent agent = new TableColumnFieldPropagateAgent();
			agent.SourceDataTableName = "Items";
			agent.DestinationDataTableName = "Totals";
			// Maps source column name to destination column lastName; edits to the unmapped qty
			// are not copied.
			agent.ColumnMappingTable = new Hashtable();
			agent.ColumnMappingTable.Add("name", "lastName");

			agent.Activate(ws);
			// Edits made after activation are copied as they happen, here from row 2.
			items.Rows[2]["name"] = "spring washer";
			items.Rows[2]["qty"] = 11;

			Assert.AreEqual("spring washer", totals.Rows[0]["lastName"]);
		}

		[Test]
		public void DesktopMessageBoardCommandSendsToTheNamedBoard()
		{
			Catcher catcher = new Catcher();
			IMessageBoard events = new MessageBoardProvider().GetMessageBoard(DesktopMessageBoardCommandAgent.EVENT_CHANNEL);
			// Registered under the message id the agent sends, and removed in finally so it does
			// not stay on the board after the test.
			events.TargetCache.AddRunningTarget("FileIO.WriteHeader.APM", catcher);
			try
			{
				DesktopMessageBoardCommandAgent agent = new DesktopMessageBoardCommandAgent();
				agent.MessageBoardName = DesktopMessageBoardCommandAgent.EVENT_CHANNEL;
				agent.Message = "<MessageTypeDescriptor MessageId='FileIO.WriteHeader.APM'/>";
				agent.MessagingProtocol = DesktopMessageBoardCommandAgent.MessagingProtocols.SEND_MESSAGE;
				agent.Activate(new WorkingSet());
				Assert.AreEqual(1, catcher.Count);
			}
			finally
			{
				events.TargetCache.RemoveRunningTarget("FileIO.WriteHeader.APM", catcher);
			}
		}
	}
}
