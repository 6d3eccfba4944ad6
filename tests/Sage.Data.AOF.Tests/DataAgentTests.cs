/*
 * Runs the data agents against the fresh Items table from ItemsDatabase. The connection goes into
 * a WorkingSet under "Db", and each agent sends a raw command through that key. Agents pass data
 * to each other only through that working set: a read agent stores a DataSet there for a write
 * agent to pick up, and transaction agents add and remove named entries. Every check reads the
 * database back with Names and compares the result against the starting rows bolt 40, nut 25 and
 * washer 10.
 */
using System;
using System.Data;
using NUnit.Framework;
using Sage.AOF;
using Sage.Data.AOF;

namespace Sage.Data.AOF.Tests
{
	[TestFixture]
	public class DataAgentTests : ItemsDatabase
	{
		/// <summary>
		/// Looks up CommandGroup and Command by name on T. An agent type without a property of that
		/// name fails with a NullReferenceException at SetValue.
		/// </summary>
		private static T Configure<T>(T agent, string command) where T : DataAgentBase
		{
			agent.ConnectionKey = "Db";
			typeof(T).GetProperty("CommandGroup").SetValue(agent, Raw, null);
			typeof(T).GetProperty("Command").SetValue(agent, command, null);
			return agent;
		}

		[Test]
		public void DataAgentsReadWriteAndExecuteThroughTheWorkingSet()
		{
			WorkingSet ws = WorkingSetWithConnection();
			ws.AddValue("delta", 1);
			GetDataAgent read = Configure(new GetDataAgent(), SelectItems);
			read.ResultingTableName = "Items";
			read.ParentDataSetName = "Stock";
			GetScalarDataAgent count = Configure(new GetScalarDataAgent(), "SELECT COUNT(*) FROM Items");
			count.ResultingObjectName = "Count";
			UpdateFromDataTableAgent write = Configure(new UpdateFromDataTableAgent(), SelectItems);
			write.DataSetName = "Stock";
			write.DataTableName = "Items";
			// The [!Int32:delta] placeholder takes the value 1 that was stored under "delta", so
			// every qty goes up by one.
			ExecuteNonQueryCommandAgent bump = Configure(new ExecuteNonQueryCommandAgent(), "UPDATE Items SET qty = qty + [!Int32:delta]");

			// The order matters: write needs the Stock DataSet that read stores, and count runs
			// before any row changes.
			read.Activate(ws);
			count.Activate(ws);
			DataTable items = ((DataSet)ws.GetValue("Stock")).Tables["Items"];
			// Row 2 is washer, because SelectItems orders by id. Its qty goes from 10 to 11; after
			// write and bump the rows read 41, 26 and 12.
			items.Rows[2]["qty"] = 11;
			write.Activate(ws);
			bump.Activate(ws);

			Assert.AreEqual(3, items.Rows.Count);
			Assert.AreEqual(3, Convert.ToInt32(ws.GetValue("Count")));
			Assert.AreEqual("bolt:41,nut:26,washer:12", Names());
		}

		[Test]
		public void TransactionAgentsBeginAndCommitANamedTransaction()
		{
			WorkingSet ws = WorkingSetWithConnection();
			// Begin stores the transaction under "Tx" and its connection under "TxConnection", the
			// key that is asserted next.
			BeginTransactionAgent begin = new BeginTransactionAgent("Tx");
			begin.ConnectionKey = "Db";
			ExecuteNonQueryCommandAgent delete = Configure(new ExecuteNonQueryCommandAgent(), "DELETE FROM Items WHERE id = 2");
			// The delete joins the transaction stored under "Tx". TransactionRequired is set as
			// well.
			delete.TransactionName = "Tx";
			delete.TransactionRequired = true;

			begin.Activate(ws);
			Assert.AreSame(Connection, ws.GetValue("TxConnection"));
			delete.Activate(ws);
			// Commit removes both "Tx" and "TxConnection" from the working set, as the asserts
			// below check.
			new CommitTransactionAgent("Tx").Activate(ws);

			Assert.IsFalse(ws.Contains("Tx"));
			Assert.IsFalse(ws.Contains("TxConnection"));
			Assert.AreEqual("bolt:40,washer:10", Names());
		}

		[Test]
		public void CompositeTranWrapperRollsBackWhenASubAgentFails()
		{
			WorkingSet ws = WorkingSetWithConnection();
			// The wrapper's own begin and commit agents find the connection through this key.
			ws.AddValue("DefaultConnectionKey", "Db");
			CompositeTranWrapperAgent wrapper = new CompositeTranWrapperAgent();
			wrapper.TransactionName = "Tx";
			wrapper.AddAgent(Configure(new ExecuteNonQueryCommandAgent(), "DELETE FROM Items"));
			// This statement fails on the missing table, so the delete of every row before it must
			// be undone.
			wrapper.AddAgent(Configure(new ExecuteNonQueryCommandAgent(), "DELETE FROM NoSuchTable"));

			DataException e = Assert.Throws<DataException>(delegate { wrapper.Activate(ws); });

			StringAssert.StartsWith("The transaction was rolled back: ", e.Message);
			StringAssert.Contains("NoSuchTable", e.Message);
			// The name is released even when the wrapper fails, which is why the second wrapper
			// can reuse "Tx" on the same working set.
			Assert.IsFalse(ws.Contains("Tx"));
			Assert.AreEqual("bolt:40,nut:25,washer:10", Names());

			CompositeTranWrapperAgent good = new CompositeTranWrapperAgent();
			good.TransactionName = "Tx";
			good.AddAgent(Configure(new ExecuteNonQueryCommandAgent(), "DELETE FROM Items WHERE id = 3"));
			good.Activate(ws);
			Assert.AreEqual("bolt:40,nut:25", Names());
		}

