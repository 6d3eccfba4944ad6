using System;
using System.IO;
using System.Windows.Forms;
using BusinessCRE;
using Sage.AOF;
using Sage.Business.CRE;
using Sage.Data.AOF;
using Sage.Windows.Forms;
using Sage.Windows.Forms.CRE;

namespace ArchiveWizardExample
{
	/// <summary>
	/// The criteria page the wizard XML names for a data type: it says what is moved and, on Next,
	/// gives the wizard the move (IMoveData), itself as the review (IReviewPage) and the journal's
	/// default file.
	/// </summary>
	public abstract class JobsPage : UIElementsBase, IReviewPage
	{
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "archive-wizard-example");
		private IMoveData _move;

		protected JobsPage(object workingSet) : base(workingSet)
		{
			Label label = new Label();
			label.Dock = DockStyle.Fill;
			label.Text = "Closed jobs whose number starts with 03- are moved with their cost codes. " + Where;
			Controls.Add(label);
		}

		protected abstract string Where { get; }

		protected abstract IMoveData MakeMove();

		public override bool OnElementDeactivate(ElementDeactivationDirection direction)
		{
			if (direction == ElementDeactivationDirection.Next)
			{
				_move = MakeMove();
				WorkingSet ws = WorkingSetReference();
				ws.SetValue("IMoveData", _move);
				ws.SetValue("IReviewPage", this);
				IJournal journal = (IJournal)ws.GetValue("IJournal");
				journal.CriteriaDescription = CriteriaDescription;
				if (journal.FilePath.Length == 0)
					journal.FilePath = Path.Combine(Folder, "journal.txt");
			}
			return true;
		}

		public int NumberOfEntities
		{
			get { return new DataAccessor(_move.Source).GetDataTable(DataAccessor.RawCommandsGroup, _move.Command).Rows.Count; }
		}

		public string DataType { get { return "job"; } }

		public int RecommendedMax { get { return 1; } }

		public string CriteriaDescription { get { return "jobs 03-*"; } }
	}

	/// <summary>
	/// Jobs of the company (the data engine), into its file ARCHIVE.JCM.
	/// </summary>
	public class CompanyJobsPage : JobsPage
	{
		public CompanyJobsPage(object workingSet) : base(workingSet) {}

		protected override string Where { get { return "They go from MASTER.JCM to ARCHIVE.JCM of the company."; } }

		protected override IMoveData MakeMove()
		{
			IConnectionInfo company = (IConnectionInfo)WorkingSetReference().GetValue("CurrentConnection");
			return new JobMove(company, company, "ARCHIVE");
		}
	}

	/// <summary>
	/// Jobs of the SQLite file jobs.db (made anew with three jobs), into archive.db.
	/// </summary>
	public class FileJobsPage : JobsPage
	{
		public FileJobsPage(object workingSet) : base(workingSet) {}

		protected override string Where { get { return "They go from " + Path.Combine(Folder, "jobs.db") + " to archive.db."; } }

		protected override IMoveData MakeMove()
		{
			return new JobMove(JobMove.Jobs(Path.Combine(Folder, "jobs.db"), true), JobMove.Jobs(Path.Combine(Folder, "archive.db"), false), null);
		}
	}
}
