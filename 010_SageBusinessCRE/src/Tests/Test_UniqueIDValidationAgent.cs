/*
 * Tests UniqueIDValidationAgent, which after Activate checks key values as they are assigned and
 * throws when they already exist in the in-memory table or in the test database. Key columns come
 * from the source table's metadata, from names added to KeySegments, or from a service command
 * whose parameters are mapped from columns. Each test builds an empty table, stores it with a
 * connection in a WorkingSet from NewWorkingSet, and activates the agent. It then assigns values
 * on rows that are often never added to the table.
 */
using System;
using NUnit.Framework;

using System.Data;
using Sage.AOF;
using Sage.Business.AOF;
using Sage.Data.AOF;
using Sage.Data.CRE;

using Sage.Configuration;

using Sage.Business.CRE;

namespace Sage.Business.CRE.Tests
{
	[TestFixture]
	public class Test_UniqueIDValidationAgent
	{
		/// <summary>
		/// Kept so that NewWorkingSet can put the same connection that SetUp registered into every
		/// working set.
		/// </summary>
		private AccountingConnectionInfo _aci = null;

		[SetUp]
		public void SetUp()
		{
			_aci = new AccountingConnectionInfo(PathRegistrar.ResolveUrl(@"tsPath://TestData/Construction"));
			CurrentConnectionInfo.SetAccountingInfo(_aci);
		}