		[Test]
		public void TableBuilderAgentBuildsAnEmptyTableWithAnInitialRow()
		{
			WorkingSet ws = new WorkingSet();
			GetTableBuilderDataAgent builder = new GetTableBuilderDataAgent();
			builder.ResultingTableName = "Draft";
			builder.ResultingTableColumns = new DataColumn[] { new DataColumn("name", typeof(string)), new DataColumn("qty", typeof(int)) };
			// The values are given in column order: name, then qty.
			builder.InitialRowColumnValues = new object[] { "bolt", 1 };

			builder.Activate(ws);

			DataTable draft = (DataTable)ws.GetValue("Draft");
			Assert.AreEqual(2, draft.Columns.Count);
			Assert.AreEqual("bolt", draft.Rows[0]["name"]);
			GetTableBuilderDataAgent empty = new GetTableBuilderDataAgent();
			empty.ResultingTableColumns = new DataColumn[0];
			// With no columns, Activate throws a plain Exception whose InnerException is an
			// ArgumentOutOfRangeException. Assert.Throws<Exception> requires that exact outer
			// type.
			Assert.IsInstanceOf<ArgumentOutOfRangeException>(Assert.Throws<Exception>(delegate { empty.Activate(ws); }).InnerException);
		}
	}

	[TestFixture]
	public class DataTableEventControllerTests
	{
		[Test]
		public void ControllerMultiplexesTableEventsAndTurnsRowErrorsIntoExceptions()
		{
			DataTable table = new DataTable("Items");
			table.Columns.Add("qty", typeof(int));
			DataTableEventController controller = new DataTableEventController(table);
			// With this flag set, a SetColumnError call made in a handler surfaces as a
			// RowColumnException from the assignment.
			controller.MakeColumnErrorsExceptions = true;
			int changed = 0;
			controller.ColumnChangingHandlers("qty").ColumnChangingOrChanged += delegate(object s, DataColumnChangeEventArgs e)
			{
				if ((int)e.ProposedValue < 0) { e.Row.SetColumnError(e.Column, "qty must not be negative"); }
			};
			controller.RowChangedHandler().RowChangingOrChanged += delegate { changed++; };

			// Rows.Add raises RowChanged once, so changed becomes 1. The qty of 5 passes the
			// handler.
			DataRow row = table.Rows.Add(5);
			Assert.AreEqual(1, changed);
			RowColumnException error = Assert.Throws<RowColumnException>(delegate { row["qty"] = -1; });
			Assert.AreSame(row, error.Row);
			// Only the first line is compared, because ArgumentException can append a
			// parameter-name line to its message.
			Assert.AreEqual("The table has no column price.", Assert.Throws<ArgumentException>(delegate { controller.ColumnChangedHandlers("price"); }).Message.Split('\n')[0].TrimEnd('\r'));
		}

		[Test]
		public void ColumnHandlersNamedInAnotherCaseRunForTheColumn()
		{
			DataTable table = new DataTable("Items");
			table.Columns.Add("qty", typeof(int));
			DataTableEventController controller = new DataTableEventController(table);
			int changing = 0, changed = 0;
			// The column names differ in case from "qty" but still attach to that column.
			controller.ColumnChangingHandlers("QTY").ColumnChangingOrChanged += delegate { changing++; };
			controller.ColumnChangedHandlers("Qty").ColumnChangingOrChanged += delegate { changed++; };

			DataRow row = table.Rows.Add(5);
			row["qty"] = 6;

			// Only the assignment row["qty"] = 6 raises the column events, once each. Rows.Add
			// does not raise them.
			Assert.AreEqual(new int[] { 1, 1 }, new int[] { changing, changed });
		}

		[Test]
		public void RowColumnExceptionSurvivesSerialization()
		{
			DataTable table = new DataTable("Items");
			table.Columns.Add("qty", typeof(int));
			DataRow row = table.Rows.Add(5);
			RowColumnException error = new RowColumnException(row, "qty", "qty must not be negative", DataRowAction.Change, RowColumnException.MessageType.Warning);

			System.IO.MemoryStream stream = new System.IO.MemoryStream();
			System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
			formatter.Serialize(stream, error);
			stream.Position = 0;
			RowColumnException copy = (RowColumnException)formatter.Deserialize(stream);

			Assert.AreEqual("qty must not be negative", copy.Message);
			Assert.AreEqual("qty", copy.BadColumnName);
			// The table's only row is expected to come back as 0.
			Assert.AreEqual(0, copy.RowInError);
			Assert.AreEqual(RowColumnException.MessageType.Warning, copy.TypeOfMessage);
		}
	}
}
