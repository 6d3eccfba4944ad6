/*
 * Runs MoveService over two temporary SQLite files, moving jobs and their cost rows from a company
 * file into an archive file. JobMove gives the service both connections, the selecting command and
 * an XML description of the tables, their keys, the related cost rows and two agents in this
 * assembly. ClosedJobsOnly decides for each row whether it may move, and JobDescription names the
 * row for the journal. Journal holds the settings the test fills and the status the service sets.
 * SetUp builds both files fresh and TearDown deletes them, so every test starts from the same
 * three jobs and three cost rows.
 */
using System;
using System.Data;
using System.Drawing.Printing;
using System.IO;
using System.Xml;
using NUnit.Framework;
using Sage.AOF;
using Sage.Data.AOF;
using Sage.Data.AOF.Tests;

namespace Sage.Business.CRE.Tests
{
	/// <summary>
	/// A move of the jobs (and their cost codes) of a SQLite file into another.
	/// </summary>
	public class JobMove : IMoveData
	{
		private readonly IConnectionInfo _source;
		private readonly IConnectionInfo _destination;
		private readonly XmlDocument _xml = new XmlDocument();

		public JobMove(IConnectionInfo source, IConnectionInfo destination)
		{
			_source = source;
			_destination = destination;
			// Builds the Codebase and Assembly attributes for this test assembly's folder and file
			// name. They go in as {0} on both agent elements, so the agent types named by Type are
			// looked up in this assembly.
			string agents = string.Format("Codebase='{0}' Assembly='{1}'", Path.GetDirectoryName(GetType().Assembly.Location), Path.GetFileName(GetType().Assembly.Location));
			// Jobs is keyed by JOB and carries Costs as a related table whose command takes @job
			// from the parent row's JOB column, so 03-001 brings its rows 1-040 and 2-810 along.
			// The &apos; entities parse to plain quotes around the token. Costs is also listed as
			// a table of its own, keyed by PJOB and PHASE.
			_xml.LoadXml(string.Format(
				"<MoveData><Database><Tables>"
				+ "<Table ID='Jobs'><Commands><Command Type='DB' CommandGroup='RAW_DB_COMMANDS' CommandName='SELECT JOB, JDESC, STATUS FROM Jobs'/></Commands>"
				+ "<PrimaryKey><Column Name='JOB'/></PrimaryKey>"
				+ "<ValidateAgent {0} Type='Sage.Business.CRE.Tests.ClosedJobsOnly'/><DescriptionAgent {0} Type='Sage.Business.CRE.Tests.JobDescription'/>"
				+ "<RelatedTables><RelatedTable ID='Costs'><Command Type='DB' CommandGroup='RAW_DB_COMMANDS' CommandName='SELECT PJOB, PHASE, AMOUNT FROM Costs WHERE PJOB = &apos;[!String:@job]&apos;'>"
				+ "<Parameter Name='@job' ParentColumn='JOB'/></Command></RelatedTable></RelatedTables></Table>"
				+ "<Table ID='Costs'><Commands><Command Type='DB' CommandGroup='RAW_DB_COMMANDS' CommandName='SELECT PJOB, PHASE, AMOUNT FROM Costs'/></Commands>"
				+ "<PrimaryKey><Column Name='PJOB'/><Column Name='PHASE'/></PrimaryKey></Table>"
				+ "</Tables></Database></MoveData>", agents));
		}

		public IConnectionInfo Source { get { return _source; } }
		public IConnectionInfo Destination { get { return _destination; } }
		public string SourceCommandType { get { return "DB"; } }
		public string DestinationCommandType { get { return "DB"; } }
		/// <summary>
		/// Only jobs starting with 03- are read, so 03-001 and 03-002 take part and 04-001 stays
		/// put whatever its status. ORDER BY JOB makes 03-001 come first, which the cancel test
		/// relies on.
		/// </summary>
		public string Command { get { return "SELECT JOB, JDESC, STATUS FROM Jobs WHERE JOB LIKE '03-%' ORDER BY JOB"; } }
		public string TableID { get { return "Jobs"; } }
		public XmlDocument DatabaseInformation { get { return _xml; } }
	}

