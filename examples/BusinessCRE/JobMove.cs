/*
 * Describes moves of jobs and their cost codes for the move service. The constructor builds the
 * XML of table commands, keys and agents, and the properties name both connections and the select
 * that picks the jobs 03-*. With an archive name the move runs on the company, from the master
 * tables into the JCM_<archive> tables. With a null archive it runs between two SQLite files,
 * using Jobs and Costs on both sides. ClosedJobsOnly and JobDescription are the agents the XML
 * points to, FileConnectionInfo reaches a SQLite file, and Journal holds the journal's settings.
 */
using System;
using System.Data;
using System.Drawing.Printing;
using System.IO;
using System.Xml;
using Sage.AOF;
using Sage.Business.CRE;
using Sage.Data.AOF;

namespace BusinessCRE
{
	/// <summary>
	/// The move of the closed jobs 03-* and their cost codes: on the company from JCM_MASTER_* into
	/// JCM_&lt;archive&gt;_*, or between two SQLite files (archive null) from Jobs/Costs into the same
	/// tables. The agents are this program's.
	/// </summary>
	public class JobMove : IMoveData
	{
		private readonly IConnectionInfo _source;
		private readonly IConnectionInfo _destination;
		private readonly string _jobs;
		private readonly XmlDocument _xml = new XmlDocument();

		public JobMove(IConnectionInfo source, IConnectionInfo destination, string archive)
		{
			_source = source;
			_destination = destination;
			// The source jobs table, kept because Command selects from it too: "Jobs" for the
			// SQLite files, JCM_MASTER_JOB on the company.
			_jobs = archive == null ? "Jobs" : "JCM_MASTER_JOB";
			// Fills {0} of the XML: the agents' Codebase and Assembly attributes give this
			// assembly's folder and file name, where ClosedJobsOnly and JobDescription are
			// defined.
			string agents = string.Format("Codebase='{0}' Assembly='{1}'", Path.GetDirectoryName(GetType().Assembly.Location), Path.GetFileName(GetType().Assembly.Location));
			string costs = archive == null ? "Costs" : "JCM_MASTER_COST_CODE";
			// STATUS is read only from the SQLite Jobs table; without that column ClosedJobsOnly
			// lets every selected job through.
			string columns = archive == null ? "JOB, JDESC, STATUS" : "JOB, JDESC";
			// The placeholders are {0} agents, {1} columns, {2} source jobs, {3} destination jobs,
			// {4} source costs and {5} destination costs; with archive "ARCHIVE", job rows go from
			// JCM_MASTER_JOB to JCM_ARCHIVE_JOB. Each job's costs are read as a related table,
			// with @job taken from the parent row's JOB column.
			_xml.LoadXml(string.Format(
				"<MoveData><Database><Tables>"
				+ "<Table ID='Jobs'><Commands><Command Type='Read' CommandGroup='RAW_DB_COMMANDS' CommandName='SELECT {1} FROM {2}'/>"
				+ "<Command Type='Write' CommandGroup='RAW_DB_COMMANDS' CommandName='SELECT {1} FROM {3}'/></Commands>"
				+ "<PrimaryKey><Column Name='JOB'/></PrimaryKey><ValidateAgent {0} Type='BusinessCRE.ClosedJobsOnly'/><DescriptionAgent {0} Type='BusinessCRE.JobDescription'/>"
				+ "<RelatedTables><RelatedTable ID='Costs'><Command Type='Read' CommandGroup='RAW_DB_COMMANDS' CommandName='SELECT PJOB, PHASE FROM {4} WHERE PJOB = &apos;[!String:@job]&apos;'>"
				+ "<Parameter Name='@job' ParentColumn='JOB'/></Command></RelatedTable></RelatedTables></Table>"
				+ "<Table ID='Costs'><Commands><Command Type='Read' CommandGroup='RAW_DB_COMMANDS' CommandName='SELECT PJOB, PHASE FROM {4}'/>"
				+ "<Command Type='Write' CommandGroup='RAW_DB_COMMANDS' CommandName='SELECT PJOB, PHASE FROM {5}'/></Commands>"
				+ "<PrimaryKey><Column Name='PJOB'/><Column Name='PHASE'/></PrimaryKey></Table>"
				+ "</Tables></Database></MoveData>",
				agents, columns, _jobs, archive == null ? "Jobs" : "JCM_" + archive + "_JOB", costs, archive == null ? "Costs" : "JCM_" + archive + "_COST_CODE"));
		}