		[Test]
		public void Test_ValidateUnique_ManualPrimaryKey_InMemoryTable()
		{
			DataTable jobTable = Get_JCM_MASTER_JOB();

			WorkingSet validationWS = NewWorkingSet();
			validationWS.AddValue("myTable", jobTable);

			UniqueIDValidationAgent myAgent = new UniqueIDValidationAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "JCM_MASTER_JOB";

			// Manually add "JDESC" as a key segment in addition to the primary key in the metadata.
			myAgent.KeySegments.Add("JDESC");

			myAgent.Activate(validationWS);

			DataRow testRow = jobTable.NewRow();
			testRow["JOB"] = "55555";
			testRow["JDESC"] = "test1234567890";
			// testRow is added to the table, so it becomes the row that later values are compared
			// with.
			jobTable.Rows.Add(testRow);

			DataRow testRowToFail = jobTable.NewRow();
			// testRowToFail is never added to the table. Setting JOB alone is expected to pass;
			// the duplicate is expected only once JDESC completes the same pair.
			testRowToFail["JOB"] = "55555";

			try
			{
				testRowToFail["JDESC"] = "test1234567890";
				Assert.Fail("Exception should have been thrown for duplicate key in the in-memory data table");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch{}
		}
		
		[Test]
		public void Test_ValidateUnique_ManualPrimaryKey_InDatabase()
		{
			DataTable jobTable = Get_JCM_MASTER_JOB();

			WorkingSet validationWS = NewWorkingSet();
			validationWS.AddValue("myTable", jobTable);

			UniqueIDValidationAgent myAgent = new UniqueIDValidationAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "JCM_MASTER_JOB";

			// Manually add "JDESC" as a key segment in additional to primary key in metadata.
			myAgent.KeySegments.Add("JDESC");

			myAgent.Activate(validationWS);

			DataRow testRow = jobTable.NewRow();
			testRow["JOB"] = "03-001";

			try
			{
				// The pair "03-001" / "NW Food Warehouse" is expected to exist already in the test
				// database, since the table itself is empty.
				testRow["JDESC"] = "NW Food Warehouse";
				Assert.Fail("Exception should have been thrown for duplicate key in the current database");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}
		}

		[Test]
		public void Test_ValidateUniqueMultiSeg_ManualPrimaryKey_InMemory()
		{
			DataTable jobCostCodeDetail = Get_JCM_MASTER_COST_CODE();
			WorkingSet validationWS = NewWorkingSet();
			validationWS.AddValue("myTable", jobCostCodeDetail);

			UniqueIDValidationAgent myAgent = new UniqueIDValidationAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "JCM_MASTER_COST_CODE";

			// Manually add a third key segment in addition to the two in primary key of metadata.
			myAgent.KeySegments.AddRange(new string[] {"PJOB", "PEXTRA", "PHASE"});

			myAgent.Activate(validationWS);

			// Add a row
			DataRow testRow = jobCostCodeDetail.NewRow();
			testRow["PJOB"] = "12345";
			testRow["PHASE"] = "1010";
			// The rows are (12345, empty, 1010), then (12345, "1", 1020) and (12345, empty, 1020).
			// The last two differ only in PEXTRA, so adding them must not throw.
			jobCostCodeDetail.Rows.Add(testRow);

			DataRow testRow2 = jobCostCodeDetail.NewRow();
			testRow2["PJOB"] = "12345";
			testRow2["PEXTRA"] = "1";
			testRow2["PHASE"] = "1020";
			jobCostCodeDetail.Rows.Add(testRow2);

			// The unique key segments should not collide with previous rows yet
			DataRow testRow3 = jobCostCodeDetail.NewRow();
			testRow3["PJOB"] = "12345";
			testRow3["PHASE"] = "1020";
			jobCostCodeDetail.Rows.Add(testRow3);

			// Begin testing collision cases
			DataRow errorRow = jobCostCodeDetail.NewRow();
			errorRow["PJOB"] = "12345";

			try
			{
				// (12345, empty, 1020) repeats testRow3.
				errorRow["PHASE"] = "1020";
				Assert.Fail("Exception should have been thrown for attemped usage of duplicate key value");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}

			// With PEXTRA set to "1", the key now repeats testRow2 instead, so the assignment must
			// still fail.
			errorRow["PEXTRA"] = "1";
			try
			{
				errorRow["PHASE"] = "1020";
				Assert.Fail("Exception should have been thrown for attemped usage of duplicate key value");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}

			// and this is finally not a duplicate case.
			errorRow["PHASE"] = "1030";
		}

		[Test]
		public void Test_ValidateUnique_PrimaryKeyFromMetadata_InMemoryTable()
		{
			DataTable jobTable = Get_JCM_MASTER_JOB();

			WorkingSet validationWS = NewWorkingSet();
			validationWS.AddValue("myTable", jobTable);

			UniqueIDValidationAgent myAgent = new UniqueIDValidationAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "JCM_MASTER_JOB";

			myAgent.Activate(validationWS);

			// Add a few rows to the jobTable
			DataRow testRow = jobTable.NewRow();
			testRow["JOB"] = "55555";
			testRow["JDESC"] = "test";
			jobTable.Rows.Add(testRow);

			DataRow testRow2 = jobTable.NewRow();

			// The package only checks for collisions on modified primary key.
			try
			{
				// With only the metadata key, JOB "55555" alone repeats testRow. The check fires
				// on this single assignment even though testRow2 is detached.
				testRow2["JOB"] = "55555";
				Assert.Fail("Exception should have been thrown for duplicate key in the in-memory data table");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch{}
		}

		[Test]
		public void Test_ValidateUnique_PrimaryKeyFromMetadata_InDatabase()
		{
			DataTable jobTable = Get_JCM_MASTER_JOB();

			WorkingSet validationWS = NewWorkingSet();
			validationWS.AddValue("myTable", jobTable);

			UniqueIDValidationAgent myAgent = new UniqueIDValidationAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "JCM_MASTER_JOB";

			myAgent.Activate(validationWS);

			DataRow testRow = jobTable.NewRow();
			try
			{
				// The table is empty, so the duplicate "03-001" is expected to come from the test
				// database.
				testRow["JOB"] = "03-001";
				Assert.Fail("Exception should have been thrown for duplicate key in the current database");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}
		}
		
		[Test]
		public void Test_ValidateUnique_PrimaryKeyFromMetadata_InDatabase_DisableDatabaseCheck()
		{
			DataTable jobTable = Get_JCM_MASTER_JOB();

			WorkingSet validationWS = NewWorkingSet();
			validationWS.AddValue("myTable", jobTable);

			UniqueIDValidationAgent myAgent = new UniqueIDValidationAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "JCM_MASTER_JOB";

			myAgent.Activate(validationWS);

			DataRow testRow = jobTable.NewRow();
			try
			{
				testRow["JOB"] = "03-001";
				Assert.Fail("Exception should have been thrown for duplicate key in the current database");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}

			// Disable the database check
			myAgent.InMemoryTableValidationOnly = true;

			// Although the flag is set after Activate, it still takes effect. The value that just
			// failed is now expected to pass, because the in-memory table holds no rows.
			testRow["JOB"] = "03-001";
		}

		[Test]
		public void Test_ValidateUniqueMultiSeg_PrimaryKeyFromMetadata_InMemory()
		{
			DataTable jobCostCodeDetail = Get_JCM_MASTER_COST_CODE();
			WorkingSet validationWS = NewWorkingSet();
			validationWS.AddValue("myTable", jobCostCodeDetail);

			UniqueIDValidationAgent myAgent = new UniqueIDValidationAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "JCM_MASTER_COST_CODE";

			myAgent.Activate(validationWS);

			// Add a row
			DataRow testRow = jobCostCodeDetail.NewRow();
			testRow["PJOB"] = "12345";
			testRow["PHASE"] = "1010";
			jobCostCodeDetail.Rows.Add(testRow);

			DataRow testRow2 = jobCostCodeDetail.NewRow();
			testRow2["PJOB"] = "12345";
			testRow2["PEXTRA"] = "1";
			testRow2["PHASE"] = "1020";
			jobCostCodeDetail.Rows.Add(testRow2);

			DataRow testRow3 = jobCostCodeDetail.NewRow();
			testRow3["PJOB"] = "12345";
			testRow3["PHASE"] = "1020";
			jobCostCodeDetail.Rows.Add(testRow3);

			DataRow testRow4 = jobCostCodeDetail.NewRow();

			// The package only checks for collisions on modified primary key, so we decide
			// to modify the override field (which is only one of two constituent keys)
			// so that there is a primary key conflict, and here we verify it.
			// Usually there is a BDI Property that disallows modification of the primary
			// key...
			testRow4["PJOB"] = "12345";

			try
			{
				// testRow4 (12345, empty, 1020) repeats testRow3 here.
				testRow4["PHASE"] = "1020";
				Assert.Fail("Exception should have been thrown for attemped usage of duplicate key value");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}

			// With PEXTRA set to "1", the key repeats testRow2, so the next assignment still
			// fails.
			testRow4["PEXTRA"] = "1";

			// Should still be a conflict case...
			try
			{
				testRow4["PHASE"] = "1020";
				Assert.Fail("Exception should have been thrown for attemped usage of duplicate key value");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}

			// And then it is no longer a duplicate case...
			testRow4["PHASE"] = "1030";
		}

		[Test]
		public void Test_ValidateUniqueMultiSeg_PrimaryKeyFromMetadata_InDatabase()
		{
			DataTable jobCostCodeDetail = Get_JCM_MASTER_COST_CODE();
			WorkingSet validationWS = NewWorkingSet();
			validationWS.AddValue("myTable", jobCostCodeDetail);

			UniqueIDValidationAgent myAgent = new UniqueIDValidationAgent();
			myAgent.DataTableName = "myTable";
			myAgent.SourceTableName = "JCM_MASTER_COST_CODE";

			myAgent.Activate(validationWS);

			DataRow testRow = jobCostCodeDetail.NewRow();
			testRow["PJOB"] = "03-002";
			try
			{
				// (03-002, empty, 1-040) is expected to exist in the test database. So is (03-002,
				// "1", 2-810) below, while 2-811 is not.
				testRow["PHASE"] = "1-040";
				Assert.Fail("Duplicate key should throw exception.");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}

			testRow["PEXTRA"] = "1";
			try
			{
				testRow["PHASE"] = "2-810";
				Assert.Fail("Duplicate key should throw exception");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}

			testRow["PHASE"] = "2-811";
		}

		[Test]
		public void TestStoredProcUniqueIdValidation()
		{
			DataTable glmMasterBaseAccount = Get_GLM_MASTER_BASE_ACCOUNT();
			WorkingSet validationWS = NewWorkingSet();
			validationWS.AddValue("myTable", glmMasterBaseAccount);

			UniqueIDValidationAgent myAgent = new UniqueIDValidationAgent();
			myAgent.DataTableName = "myTable";

			// Instead of a key lookup, the agent runs this entity command. It passes the BSBASE
			// column as @baseAccountId and reads BaseAccountsCount back.
			myAgent.Service="GL_Entity_Commands";
			myAgent.Command="GLBaseAccountsCountForBaseAccountId";
			myAgent.ParameterMap.Add("BSBASE", "@baseAccountId");
			myAgent.ReturnParamName="BaseAccountsCount";

			myAgent.SourceTableName = "GLM_MASTER_BASE_ACCOUNT";

			myAgent.Activate(validationWS);

			// Create a bad row
			DataRow badRow = glmMasterBaseAccount.NewRow();
			
			// Should not allow duplicates
			try
			{
				// "1001" is expected to exist already in the test data; "6984" is expected not to.
				badRow["BSBASE"] = "1001";
				Assert.Fail("Duplicate key should have failed");
			}
			catch (NUnit.Framework.AssertionException ae)
			{
				// Necessary for testing...
				throw ae;
			}
			catch {}
			
			// But this should be okay...
			badRow["BSBASE"] = "6984";

		}

		/// <summary>
		/// The helpers build empty tables with untyped columns, which DataTable creates as string
		/// columns.
		/// </summary>
		private DataTable Get_JCM_MASTER_JOB()
		{
			DataTable jobTable = new DataTable("JCM_MASTER_JOB");
			jobTable.Columns.Add("JOB");
			jobTable.Columns.Add("JDESC");

			return jobTable;
		}

		private DataTable Get_JCM_MASTER_COST_CODE()
		{
			DataTable jobCostCodeDetail = new DataTable("JCM_MASTER_COST_CODE");
			jobCostCodeDetail.Columns.Add("PJOB");
			jobCostCodeDetail.Columns.Add("PEXTRA");
			jobCostCodeDetail.Columns.Add("PHASE");

			return jobCostCodeDetail;
		}

		private DataTable Get_GLM_MASTER_BASE_ACCOUNT()
		{
			DataTable glmMasterBaseAccount = new DataTable("JCM_MASTER_COST_CODE");
			glmMasterBaseAccount.Columns.Add("BSBASE");

			return glmMasterBaseAccount;
		}

		private WorkingSet NewWorkingSet()
		{
			WorkingSet workingSet = new WorkingSet();
			// DefaultConnectionKey names the entry "EntityServiceConnection", and the next line
			// stores the connection from SetUp under that name.
			workingSet.SetValue("DefaultConnectionKey","EntityServiceConnection");
			workingSet.SetValue("EntityServiceConnection",_aci);

			return workingSet;
		}
	}
}