	/// <summary>
	/// Only closed jobs may be moved.
	/// </summary>
	public class ClosedJobsOnly : Agent
	{
		/// <summary>
		/// Marks the current row valid only when STATUS is exactly "Closed". The failure message is
		/// what the journal prints after "was not moved:", and it is empty for a valid row.
		/// </summary>
		protected override void OnActivate()
		{
			DataRow job = (DataRow)workingSet.GetValue(TableConstants.RowDataRow);
			bool closed = (string)job["STATUS"] == "Closed";
			workingSet.SetValue(TableConstants.RowRowIsValid, closed);
			workingSet.SetValue(TableConstants.RowFailureMessage, closed ? "" : "the job is still open");
		}
	}

	public class JobDescription : Agent
	{
		/// <summary>
		/// Gives the text the journal uses for a row, e.g. "Job 03-002" in "Job 03-002 was not
		/// moved: the job is still open".
		/// </summary>
		protected override void OnActivate()
		{
			DataRow job = (DataRow)workingSet.GetValue(TableConstants.RowDataRow);
			workingSet.SetValue("Description", "Job " + job["JOB"]);
		}
	}

	/// <summary>
	/// The tests expect the service to set Status and to write a file at FilePath. That file's
	/// first two lines are Title and "DataType: CriteriaDescription".
	/// </summary>
	public class Journal : IJournal
	{
		private PrinterSettings _settings;
		private string _filePath, _dataType, _title, _criteria;
		private JournalStatus _status;
		public PrinterSettings Settings { get { return _settings; } set { _settings = value; } }
		public string FilePath { get { return _filePath; } set { _filePath = value; } }
		public string DataType { get { return _dataType; } set { _dataType = value; } }
		public string Title { get { return _title; } set { _title = value; } }
		public string CriteriaDescription { get { return _criteria; } set { _criteria = value; } }
		public JournalStatus Status { get { return _status; } set { _status = value; } }
	}

	[TestFixture]
	public class MoveTests
	{
		private FileConnectionInfo _company;
		private FileConnectionInfo _archive;

		[SetUp]
		public void Files()
		{
			// Make runs every argument, so "SELECT 1" fills a slot without changing anything. The
			// archive gets both tables and no rows.
			_company = Make("SELECT 1", "INSERT INTO Jobs VALUES ('03-001', 'NW Food Warehouse', 'Closed'), ('03-002', 'Harbour Bridge', 'Open'), ('04-001', 'Depot', 'Closed')",
				"INSERT INTO Costs VALUES ('03-001', '1-040', 120.5), ('03-001', '2-810', 80), ('03-002', '1-040', 10)");
			_archive = Make("SELECT 1", "SELECT 1", "SELECT 1");
		}

		[TearDown]
		public void Remove()
		{
			File.Delete(_company.File);
			File.Delete(_archive.File);
		}

