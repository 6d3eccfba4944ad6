/*
 * Runs one sample company through the business library in numbered steps, printing each outcome.
 * It makes the company and stores its connection in a working set as the default. It hangs
 * formatting, unique-id, dictionary and row agents on an accounts table read from the company,
 * then calls the formatting service. It builds and writes a change log, checks and creates files
 * through entity services, and moves jobs with JobMove twice. Step 5 must run before step 6, which
 * moves into the ARCHIVE.JCM file that step 5 creates.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using Sage.AOF;
using Sage.Business.AOF;
using Sage.Business.CRE;
using Sage.Business.CRE.Tests;
using Sage.Configuration;
using Sage.Data.AOF;
using Sage.Data.CRE;
using Sage.GoldInterop;

namespace BusinessCRE
{
	/// <summary>
	/// A host's part for Sage.Business.CRE on the sample company: a connection in a working set,
	/// agents on a table of it, the formatting service, the change log, the entity services, and
	/// moves (one on the company, one between two SQLite files).
	/// </summary>
	public static class Program
	{
		public static int Main()
		{
			ConstructionData.Make();
			AccountingConnectionInfo company = new AccountingConnectionInfo(PathRegistrar.ResolveUrl(ConstructionData.Folder));
			CurrentConnectionInfo.SetAccountingInfo(company);
			WorkingSet ws = new WorkingSet();
			ws.AddValue("Company", company);
			// DefaultConnectionKey names "Company", the key the connection sits under; the agents
			// below are given no connection of their own.
			ws.AddValue("DefaultConnectionKey", "Company");
			Console.WriteLine("1. company {0} made; its connection is the working set's default", company.ConnectionString);

			DataTable accounts = new DataAccessor(company).GetDataTable(DataAccessor.RawCommandsGroup, "SELECT AACCT, ATITLE FROM GLM_MASTER_ACCOUNT");
			ws.AddValue("Accounts", accounts);
			FormattingAgent formatting = new FormattingAgent();
			formatting.DataTableWorkingSetName = "Accounts";
			formatting.SourceTableName = "GLM_MASTER_ACCOUNT";
			UniqueIDValidationAgent unique = new UniqueIDValidationAgent();
			unique.DataTableName = "Accounts";
			unique.SourceTableName = "GLM_MASTER_ACCOUNT";
			RowManagementAgent rows = new RowManagementAgent();
			rows.TableName = "Accounts";
			rows.SourceTableName = "GLM_MASTER_ACCOUNT";
			rows.ManageRowDeletion = RowManagementAgent.RowDeletionManagement.AllowNew;
			// Each agent is activated on the same working set and addresses the table by the name
			// "Accounts"; the new row and the changes below are then made on that table.
			foreach (IAgent agent in new IAgent[] { formatting, unique, new MetaDataTableEventValidatorAgent("GLM_MASTER_ACCOUNT", "", "Accounts"), rows })
			{
				agent.Activate(ws);
			}
			Console.WriteLine("2. agents on GLM_MASTER_ACCOUNT ({0} row): formatting, unique id, dictionary rules, row defaults", accounts.Rows.Count);
			// NewRow gives a row not yet added to the table; each Try prints "done" or the
			// innermost message of whatever exception the change raised.
			DataRow row = accounts.NewRow();
			row["AACCT"] = "313002";
			Console.WriteLine("   AACCT \"313002\" typed in a new row: {0}", row["AACCT"]);
			Try("AACCT \"303001\" typed", delegate { row["AACCT"] = "303001"; });
			Try("a 31-character ATITLE typed", delegate { row["ATITLE"] = new string('x', 31); });
			Try("the saved account deleted", delegate { accounts.Rows[0].Delete(); });

			FormattingService service = new FormattingService();
			Console.WriteLine("3. formatting service: \"313002\" -> {0}, \"31-3002\" -> {1}, section 2 of it {2}",
				service.FormatText("GLM_MASTER_ACCOUNT", "AACCT", "313002"), service.UnformatText("GLM_MASTER_ACCOUNT", "AACCT", "31-3002"),
				service.GetSection("GLM_MASTER_ACCOUNT", "AACCT", 2, "31-3002"));
			Console.WriteLine("   phone \"5555554567\" -> {0}; \"[9.4P] by [9.1U] and [12]\" -> {1}",
				service.FormatText("CTL_TS_COMPANY_INFORMATION", "CMPPHN", "5555554567"), service.ReplaceDescriptions("[9.4P] by [9.1U] and [12]"));
			foreach (DataRow section in service.GetSections().Rows)
			{
				Console.WriteLine("   section {0}.{1} {2}, {3} long, then \"{4}\"", section["FieldCode"], section["Section"], section["Description"], section["Length"], section["Punctuation"]);
			}
			DataTable list = service.GetCustomListForFieldCode(12);
			Console.WriteLine("   field 12's list (the system's): {0}, {1}", list.Rows[0]["Description"], list.Rows[1]["Description"]);
			list.Rows[1]["Description"] = "Subcontractor";
			Try("saving the list", delegate { service.SaveCustomLists(list); });

			// Changed before the log agent is activated, so there is an ATITLE change on the saved
			// row for it to find.
			accounts.Rows[0]["ATITLE"] = "Cash at bank";
			TableChangeLogBuilderAgent log = new TableChangeLogBuilderAgent();
			log.DataTableName = "Accounts";
			log.SourceTableName = "GLM_MASTER_ACCOUNT";
			log.Description = "Accounts";
			log.Columns.Add("ATITLE");
			log.RowHeadingColumns.Add("AACCT");
			// ReturnParamName and the writer's LogWorkingSetKey are the same key, "ChangeLog",
			// which links builder and writer, so the builder must be activated first.
			log.ReturnParamName = "ChangeLog";
			log.Activate(ws);
			SolvinorLogWriterAgent writer = new SolvinorLogWriterAgent();
			writer.LogWorkingSetKey = "ChangeLog";
			writer.TaskName = "Account Setup";
			writer.Activate(ws);
			Console.WriteLine("4. change log written to {0}:\n{1}", tsxCore.LogFile, ws.GetValue("ChangeLog"));

			// The file is named to FileExistsAgent through the working set; its answer is read
			// back below as "FileExists".
			ws.AddValue("@filename", "MASTER");
			ws.AddValue("@extension", "GLM");
			new FileExistsAgent().Activate(ws);
			Hashtable input = new Hashtable();
			input["@name"] = "ARCHIVE.JCM";
			input["@dictionary"] = "JCM";
			input["@fileCode"] = 2;
			// Makes ARCHIVE.JCM from the JCM dictionary; its JCM_ARCHIVE_* tables are what the
			// company move of step 6 writes to.
			new EntityService(company).Execute("Sage_Business_CRE_Entity_Commands:CreateFile", input);
			Console.WriteLine("5. entity services: MASTER.GLM exists: {0}; ARCHIVE.JCM made, its table JCM_ARCHIVE_JOB has {1} rows",
				ws.GetValue("FileExists"), new DataAccessor(company).GetDataTable(DataAccessor.RawCommandsGroup, "SELECT * FROM JCM_ARCHIVE_JOB").Rows.Count);

			Journal journal = new Journal();
			MoveService move = new MoveService();
			move.ProgressUpdate += delegate(object sender, ProgressUpdateEventArgs e)
			{
				// The final update, with RunDone set, is not printed.
				if (!e.RunDone) Console.WriteLine("   {0} {1} of {2}", e.CurrentMoveAction, e.ProgressBarCurrentValue, e.ProgressBarMaximumValue);
			};
			string folder = Path.Combine(Path.GetTempPath(), "business-cre-example");
			Directory.CreateDirectory(folder);
			journal.FilePath = Path.Combine(folder, "company-journal.txt");
			Console.WriteLine("6. move of the company's jobs into ARCHIVE.JCM:");
			// Source and destination are the same company; the archive name only changes the
			// tables written to.
			move.Move(new JobMove(company, company, "ARCHIVE"), journal);
			Console.WriteLine("   {0}\n   journal ({1}, {2}):", move.MoveSummary(), journal.FilePath, journal.Status);
			Console.Write(File.ReadAllText(journal.FilePath));

			FileConnectionInfo jobs = JobMove.Jobs(Path.Combine(folder, "jobs.db"), true);
			// jobs.db gets the three sample jobs and archive.db none, with the same two tables in
			// each, since the file move reads and writes Jobs and Costs under the same names.
			FileConnectionInfo archive = JobMove.Jobs(Path.Combine(folder, "archive.db"), false);
			// A new path, so the second move's journal is read from its own file.
			journal.FilePath = Path.Combine(folder, "journal.txt");
			Console.WriteLine("7. move of the closed jobs 03-* between two SQLite files ({0}):", folder);
			bool all = move.Move(new JobMove(jobs, archive, null), journal);
			Console.WriteLine("   all moved: {0}; {1}\n   journal ({2}, {3}):", all, move.MoveSummary(), journal.FilePath, journal.Status);
			Console.Write(File.ReadAllText(journal.FilePath));
			return 0;
		}

		/// <summary>
		/// Prints "done", or unwraps the exception to its innermost cause and prints that message
		/// trimmed, so a refused change does not stop the run.
		/// </summary>
		private static void Try(string what, Action action)
		{
			try
			{
				action();
				Console.WriteLine("   {0}: done", what);
			}
			catch (Exception e)
			{
				while (e.InnerException != null) e = e.InnerException;
				Console.WriteLine("   {0}: refused: {1}", what, e.Message.Trim());
			}
		}
	}
}