		public IConnectionInfo Source { get { return _source; } }
		public IConnectionInfo Destination { get { return _destination; } }
		public string SourceCommandType { get { return "Read"; } }
		public string DestinationCommandType { get { return "Write"; } }
		/// <summary>
		/// On the file made by Jobs(file, true) this picks 03-001 and 03-002 but not 04-001;
		/// ClosedJobsOnly then marks 03-002, which is Open, invalid.
		/// </summary>
		public string Command { get { return "SELECT * FROM " + _jobs + " WHERE JOB LIKE '03-%' ORDER BY JOB"; } }
		public string TableID { get { return "Jobs"; } }
		public XmlDocument DatabaseInformation { get { return _xml; } }

		/// <summary>
		/// A SQLite file with the tables Jobs and Costs, empty or with three jobs and their costs.
		/// </summary>
		public static FileConnectionInfo Jobs(string file, bool rows)
		{
			// Starts each file anew, so the CREATE TABLE lines below never meet tables left from
			// an earlier run.
			File.Delete(file);
			FileConnectionInfo connection = new FileConnectionInfo(file);
			DataAccessor accessor = new DataAccessor(connection);
			accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "CREATE TABLE Jobs (JOB TEXT PRIMARY KEY, JDESC TEXT, STATUS TEXT)");
			accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "CREATE TABLE Costs (PJOB TEXT, PHASE TEXT, PRIMARY KEY (PJOB, PHASE))");
			if (rows)
			{
				accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "INSERT INTO Jobs VALUES ('03-001', 'NW Food Warehouse', 'Closed'), ('03-002', 'Harbour Office', 'Open'), ('04-001', 'Depot', 'Closed')");
				accessor.ExecuteNonQueryCommand(DataAccessor.RawCommandsGroup, "INSERT INTO Costs VALUES ('03-001', '1-040'), ('03-001', '2-810'), ('03-002', '1-040')");
			}
			return connection;
		}
	}

	/// <summary>
	/// Only closed jobs may be moved (jobs without a status are).
	/// </summary>
	public class ClosedJobsOnly : Agent
	{
		protected override void OnActivate()
		{
			DataRow job = (DataRow)workingSet.GetValue(TableConstants.RowDataRow);
			// A row of a table with no STATUS column counts as closed; otherwise only the exact
			// text "Closed" does.
			bool closed = !job.Table.Columns.Contains("STATUS") || (string)job["STATUS"] == "Closed";
			workingSet.SetValue(TableConstants.RowRowIsValid, closed);
			workingSet.SetValue(TableConstants.RowFailureMessage, "the job is still open");
		}
	}

	public class JobDescription : Agent
	{
		protected override void OnActivate()
		{
			// Builds the description from the row's JOB, e.g. "Job 03-001".
			workingSet.SetValue("Description", "Job " + ((DataRow)workingSet.GetValue(TableConstants.RowDataRow))["JOB"]);
		}
	}

	public class FileConnectionInfo : ConnectionInfo
	{
		private readonly string _file;

		public FileConnectionInfo(string file) : base("Pervasive") { _file = file; }

		/// <summary>
		/// The file path goes straight into the connection string, and CreateType makes a new
		/// instance on the same file.
		/// </summary>
		protected override string GetConnectionString() { return "Data Source=" + _file; }
		protected override IConnectionInfo CreateType() { return new FileConnectionInfo(_file); }
	}

	public class Journal : IJournal
	{
		private PrinterSettings _settings;
		private string _filePath = "";
		private string _dataType = "job";
		private string _title = "Job archive";
		private string _criteria = "closed jobs 03-*";
		private JournalStatus _status;
		public PrinterSettings Settings { get { return _settings; } set { _settings = value; } }
		public string FilePath { get { return _filePath; } set { _filePath = value; } }
		public string DataType { get { return _dataType; } set { _dataType = value; } }
		public string Title { get { return _title; } set { _title = value; } }
		public string CriteriaDescription { get { return _criteria; } set { _criteria = value; } }
		public JournalStatus Status { get { return _status; } set { _status = value; } }
	}
}