		private static FileConnectionInfo Make(params string[] rows)
		{
			// A new GUID in each name keeps the files of separate runs apart. Every file gets both
			// tables with the same shape, so rows can move between them.
			FileConnectionInfo connection = new FileConnectionInfo(Path.Combine(Path.GetTempPath(), "move-" + Guid.NewGuid().ToString("N") + ".db"));
			DataAccessor accessor = new DataAccessor(connection);
			accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "CREATE TABLE Jobs (JOB TEXT PRIMARY KEY, JDESC TEXT, STATUS TEXT)");
			accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "CREATE TABLE Costs (PJOB TEXT, PHASE TEXT, AMOUNT REAL, PRIMARY KEY (PJOB, PHASE))");
			foreach (string sql in rows)
			{
				accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, sql);
			}
			return connection;
		}

		/// <summary>
		/// Flattens a query result to text for comparison: a row's values are joined by spaces and
		/// rows by "; ", e.g. "03-001 1-040 120.5; 03-001 2-810 80". No rows gives "".
		/// Convert.ToString formats numbers in the current culture.
		/// </summary>
		private static string Rows(FileConnectionInfo connection, string sql)
		{
			string rows = "";
			foreach (DataRow row in new DataAccessor(connection).GetDataTable(DataAccessor.RawCommandsGroup, sql).Rows)
			{
				rows += (rows.Length > 0 ? "; " : "") + string.Join(" ", Array.ConvertAll(row.ItemArray, Convert.ToString));
			}
			return rows;
		}

		[Test]
		public void MoveMovesValidRecordsWithTheirRelatedRecordsAndJournalsTheRest()
		{
			Journal journal = new Journal();
			journal.Title = "Job archive";
			journal.DataType = "job";
			journal.CriteriaDescription = "jobs 03-*";
			journal.FilePath = Path.Combine(Path.GetTempPath(), "move-journal-" + Guid.NewGuid().ToString("N") + ".txt");
			MoveService service = new MoveService();
			string progress = "";
			service.ProgressUpdate += delegate(object sender, ProgressUpdateEventArgs e)
			{
				// Logs each event as its action and bar values, or "done" for the last one. The
				// bar runs to 2 because two jobs match 03-.
				progress += e.RunDone ? "done" : string.Format("{0} {1}/{2}, ", e.CurrentMoveAction, e.ProgressBarCurrentValue, e.ProgressBarMaximumValue);
			};

			bool all = service.Move(new JobMove(_company, _archive), journal);

			// False because 03-002 is open, so it was journalled instead of moved.
			Assert.IsFalse(all);
			Assert.AreEqual("03-001 NW Food Warehouse Closed", Rows(_archive, "SELECT * FROM Jobs"));
			Assert.AreEqual("03-001 1-040 120.5; 03-001 2-810 80", Rows(_archive, "SELECT * FROM Costs ORDER BY PHASE"));
			// 03-001 and its costs left the company file. 03-002 failed validation, and 04-001 was
			// never selected.
			Assert.AreEqual("03-002; 04-001", Rows(_company, "SELECT JOB FROM Jobs ORDER BY JOB"));
			Assert.AreEqual("03-002 1-040 10", Rows(_company, "SELECT * FROM Costs"));
			Assert.AreEqual("Reading 0/0, Moving 1/2, Moving 2/2, Cleanup 2/2, done", progress);
			Assert.AreEqual("Moved 1 of 2 jobs. 1 could not be moved; the journal lists why.", service.MoveSummary());
			Assert.AreEqual(JournalStatus.SuccessfullySaved, journal.Status);
			string[] lines = File.ReadAllLines(journal.FilePath);
			File.Delete(journal.FilePath);
			Assert.AreEqual(new string[] { "Job archive", "job: jobs 03-*" }, new string[] { lines[0], lines[1] });
			Assert.AreEqual("Job 03-002 was not moved: the job is still open", lines[lines.Length - 1]);
		}

		[Test]
		public void AFailedWriteIsJournalledAsThatRecordsFailure()
		{
			// With no Jobs table in the archive, the write of 03-001 fails. The test expects that
			// failure to be journalled with the SQLite message, and 03-001 to stay in the company
			// file.
			new DataAccessor(_archive).ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "DROP TABLE Jobs");
			Journal journal = new Journal();
			journal.Title = "Job archive";
			journal.DataType = "job";
			journal.FilePath = Path.Combine(Path.GetTempPath(), "move-journal-" + Guid.NewGuid().ToString("N") + ".txt");
			MoveService service = new MoveService();

			Assert.IsFalse(service.Move(new JobMove(_company, _archive), journal));
			Assert.AreEqual(JournalStatus.SuccessfullySaved, journal.Status);
			string journalText = File.ReadAllText(journal.FilePath);
			File.Delete(journal.FilePath);
			StringAssert.Contains("Job 03-001 was not moved: SQLite error", journalText);
			StringAssert.Contains("no such table: Jobs", journalText);
			Assert.AreEqual("03-001; 03-002; 04-001", Rows(_company, "SELECT JOB FROM Jobs ORDER BY JOB"));
		}

		/// <summary>
		/// A ThreadManager that starts no thread; it only gives the service something to cancel.
		/// </summary>
		private class Mover : Sage.Threading.ThreadManager
		{
			public Mover() : base(null) {}

			protected override void CreateThread(object argument) {}
		}

		[Test]
		public void CancelStopsTheMoveBetweenTwoRecords()
		{
			Journal journal = new Journal();
			journal.DataType = "job";
			MoveService service = new MoveService();
			Mover thread = new Mover();
			service.SetCancelableThread(thread);
			service.ProgressUpdate += delegate(object sender, ProgressUpdateEventArgs e)
			{
				// Cancelling at the first Moving event still lets 03-001 finish, as the archive
				// check shows; 03-002 is then never started.
				if (e.CurrentMoveAction == MoveAction.Moving)
					thread.Cancel();
			};

			Assert.IsFalse(service.Move(new JobMove(_company, _archive), journal));
			Assert.AreEqual("03-001 NW Food Warehouse Closed", Rows(_archive, "SELECT * FROM Jobs"));
			Assert.AreEqual("Moved 1 of 2 jobs. The move was cancelled.", service.MoveSummary());
		}
	}
}
