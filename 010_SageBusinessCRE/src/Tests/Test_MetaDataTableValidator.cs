/*
 * Three NUnit fixtures exercise the validation and formatting agents against an accounting
 * connection that points at the test data path. The validator tests first check a value with no
 * override, then add a per-column override and expect the same value to be rejected. The agent
 * tests store a table in a WorkingSet under a key, give the agent that key and a source table
 * name, and expect Activate to throw only for bad columns in changed rows. The last fixture
 * activates FormattingAgent and then checks what later cell assignments produce.
 */
using NUnit.Framework;

using System.Data;
using Sage.AOF;
using Sage.Data.AOF;
using Sage.Business.AOF;
using Sage.Data.CRE;

using System.Xml.Serialization;

using Sage.Configuration;

namespace Sage.Business.CRE.Tests
{
	[TestFixture]
	public class Test_MetaDataTableValidator
	{
		[SetUp]
		public void SetUp()
		{
			// Runs before each test and sets the static accounting connection to the test data
			// folder, so every test starts against the same data.
			CurrentConnectionInfo.SetAccountingInfo(
				new AccountingConnectionInfo(PathRegistrar.ResolveUrl(@"tsPath://TestData/Construction"))	);
		}
		
		[Test]
		public void Test_SignedNumericOverrides()
		{
			// Create a table for testing the MetaDataTableValidator
			DataTable testTable = new DataTable("PRM_MASTER_EMPLOYEE_PAY");
			testTable.Columns.Add("EPEMPID");
			testTable.Columns.Add("EPPAYID");
			testTable.Columns.Add("EPLIMIT", typeof(double));

			// Create a MetaDataTableValidator
			MetaDataTableValidator testValidator = new MetaDataTableValidator();
			testValidator.SourceTableName = "PRM_MASTER_EMPLOYEE_PAY";	

			DataRow testRow = testTable.NewRow();

			// First run a good case
			testValidator.ValidateColumn(testRow, testTable.Columns["EPLIMIT"], -1.5);

			// The key is the column name, and false is the override that the assertion message
			// calls unsigned; after it, -1.5 is expected to be rejected.
			testValidator.SignedNumericOverrides.Add("EPLIMIT", false);

			// And then run a bad case
			try
			{
				// Assert.Fail throws AssertionException, so that exception is caught first and
				// rethrown to fail the test. Any other exception falls into the bare catch and
				// counts as the expected rejection. The same pattern is used throughout these
				// fixtures.
				testValidator.ValidateColumn(testRow, testTable.Columns["EPLIMIT"], -1.5);
				Assert.Fail("negative value should have failed column validation after overriding field to be unsigned");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch
			{
			}
		}

		[Test]
		public void Test_MaximumValueOverrides()
		{
			// Create a table for testing the MetaDataTableValidator
			DataTable testTable = new DataTable("PRM_MASTER_EMPLOYEE_PAY");
			testTable.Columns.Add("EPEMPID");
			testTable.Columns.Add("EPPAYID");
			testTable.Columns.Add("EPLIMIT", typeof(double));

			// Create a MetaDataTableValidator
			MetaDataTableValidator testValidator = new MetaDataTableValidator();
			testValidator.SourceTableName = "PRM_MASTER_EMPLOYEE_PAY";	

			DataRow testRow = testTable.NewRow();

			// First run a good case
			testValidator.ValidateColumn(testRow, testTable.Columns["EPLIMIT"], 150.25);

			// The limit is given as the string "150.00"; 150.25 passed before and now lies 0.25
			// above it.
			testValidator.MaximumValueOverrides.Add("EPLIMIT", "150.00");

			// And then run a bad case
			try
			{
				testValidator.ValidateColumn(testRow, testTable.Columns["EPLIMIT"], 150.25);
				Assert.Fail("negative value should have failed column validation after overriding a field's maximum value");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch
			{
			}
		}

		[Test]
		public void Test_MinimumValueOverrides()
		{
			// Create a table for testing the MetaDataTableValidator
			DataTable testTable = new DataTable("PRM_MASTER_EMPLOYEE_PAY");
			testTable.Columns.Add("EPEMPID");
			testTable.Columns.Add("EPPAYID");
			testTable.Columns.Add("EPLIMIT", typeof(double));

			// Create a MetaDataTableValidator
			MetaDataTableValidator testValidator = new MetaDataTableValidator();
			testValidator.SourceTableName = "PRM_MASTER_EMPLOYEE_PAY";	

			DataRow testRow = testTable.NewRow();

			// First run a good case
			testValidator.ValidateColumn(testRow, testTable.Columns["EPLIMIT"], -150.25);

			// -150.25 lies 0.25 below the "-150.00" minimum now set for EPLIMIT.
			testValidator.MinimumValueOverrides.Add("EPLIMIT", "-150.00");

			// And then run a bad case
			try
			{
				testValidator.ValidateColumn(testRow, testTable.Columns["EPLIMIT"], -150.25);
				Assert.Fail("negative value should have failed column validation after overriding a field's minimum value");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch
			{
			}
		}
	}

	//--------------------------------------------------------------------

	[TestFixture]
	public class Test_MetaDataTableValidatorAgent
	{
		[SetUp]
		public void SetUp()
		{
			CurrentConnectionInfo.SetAccountingInfo(
				new AccountingConnectionInfo(PathRegistrar.ResolveUrl(@"tsPath://TestData/Construction"))	);
		}

		[Test]
		public void Test_ColumnValidation_AddedRow()
		{
			DataTable accountsTable = Get_GLM_MASTER_ACCOUNT();
			accountsTable.Rows.Add(accountsTable.NewRow());
			accountsTable.Rows[0]["AACCT"] = "12-3456";
			// ATITLE gets 45 characters while AACCT is valid, so a rejection from the Activate
			// below can only come from the title. The row is in the Added state.
			accountsTable.Rows[0]["ATITLE"] = "123456789012345678901234567890123456789012345";

			WorkingSet validationWS = new WorkingSet();
			validationWS.AddValue("myTable", accountsTable);

			MetaDataTableValidatorAgent myAgent = new MetaDataTableValidatorAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "GLM_MASTER_ACCOUNT";

			try
			{
				// Should throw an error because we made the description 45 characters long...
				myAgent.Activate(validationWS);
				Assert.Fail("Validation should have complained that field is too long");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}

			accountsTable.Rows[0]["AACCT"] = "12-3456";
			accountsTable.Rows[0]["ATITLE"] = "1234567890123456789";
			// The same row, now with a 19-character title, must pass; there is no try block here,
			// so any exception fails the test.
			myAgent.Activate(validationWS);

			DataTable accountsTableWithBadPrimaryKey = Get_GLM_MASTER_ACCOUNT();
			DataRow badRow = accountsTableWithBadPrimaryKey.NewRow();
			// "12-34567" has eight characters, one more than the "12-3456" accepted above, so the
			// account column is the one expected to be rejected.
			badRow["AACCT"] = "12-34567";
			badRow["ATITLE"] = "1234567890";
			accountsTableWithBadPrimaryKey.Rows.Add(badRow);
			// SetValue swaps the table under the existing key, so the same agent validates the new
			// table on its next Activate.
			validationWS.SetValue("myTable", accountsTableWithBadPrimaryKey);
			try
			{
				// Should throw an error because we made the AACCT too long...
				myAgent.Activate(validationWS);
				Assert.Fail("Validation should have complained that field is too long");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}

			accountsTableWithBadPrimaryKey.Rows[0]["AACCT"] = "12-3456";
			accountsTableWithBadPrimaryKey.Rows[0]["ATITLE"] = "1234567890123456789";
			myAgent.Activate(validationWS);
		}

		[Test]
		public void Test_ColumnValidation_UnchangedRow()
		{
			DataTable accountsTable = Get_GLM_MASTER_ACCOUNT();
			accountsTable.Rows.Add(accountsTable.NewRow());
			accountsTable.Rows[0]["AACCT"] = "1234567890123456";
			accountsTable.Rows[0]["ATITLE"] = "123456789012345678901234567890123456789012345";
			// AcceptChanges marks the row Unchanged. Its 16-character account and 45-character
			// title are still expected to pass, since nothing in the row changed.
			accountsTable.AcceptChanges();

			WorkingSet validationWS = new WorkingSet();
			validationWS.AddValue("myTable", accountsTable);

			MetaDataTableValidatorAgent myAgent = new MetaDataTableValidatorAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "GLM_MASTER_ACCOUNT";

			myAgent.Activate(validationWS);
		}

		[Test]
		public void Test_ColumnValidation_ModifiedRow()
		{
			DataTable accountsTable = Get_GLM_MASTER_ACCOUNT();
			accountsTable.Rows.Add(accountsTable.NewRow());
			accountsTable.Rows[0]["AACCT"] = "123456789012345678901234567890123456789012345";
			accountsTable.Rows[0]["ATITLE"] = "ABCD";
			accountsTable.AcceptChanges();

			// Only ATITLE is modified after AcceptChanges, to a 9-character value. The
			// 45-character AACCT stays as accepted, and Activate is expected not to throw.
			accountsTable.Rows[0]["ATITLE"] = "654654654";

			WorkingSet validationWS = new WorkingSet();
			validationWS.AddValue("myTable", accountsTable);

			MetaDataTableValidatorAgent myAgent = new MetaDataTableValidatorAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "GLM_MASTER_ACCOUNT";

			myAgent.Activate(validationWS);
		}

		[Test]
		public void Test_ColumnValidation_DeletedRow()
		{
			DataTable accountsTable = Get_GLM_MASTER_ACCOUNT();
			accountsTable.Rows.Add(accountsTable.NewRow());
			accountsTable.Rows[0]["AACCT"] = "123456789012345678901234567890123456789012345";
			accountsTable.Rows[0]["ATITLE"] = "ABCD";
			accountsTable.AcceptChanges();

			// Delete on an accepted row leaves it in the table as Deleted; its over-long account
			// is expected not to cause a rejection.
			accountsTable.Rows[0].Delete();

			WorkingSet validationWS = new WorkingSet();
			validationWS.AddValue("myTable", accountsTable);

			MetaDataTableValidatorAgent myAgent = new MetaDataTableValidatorAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "GLM_MASTER_ACCOUNT";

			myAgent.Activate(validationWS);
		}

		/// <summary>
		/// Builds an empty table named like the source table, with just the two string columns the
		/// tests fill.
		/// </summary>
		private DataTable Get_GLM_MASTER_ACCOUNT()
		{
			DataTable accountsTable = new DataTable("GLM_MASTER_ACCOUNT");
			accountsTable.Columns.Add(new DataColumn("AACCT", typeof(string)));
			accountsTable.Columns.Add(new DataColumn("ATITLE", typeof(string)));

			return accountsTable;
		}
	}
}

namespace Sage.Business.CRE.Tests
{
	[TestFixture]
	public class testcases
	{
		public testcases()
		{
		}

		[Test]
		public void TestValidation()
		{
			DataTable testTable = new DataTable();
			testTable.Columns.Add("AACCT");
			testTable.Columns.Add("ATITLE");

			testTable.Rows.Add(new object[] {"30-3001", "hello"}	);

			CurrentConnectionInfo.SetAccountingInfo(
				new AccountingConnectionInfo("tsPath://TestData/Construction"));

			WorkingSet ws = new WorkingSet();
			FormattingAgent agent = new FormattingAgent();
			agent.SourceTableName = "GLM_MASTER_ACCOUNT";

			// The agent's DataTableWorkingSetName supplies the key, so the table is stored where
			// the agent reads it.
			ws.AddValue(agent.DataTableWorkingSetName,testTable);
			agent.Activate(ws);

			try
			{
				// Only a RowColumnException is caught and checked; if the assignment does not
				// throw, no assertion runs and the test passes.
				testTable.Rows[0]["AACCT"] = "fdsafdsa";
			}
			catch(RowColumnException e)
			{
				Assert.AreEqual(e.BadColumnName, "AACCT");
			}
		}

		[Test]
		public void TestFormatting()
		{
			DataTable testTable = new DataTable();
			testTable.Columns.Add("AACCT");
			testTable.Columns.Add("ATITLE");

			testTable.Rows.Add(new object[] {"30-3001", "hello"}	);

			CurrentConnectionInfo.SetAccountingInfo(
				new AccountingConnectionInfo("tsPath://TestData/Construction"));

			WorkingSet ws = new WorkingSet();
			FormattingAgent agent = new FormattingAgent();
			agent.SourceTableName = "GLM_MASTER_ACCOUNT";

			ws.AddValue(agent.DataTableWorkingSetName,testTable);
			agent.Activate(ws);

			// Formatting applies to this assignment made after Activate: the six digits "313002"
			// read back as "31-3002", with a dash after the first two digits as in "30-3001".
			testTable.Rows[0]["AACCT"] = "313002";
			Assert.AreEqual(testTable.Rows[0]["AACCT"], "31-3002");
		}
	}
}
