/*
 * Runs the ADO.NET provider on the connection that OpenDataFolder opens on a new folder before
 * each test. It covers commands with parameters, readers, adapters filling DataSets, scalars, the
 * update command a command builder generates, and transactions. The write test reopens the
 * connection with licence keys in its string. It checks that an update inside an open transaction
 * is refused, and that rollback and commit set the mode of the engine transaction.
 */
using System;
using System.Collections.Generic;
using System.Data;
using NUnit.Framework;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The ADO.NET provider over a data folder: tsDbConnection, tsDbCommand, tsDataReader,
	/// tsDbDataAdapter and tsDbCommandBuilder, with writes behind the developer key check and
	/// transactions.
	/// </summary>
	[TestFixture]
	public class ProviderTests : OpenDataFolder
	{
		/// <summary>
		/// Gives an adapter with only a select command on the shared connection; the builder adds
		/// the other commands where a test needs them.
		/// </summary>
		private tsDbDataAdapter Adapter(string select)
		{
			tsDbDataAdapter adapter = new tsDbDataAdapter();
			adapter.SelectCommand = _connection.CreateCommand();
			adapter.SelectCommand.CommandText = select;
			return adapter;
		}

		[Test]
		public void SelectsWithFiltersAreReadAndFilled()
		{
			tsDbCommand command = _connection.CreateCommand();
			// AMOUNT > 1000 with STATUS Open leaves 100 (1500.5) and 200 (2200), since 300 is both
			// Closed and 980.25. Descending order puts 2200 first.
			command.CommandText = "SELECT CODE, AMOUNT FROM " + TestDataFolder.CostCodes + " WHERE AMOUNT > @least AND STATUS = 'Open' ORDER BY AMOUNT DESC";
			command.Parameters.Add(new tsDbDataParameter("@least", 1000.0));
			List<string> read = new List<string>();
			using (IDataReader reader = command.ExecuteReader())
			{
				while (reader.Read())
				{
					// Column indexes follow the select list, so 0 is CODE and 1 is AMOUNT.
					read.Add(reader.GetString(0) + ":" + reader.GetDouble(1));
				}
				// The schema table carries the dictionary's field description for the first
				// selected column.
				Assert.AreEqual("Cost code", reader.GetSchemaTable().Rows[0]["ColumnDescription"]);
			}
			Assert.AreEqual(new string[] { "200:2200", "100:1500.5" }, read);

			DataSet filled = new DataSet();
			// Of Site work, Concrete and Framing, only Concrete starts with c, so the lower-case
			// LIKE pattern matches regardless of case.
			Adapter("SELECT * FROM " + TestDataFolder.CostCodes + " WHERE DESCRIPTION LIKE 'c%'").Fill(filled);
			Assert.AreEqual(1, filled.Tables[0].Rows.Count);
			Assert.AreEqual("Concrete", filled.Tables[0].Rows[0]["DESCRIPTION"]);
		}

		[Test]
		public void SelectsParseTheirTablesAndParametersAndACommandRunsItsOwnTextAgain()
		{
			tsDbCommand command = _connection.CreateCommand();
			command.CommandText = "SELECT CODE FROM " + TestDataFolder.CostCodes + " WHERE STATUS <> 'Closed' ORDER BY CODE";
			List<object> codes = new List<object>();
			using (IDataReader reader = command.ExecuteReader())
			{
				while (reader.Read())
				{
					codes.Add(reader.GetValue(0));
				}
			}
			Assert.AreEqual(new object[] { "100", "200" }, codes);

			command.CommandText = "SELECT COUNT(CODE) AS N FROM " + TestDataFolder.CostCodes + " WHERE STATUS = @status";
			command.Parameters.Add(new tsDbDataParameter("@status", "Open"));
			// ExecuteScalar returns the count as an int: the two Open codes.
			Assert.AreEqual(2, command.ExecuteScalar());

			// The same text after a stored procedure call runs the select again.
			command.Parameters.Clear();
			command.CommandText = "SELECT COUNT(*) FROM " + TestDataFolder.CostCodes;
			Assert.AreEqual(3, command.ExecuteScalar());
			// CommandType is switched to StoredProcedure for the call and back to Text before the
			// select text is set again.
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "sp_FlushCache";
			command.ExecuteNonQuery();
			command.CommandType = CommandType.Text;
			command.CommandText = "SELECT COUNT(*) FROM " + TestDataFolder.CostCodes;
			Assert.AreEqual(3, command.ExecuteScalar());
		}

		[Test]
		public void UpdatesAreRefusedWithoutTheDeveloperKeyAndTransactionsEnd()
		{
			// The info's write licence puts its devid in the string, which the key check refuses.
			AccountingConnectionInfo info = new AccountingConnectionInfo(_root);
			info.SetFlag(ConnectionFlags.LicenseKeys, new string[] { "00000000-0000-0000-0000-000000000000" });
			StringAssert.Contains("devid={00000000-0000-0000-0000-000000000000};", info.ConnectionString);
			_connection.ConnectionString = info.ConnectionString;
			// Opening again with the new string replaces the connection SetUp opened, and TearDown
			// still closes it.
			_connection.Open();

			tsDbDataAdapter adapter = Adapter("SELECT CODE, AMOUNT FROM " + TestDataFolder.CostCodes);
			new tsDbCommandBuilder().DataAdapter = adapter;
			// The generated update matches a row on the original value of every column in the
			// select.
			StringAssert.EndsWith("WHERE CODE=@Original_CODE and AMOUNT=@Original_AMOUNT", adapter.UpdateCommand.CommandText);
			DataSet costs = new DataSet();
			adapter.Fill(costs);

			tsDbTransaction transaction = _connection.BeginTransaction();
			// This is the engine transaction behind the provider's, kept so its mode can be read
			// after rollback.
			IDataTransaction engine = _connection.Transactional.CurrentTransaction;
			Assert.AreEqual(TransactionMode.tmOpen, engine.Mode);
			costs.Tables[0].Rows[0]["AMOUNT"] = 1.0;
			// The refusal comes from Update, inside the open transaction, and the rollback after
			// it ends that transaction.
			InvalidOperationException refused = Assert.Throws<InvalidOperationException>(delegate { adapter.Update(costs); });
			Assert.AreEqual("You do not have write permission.", refused.Message);
			transaction.Rollback();
			Assert.AreEqual(TransactionMode.tmRolledBack, engine.Mode);

			_connection.BeginTransaction().Commit();
			Assert.AreEqual(TransactionMode.tmCommitted, _connection.Transactional.CurrentTransaction.Mode);
			tsDbCommand amount = _connection.CreateCommand();
			amount.CommandText = "SELECT AMOUNT FROM " + TestDataFolder.CostCodes + " WHERE CODE = '100'";
			// The refused change was never written: code 100 still holds 1500.5.
			Assert.AreEqual(1500.5, amount.ExecuteScalar());
		}

		[Test]
		public void WhereLiteralsKeepTheirBackslashes()
		{
			tsDbCommand command = _connection.CreateCommand();
			// The C# literal holds one backslash, so the WHERE text compares against 'Site\work',
			// and no description equals that, so all three rows count.
			command.CommandText = "SELECT COUNT(*) FROM " + TestDataFolder.CostCodes + " WHERE DESCRIPTION <> 'Site\\work'";
			Assert.AreEqual(3, command.ExecuteScalar());
		}
	}
}
