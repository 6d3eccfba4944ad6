/*
 * Runs the archive wizard modally while a timer clicks through it and records each page it shows,
 * then checks the finish page's title, the archive file and the journal. The wizard's XML hides
 * the journal page and names one data type, whose criteria page is JobsPage, loaded from this
 * assembly. When it is left, JobsPage puts the move between two SQLite files in Folder into the
 * working set. A second test shows the journal's non-UI step failing when nothing has given the
 * journal a file.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Windows.Forms;
using BusinessCRE;
using NUnit.Framework;
using Sage.AOF;
using Sage.Business.CRE;
using Sage.Business.CRE.Tests;
using Sage.Configuration;
using Sage.Data.AOF;
using Sage.Data.CRE;
using Sage.Windows.Forms.Controls.WizardComponent;

namespace Sage.Windows.Forms.CRE.Tests
{
	/// <summary>
	/// The archive wizard as a COM client starts it, clicked through by a timer: one data type whose
	/// criteria page (this assembly's) moves the closed jobs 03-* between two SQLite files, and the
	/// journal step without its page.
	/// </summary>
	[TestFixture]
	public class ArchiveWizardTests
	{
		private static readonly string Folder = JobsPage.Folder;
		/// <summary>
		/// Class names of the pages in the order shown; a page that stays up over several ticks is
		/// recorded once.
		/// </summary>
		private readonly ArrayList _pages = new ArrayList();
		private string _finishTitle;

		[Test]
		public void MovesTheJobsThroughThePagesTheXmlNames()
		{
			ConstructionData.Make();
			CurrentConnectionInfo.SetAccountingInfo(new AccountingConnectionInfo(PathRegistrar.ResolveUrl(ConstructionData.Folder)));
			// Starts each run from an empty folder, so the archive and journal files come only
			// from this run.
			if (Directory.Exists(Folder)) Directory.Delete(Folder, true);
			Directory.CreateDirectory(Folder);
			// An existing journal.txt makes the journal take another name, which is asserted as
			// "journal 1.txt" below.
			File.WriteAllText(Path.Combine(Folder, "journal.txt"), "an earlier journal");

			ArchiveWizard wizard = new ArchiveWizard();
			wizard.XML = "<ArchiveWizard><JournalPage Display='false'/><DataTypes><Type Name='Jobs'><Elements><CriteriaElements>"
				+ "<Element ID='Jobs' Assembly='Sage.Windows.Forms.CRE.Tests.dll' Type='Sage.Windows.Forms.CRE.Tests.JobsPage' Title='Jobs'/>"
				+ "</CriteriaElements></Elements></Type></DataTypes></ArchiveWizard>";
			// ShowDialog runs its own message loop, so this timer's Click drives the wizard every
			// 300 ms until the dialog closes.
			Timer timer = new Timer();
			timer.Interval = 300;
			timer.Tick += new EventHandler(Click);
			timer.Start();
			Assert.AreEqual(1, wizard.ShowDialog(IntPtr.Zero));
			timer.Stop();

			// One data type: no Select Data page; no journal page shown.
			Assert.AreEqual(new string[] { "WelcomePageUIElement", "JobsPage", "ReviewPageUIElement", "MovePageUIElement", "FinishPageUIElement" }, _pages.ToArray(typeof(string)));
			// 03-002 is still open and is not moved, so the finish page reports an incomplete move
			// while 03-001 reaches the archive.
			Assert.AreEqual("The move did not complete", _finishTitle);
			DataTable archived = new DataAccessor(new FileConnectionInfo(Path.Combine(Folder, "archive.db"))).GetDataTable(DataAccessor.RawCommandsGroup, "SELECT JOB FROM Jobs");
			Assert.AreEqual(1, archived.Rows.Count);
			Assert.AreEqual("03-001", archived.Rows[0]["JOB"]);
			// The journal takes a free name beside the one given.
			StringAssert.Contains("Job 03-002 was not moved: the job is still open", File.ReadAllText(Path.Combine(Folder, "journal 1.txt")));
		}

		[Test]
		public void WithoutItsPageTheJournalNeedsAFileFromTheClient()
		{
			WorkingSet ws = new WorkingSet();
			ws.AddValue("IJournal", new Journal());
			// With the journal in the working set but no page to set its FilePath, activating the
			// step throws.
			Assert.Throws<ApplicationException>(delegate { new JournalPageNonUIElement(ws).Activate(); });
		}

		/// <summary>
		/// On each tick, every open form that holds a visible page and button frame is handled. The
		/// finish page has its title saved and is finished. Any other page moves on only when Next
		/// is enabled and visible, so a page that holds Next back is simply tried again on a later
		/// tick.
		/// </summary>
		private void Click(object sender, EventArgs e)
		{
			foreach (Form form in new ArrayList(Application.OpenForms))
			{
				UIElementsBase page = Find(form, typeof(UIElementsBase)) as UIElementsBase;
				WizardCommandButtonsFrame buttons = Find(form, typeof(WizardCommandButtonsFrame)) as WizardCommandButtonsFrame;
				if (page == null || buttons == null) continue;
				if (_pages.Count == 0 || (string)_pages[_pages.Count - 1] != page.GetType().Name)
					_pages.Add(page.GetType().Name);
				if (page is FinishPageUIElement)
				{
					_finishTitle = ((IElementTitle)page).Title;
					buttons.FinishButton.PerformClick();
				}
				else if (buttons.NextButton.Enabled && buttons.NextButton.Visible)
				{
					buttons.NextButton.PerformClick();
				}
			}
		}

		/// <summary>
		/// Depth-first search for the first visible control of the type; an invisible match is
		/// passed over, but its children are still searched.
		/// </summary>
		private static Control Find(Control parent, Type type)
		{
			foreach (Control child in parent.Controls)
			{
				if (type.IsInstanceOfType(child) && child.Visible) return child;
				Control found = Find(child, type);
				if (found != null) return found;
			}
			return null;
		}
	}

	/// <summary>
	/// The criteria page: on Next it gives the wizard the move, itself as the review and the
	/// journal's file.
	/// </summary>
	public class JobsPage : UIElementsBase, IReviewPage
	{
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "archive-wizard-tests");
		private IMoveData _move;

		public JobsPage(object workingSet) : base(workingSet) {}

		/// <summary>
		/// Runs on every direction and always returns true, so the page never holds the wizard. It
		/// gives the working set the move from jobs.db to archive.db, itself as the review page,
		/// and the journal path inside Folder.
		/// </summary>
		public override bool OnElementDeactivate(ElementDeactivationDirection direction)
		{
			_move = new JobMove(JobMove.Jobs(Path.Combine(Folder, "jobs.db"), true), JobMove.Jobs(Path.Combine(Folder, "archive.db"), false), null);
			WorkingSetReference().SetValue("IMoveData", _move);
			WorkingSetReference().SetValue("IReviewPage", this);
			((IJournal)WorkingSetReference().GetValue("IJournal")).FilePath = Path.Combine(Folder, "journal.txt");
			return true;
		}

		/// <summary>
		/// Runs the move's command against its source on each call, so the count follows the data
		/// at that moment.
		/// </summary>
		public int NumberOfEntities { get { return new DataAccessor(_move.Source).GetDataTable(DataAccessor.RawCommandsGroup, _move.Command).Rows.Count; } }
		public string DataType { get { return "job"; } }
		public int RecommendedMax { get { return 10; } }
		public string CriteriaDescription { get { return "jobs 03-*"; } }
	}
}
