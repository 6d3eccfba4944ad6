/*
 * Runs the data-layer business agents against the sample company built by ConstructionData. The
 * tests cover table building and column typing from dictionary metadata, column validation
 * reported through the message board, row defaults and deletion rules, unique-key checks against
 * stored rows, file lookups, change logs written to the product log, and data-file creation by
 * entity command. Every test starts from the connection that SetUp makes current, and several rely
 * on the exact rows ConstructionData inserts.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using NUnit.Framework;
using Sage.AOF;
using Sage.Business.AOF;
using Sage.Configuration;
using Sage.Data.AOF;
using Sage.Data.CRE;
using Sage.GoldInterop;
using Sage.Messaging;

namespace Sage.Business.CRE.Tests
{
	/// <summary>
	/// The agents on tables of the sample company.
	/// </summary>
	[TestFixture]
	public class AgentTests
	{
		private AccountingConnectionInfo _company;

		/// <summary>
		/// Runs before every test so that each test starts with the sample company as the current
		/// accounting connection.
		/// </summary>
		[SetUp]
		public void Company()
		{
			_company = new AccountingConnectionInfo(PathRegistrar.ResolveUrl(ConstructionData.Folder));
			CurrentConnectionInfo.SetAccountingInfo(_company);
		}

		private DataTable Accounts()
		{
			// Contains the single stored account, 30-3001 "Cash in bank", which the tests below
			// edit, delete and log.
			DataTable accounts = new DataAccessor(_company).GetDataTable(DataAccessor.RawCommandsGroup, "SELECT AACCT, ATITLE FROM GLM_MASTER_ACCOUNT");
			accounts.TableName = "GLM_MASTER_ACCOUNT";
			return accounts;
		}

		private WorkingSet WorkingSetWithConnection()
		{
			WorkingSet ws = new WorkingSet();
			// DefaultConnectionKey names the working-set entry that holds the connection, here
			// "Company".
			ws.AddValue("DefaultConnectionKey", "Company");
			ws.AddValue("Company", _company);
			return ws;
		}

		/// <summary>
		/// Keeps the argument of the messages it is registered for.
		/// </summary>
		private class Listener : IMessageTargetWithReturn
		{
			/// <summary>
			/// Holds the argument of the most recent message.
			/// </summary>
			public object Argument;

			public string ReceiveMessage(string xmlTypeDescriptor, object argument)
			{
				Argument = argument;
				return new SuccessResponse().Xml;
			}
		}

		[Test]
		public void TableBuilderTypesColumnsFromTheEstimatingMetadata()
		{
			CurrentConnectionInfo.SetEstimatingEstimateInfo(new EstimatingEstimateConnectionInfo(PathRegistrar.ResolveUrl(ConstructionData.Folder)));
			MetaDataTableBuilderAgent agent = new MetaDataTableBuilderAgent();
			agent.DataTableName = "Accounts";
			agent.SourceTableName = "GLM_MASTER_ACCOUNT";
			// NO_SUCH_FIELD is not in the GLM dictionary, so the built table keeps only AACCT and
			// ATITLE, each typed as string from the metadata.
			agent.Columns.AddRange(new string[] { "AACCT", "ATITLE", "NO_SUCH_FIELD" });
			WorkingSet ws = new WorkingSet();
			agent.Activate(ws);
			DataTable accounts = (DataTable)ws.GetValue("Accounts");
			Assert.AreEqual(new object[] { "AACCT", typeof(string), "ATITLE", typeof(string) },
				new object[] { accounts.Columns[0].ColumnName, accounts.Columns[0].DataType, accounts.Columns[1].ColumnName, accounts.Columns[1].DataType });
			Assert.AreEqual(2, accounts.Columns.Count);
		}

		[Test]
		public void EventValidatorRejectsEditsAgainstTheDictionaryUnlessTurnedOff()
		{
			DataTable accounts = Accounts();
			WorkingSet ws = new WorkingSet();
			ws.AddValue("Accounts", accounts);
			DataTableValidationController controller = new DataTableValidationController();
			ws.AddValue("Controller", controller);
			MetaDataTableEventValidatorAgent agent = new MetaDataTableEventValidatorAgent("GLM_MASTER_ACCOUNT", "", "Accounts");
			agent.ValidationControllerName = "Controller";
			agent.Activate(ws);
			Listener validator = new Listener();
			IMessageBoard board = ws.MessageBoard(WorkingSetScope.Global);
			// Registered on the Global-scope board, so it is removed in finally to keep it from
			// receiving messages meant for other tests.
			board.TargetCache.AddRunningTarget("Validator", validator);
			try
			{
				// ATITLE is defined as A30, so 31 characters is one over the limit.
				string title = new string('x', 31);
				RowColumnException e = Assert.Throws<RowColumnException>(delegate { accounts.Rows[0]["ATITLE"] = title; });
				Assert.AreEqual("\"" + title + "\" is too long: at most 30 characters are allowed.", e.Message);
				// The exception that is thrown is the same object that was sent to the registered
				// Validator target.
				Assert.AreSame(e, validator.Argument);
				Assert.AreEqual("Cash in bank", accounts.Rows[0]["ATITLE"]);

				// With column-changing validation off, the same overlong value is accepted.
				controller.EnableColumnChangingValidation = false;
				accounts.Rows[0]["ATITLE"] = title;
			}
			finally
			{
				board.TargetCache.RemoveRunningTarget("Validator", validator);
			}
		}

		[Test]
		public void RowManagementSetsTheDefaultsAndKeepsSavedRows()
		{
			DataTable accounts = Accounts();
			WorkingSet ws = new WorkingSet();
			RowManagementAgent agent = new RowManagementAgent();
			agent.SourceTableName = "GLM_MASTER_ACCOUNT";
			// AllowNew permits deleting rows added since loading, but not rows that were already
			// stored.
			agent.ManageRowDeletion = RowManagementAgent.RowDeletionManagement.AllowNew;
			ws.AddValue(agent.TableName, accounts);
			agent.Activate(ws);

			// New rows get "" in ATITLE instead of DBNull.
			Assert.AreEqual("", accounts.NewRow()["ATITLE"]);
			Assert.Throws<RowColumnException>(delegate { accounts.Rows[0].Delete(); });
			// The refused delete leaves the stored row Unchanged.
			Assert.AreEqual(DataRowState.Unchanged, accounts.Rows[0].RowState);
			accounts.Rows.Add("40-1000", "Loans");
			// Deleting an Added row removes it outright, so only the stored row remains.
			accounts.Rows[1].Delete();
			Assert.AreEqual(1, accounts.Rows.Count);
		}

		[Test]
		public void SerializedAgentReadsBackItsEnumProperty()
		{
			RowManagementAgent agent = new RowManagementAgent();
			agent.ManageRowDeletion = RowManagementAgent.RowDeletionManagement.AllowNew;

			// The enum must come back as the member that was set, not only as its default.
			RowManagementAgent copy = (RowManagementAgent)AgentSerializer.DeSerialize(AgentSerializer.Serialize(agent));
			Assert.AreEqual(RowManagementAgent.RowDeletionManagement.AllowNew, copy.ManageRowDeletion);
		}

		[Test]
		public void UniqueIdOfAKeyWithAnEmptyNumberIsCheckedInTheDatabase()
		{
			DataTable pay = new DataTable("PRM_MASTER_EMPLOYEE_PAY");
			pay.Columns.Add("EPEMPID");
			pay.Columns.Add("EPLIMIT", typeof(double));
			WorkingSet ws = WorkingSetWithConnection();
			ws.AddValue("Pay", pay);
			UniqueIDValidationAgent agent = new UniqueIDValidationAgent();
			agent.DataTableName = "Pay";
			agent.SourceTableName = "PRM_MASTER_EMPLOYEE_PAY";
			// ConstructionData stores employee 100 with EPLIMIT 500.0, so these two segments form
			// a key that already exists.
			agent.KeySegments.AddRange(new string[] { "EPEMPID", "EPLIMIT" });
			agent.Activate(ws);

			DataRow row = pay.NewRow();
			row["EPEMPID"] = "100";
			// With EPLIMIT still empty the key is incomplete, and setting EPEMPID is accepted.
			Assert.AreEqual("100", row["EPEMPID"]);
			// Completing the key as 100/500.0 matches the stored row, so the assignment is
			// rejected.
			Assert.Throws<RowColumnException>(delegate { row["EPLIMIT"] = 500.0; });
		}

		[Test]
		public void FileExistsAgentAsksTheDataFolderConfigurationService()
		{
			WorkingSet ws = WorkingSetWithConnection();
			ws.AddValue("@filename", "MASTER");
			ws.AddValue("@extension", "GLM");
			// MASTER.GLM was created in the company folder, so the lookup reports true; MASTER.APM
			// was never created, so the service call below reports false.
			new FileExistsAgent().Activate(ws);
			Assert.AreEqual(true, ws.GetValue("FileExists"));

			Hashtable input = new Hashtable();
			input["@filename"] = "MASTER";
			input["@extension"] = "APM";
			// The same check is reached through EntityService by its "service:command" id and
			// returns a table of the requested outputs.
			Assert.AreEqual(false, new EntityService(_company).ExecuteAndReturn("DataFolderConfigurationService:FileExists", input, new string[] { "FileExists" })["FileExists"]);
		}

		[Test]
		public void ChangeLogOfTheModifiedRowsGoesToTheProductLog()
		{
			DataTable accounts = Accounts();
			accounts.Rows[0]["ATITLE"] = "Cash at bank";
			WorkingSet ws = new WorkingSet();
			ws.AddValue("Accounts", accounts);
			TableChangeLogBuilderAgent builder = new TableChangeLogBuilderAgent();
			builder.DataTableName = "Accounts";
			builder.SourceTableName = "GLM_MASTER_ACCOUNT";
			builder.Description = "Accounts";
			builder.Columns.Add("ATITLE");
			builder.RowHeadingColumns.Add("AACCT");
			builder.ReturnParamName = "ChangeLog";
			SolvinorLogWriterAgent writer = new SolvinorLogWriterAgent();
			writer.LogWorkingSetKey = "ChangeLog";
			writer.TaskName = "Account Setup";

			builder.Activate(ws);
			writer.Activate(ws);

			// The first element of the report is not checked. The next three are the column
			// heading, the row heading with OLD and NEW, and the changed account with its old and
			// new title.
			string[] report = ((string)ws.GetValue("ChangeLog")).Split('\n');
			Assert.AreEqual(new string[] { "        Title", "Account OLD                            NEW", "30-3001 Cash in bank                   Cash at bank" },
				new string[] { report[1], report[2], report[3] });
			// The writer appends the report to the log file under the task name.
			Assert.IsTrue(File.ReadAllText(tsxCore.LogFile).Contains(" Account Setup:\n" + ws.GetValue("ChangeLog")));
		}

		[Test]
		public void EntityCommandCreatesADataFileFromItsDictionary()
		{
			Hashtable input = new Hashtable();
			input["@name"] = "ESTATES.JCM";
			input["@dictionary"] = "JCM";
			input["@fileCode"] = 2;
			// The name ESTATES.JCM with dictionary JCM gives tables named JCM_ESTATES_ plus the
			// section, just as MASTER.JCM gives JCM_MASTER_JOB.
			new EntityService(_company).Execute("Sage_Business_CRE_Entity_Commands:CreateFile", input);

			DataTable jobs = new DataAccessor(_company).GetDataTable(DataAccessor.RawCommandsGroup, "SELECT * FROM JCM_ESTATES_JOB");
			// The new file starts empty with the dictionary's Job columns.
			Assert.AreEqual(new object[] { "JOB", "JDESC", 0 }, new object[] { jobs.Columns[0].ColumnName, jobs.Columns[1].ColumnName, jobs.Rows.Count });
		}
	}
}
