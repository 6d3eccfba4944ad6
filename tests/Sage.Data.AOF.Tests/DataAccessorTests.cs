/*
 * Exercises DataAccessor on the fixture's items database (bolt 40, nut 25, washer 10), whose
 * connection leads to PervasiveAccessProvider. It covers reading into sets, tables, scalars and
 * readers, filling [!Type:name] tokens from a WorkingSet, stored procedure calls, writing a
 * changed DataTable back, pooled transactions and provider lookup by type name. As the expected
 * strings show, Names lists the rows as name:qty joined by commas.
 */
using System;
using System.Collections;
using System.Data;
using NUnit.Framework;
using Sage.AOF;
using Sage.Data.AOF;
using Sage.Data.Pervasive;

namespace Sage.Data.AOF.Tests
{
	[TestFixture]
	public class DataAccessorTests : ItemsDatabase
	{
		[Test]
		public void DataAccessorReadsAndExecutesThroughTheProviderItsDbTypeNames()
		{
			DataAccessor accessor = new DataAccessor(Connection);
			Assert.IsInstanceOf<PervasiveAccessProvider>(accessor.Provider);

			DataSet set = accessor.GetDataSet(Raw, SelectItems);
			Assert.AreEqual(1, set.Tables.Count);
			Assert.AreEqual(3, set.Tables[0].Rows.Count);
			// 40 + 25 + 10 = 75.
			Assert.AreEqual(75, Convert.ToInt32(accessor.ExecuteScalarCommand(Raw, "SELECT SUM(qty) FROM Items")));

			IDataReader reader = accessor.GetReader(Raw, SelectItems, CommandBehavior.Default);
			Assert.IsTrue(reader.Read());
			Assert.AreEqual("bolt", reader["name"]);
			accessor.ReleaseReader(reader);
			// ReleaseReader closes the reader.
			Assert.IsTrue(reader.IsClosed);

			accessor.ExecuteNonQueryCommand(Raw, "DELETE FROM Items WHERE name = 'nut'");
			Assert.AreEqual("bolt:40,washer:10", Names());
			// A command that returns two result sets throws DataException.
			Assert.Throws<DataException>(delegate { accessor.GetDataTable(Raw, "SELECT 1 AS a; SELECT 2 AS b"); });
		}

		[Test]
		public void CommandTextTokensAreReplacedFromTheWorkingSet()
		{
			DataAccessor accessor = new DataAccessor(Connection);
			WorkingSet ws = new WorkingSet();
			ws.AddValue("min", 20);

			// [!Int32:min] becomes 20, so bolt and nut match.
			Assert.AreEqual(2, accessor.GetDataTable(Raw, "SELECT name FROM Items WHERE qty >= [!Int32:min]", ws).Rows.Count);
			// The same through a command group from the CommandMaps.
			DataTable named = accessor.GetDataTable("AofTests_DbCommands", "ItemsFrom", ws);
			Assert.AreEqual("nut", named.Rows[1]["name"]);
			// A token with a third part is rejected, and only the first line of the message is
			// compared.
			Assert.AreEqual("A parameter token must read [!Type:name].",
				Assert.Throws<ArgumentException>(delegate { accessor.GetDataTable(Raw, "SELECT name FROM Items WHERE qty >= [!Int32:min:max]", ws); }).Message.Split('\n')[0].TrimEnd('\r'));
		}

		[Test]
		public void QuotesInATokenValueStayInsideTheLiteral()
		{
			DataAccessor accessor = new DataAccessor(Connection);
			WorkingSet ws = new WorkingSet();
			ws.AddValue("name", "nut's");

			// The apostrophe in nut's ends up inside the quoted literal, and the same token finds
			// the row again.
			accessor.ExecuteNonQueryCommand(Raw, "UPDATE Items SET name = '[!String:name]' WHERE id = 2", ws);

			Assert.AreEqual("bolt:40,nut's:25,washer:10", Names());
			Assert.AreEqual(25, Convert.ToInt32(accessor.ExecuteScalarCommand(Raw, "SELECT qty FROM Items WHERE name = '[!String:name]'", ws)));
		}

		[Test]
		public void StoredProcedureCallsGetParametersAndTheUpdateInsertDeleteConvention()
		{
			DataAccessProvider provider = (DataAccessProvider)new DataAccessor(Connection).Provider;
			WorkingSet ws = new WorkingSet();
			ws.AddValue("min", 20);
			IDbConnection connection = provider.GetConnection();
			try
			{
				IDbCommand command = connection.CreateCommand();
				// A command starting with Call becomes a stored procedure call: the procedure name
				// becomes CommandText, and each token becomes a typed parameter named without its
				// [!Int32: ] wrapper.
				provider.ApplyCommandInfo(command, "Call ItemsFrom [!Int32:min]", ws);

				Assert.AreEqual(CommandType.StoredProcedure, command.CommandType);
				Assert.AreEqual("ItemsFrom", command.CommandText);
				IDbDataParameter parameter = (IDbDataParameter)command.Parameters[0];
				Assert.AreEqual("min", parameter.ParameterName);
				Assert.AreEqual(DbType.Int32, parameter.DbType);
				Assert.AreEqual(20, parameter.Value);

				// The adapter's write commands are the procedure name with _UPDATE, _INSERT and
				// _DELETE appended.
				IDbDataAdapter adapter = provider.GetDataAdapter(command, true);
				Assert.AreEqual("ItemsFrom_UPDATE", adapter.UpdateCommand.CommandText);
				Assert.AreEqual("ItemsFrom_INSERT", adapter.InsertCommand.CommandText);
				Assert.AreEqual("ItemsFrom_DELETE", adapter.DeleteCommand.CommandText);
			}
			finally
			{
				provider.ReleaseConnection(connection);
			}
		}

		[Test]
		public void UpdateFromDataTableWritesInsertsUpdatesAndKeyedDeletes()
		{
			DataAccessor accessor = new DataAccessor(Connection);
			DataTable items = accessor.GetDataTable(Raw, SelectItems);
			items.TableName = "Items";
			items.PrimaryKey = new DataColumn[] { items.Columns["id"] };
			// Changed behind the table's back: a delete matching all original values would miss
			// this row; the Pervasive provider deletes by key.
			accessor.ExecuteNonQueryCommand(Raw, "UPDATE Items SET qty = 9 WHERE id = 3");

			items.Rows.Find(1)["qty"] = 35;
			items.Rows.Find(3).Delete();
			items.Rows.Add(4, "rivet", 100);
			// Expected result: bolt is updated to 35, washer is deleted even though its qty was
			// changed to 9 underneath, and rivet is inserted.
			accessor.UpdateFromDataTable(Raw, SelectItems, items);

			Assert.AreEqual("bolt:35,nut:25,rivet:100", Names());
		}

		[Test]
		public void AFailedUpdateLeavesAStandAloneTableOutsideAnyDataSet()
		{
			DataAccessor accessor = new DataAccessor(Connection);
			DataTable items = new DataTable("Items");
			items.Columns.Add("id", typeof(int));
			items.Columns.Add("name", typeof(string));
			items.Columns.Add("qty", typeof(int));
			items.Rows.Add(1, "rivet", 100);

			// The write fails. Afterwards the table must belong to no DataSet, and adding it to a
			// new one must not throw.
			Assert.Catch(delegate { accessor.UpdateFromDataTable(Raw, SelectItems, items); });

			Assert.IsNull(items.DataSet);
			new DataSet().Tables.Add(items);
		}

		[Test]
		public void TransactionsAreHeldInThePoolUntilCommittedOrRolledBack()
		{
			// BeginTransaction returns an id. Any accessor built with that id works inside the
			// held transaction, and this one sees its own delete.
			int kept = new DataAccessor(Connection).BeginTransaction();
			DataAccessor inKept = new DataAccessor(Connection, kept);
			Assert.IsTrue(inKept.InTransaction);
			inKept.ExecuteNonQueryCommand(Raw, "DELETE FROM Items WHERE id = 1");
			Assert.AreEqual(2, inKept.GetDataTable(Raw, SelectItems).Rows.Count);
			// Committing needs only the database type and the id.
			new DataAccessor(Connection.DBType, kept).CommitTransaction();
			Assert.AreEqual("nut:25,washer:10", Names());

			int dropped = new DataAccessor(Connection).BeginTransaction(IsolationLevel.Serializable);
			new DataAccessor(Connection, dropped).ExecuteNonQueryCommand(Raw, "DELETE FROM Items");
			new DataAccessor(Connection, dropped).RollbackTransaction();
			Assert.AreEqual("nut:25,washer:10", Names());
			// After rollback the id is gone from the pool, so using it throws DataException.
			Assert.Throws<DataException>(delegate { new DataAccessor(Connection, dropped).GetDataTable(Raw, SelectItems); });
		}

		[Test]
		public void AFailedCommandSetUpdateLeavesAStandAloneTableOutsideAnyDataSet()
		{
			DataAccessor accessor = new DataAccessor(Connection);
			DataTable items = new DataTable("Items");
			items.Columns.Add("id", typeof(int));
			items.Rows.Add(1);
			Hashtable commands = new Hashtable();
			commands["InsertCmd"] = "INSERT INTO Items (id, name, qty) VALUES (1, 'rivet', 100)";

			// The same rule holds for the overload that takes a table of named commands.
			Assert.Catch(delegate { accessor.UpdateFromDataTable(commands, items, null); });

			Assert.IsNull(items.DataSet);
			new DataSet().Tables.Add(items);
		}

		[Test]
		public void UnknownDbTypeHasNoProviderAndSqlIsRegistered()
		{
			// An unregistered type name gives a null Provider, while SQL maps to
			// SqlAccessProvider.
			Assert.IsNull(new DataAccessor("NoSuchDb", "Data Source=x").Provider);
			Assert.IsInstanceOf<Sage.Data.Sql.SqlAccessProvider>(new DataAccessor("SQL", "Server=nowhere").Provider);
		}
	}
}
