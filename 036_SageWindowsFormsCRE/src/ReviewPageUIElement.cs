using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Threading;
using System.Timers;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;

using tsBusiness = Sage.Business.CRE;
using Sage.Diagnostics;
using Sage.Data;
using Sage.Threading;

namespace Sage.Windows.Forms.CRE
{
	#region	ReviewPageUIElement Class
	/// <summary>
	/// Wizard page that counts the entities meeting the criteria and summarizes the move.
	/// </summary>
	public class ReviewPageUIElement : UIElementsBase
	{
		#region Private Members

		private Label warningLbl;
		private Label entitiesLbl;
		private Panel warningPnl;
		private PictureBox entitiesPictureBox;
		private PictureBox warningPictureBox;
		private Panel criteriaSummaryPnl;
		private Panel instructionsPnl;
		private Label instructionsLbl;
		private Panel entitiesPnl;
		private TextBox criteriaSummaryTxt;
		private Panel spacerPnl;
		private Panel waitProgressPnl;
		private Sage.Windows.Forms.Shared.WaitProgressControl waitProgressControl;
		private Panel reviewPagePnl;
		private Panel journalInfoPnl;
		private Label journalInfoLbl;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		// Our resource manager for localization
		private System.Resources.ResourceManager _resourceManager = null;
		// Keep track of how many entities meet the criteria
		private int _numberOfEntities = 0;
		// The thread we use to get the number of entities
		private CountThread _thread = null;
		// The timer we use to see when the thread is done
		private System.Timers.Timer _timer = null;

		#endregion Private Members

		#region Public Events

		/// <summary>
		/// Event handler for disabling the next button.
		/// </summary>
		public event EventHandler DisableNext;

		/// <summary>
		/// Event handler for enabling the next button.
		/// </summary>
		public event EventHandler EnableNext;

		/// <summary>
		/// Event handler for disabling the back button.
		/// </summary>
		public event EventHandler DisableBack;

		/// <summary>
		/// Event handler for enabling the back button.
		/// </summary>
		public event EventHandler EnableBack;

		/// <summary>
		/// Event handler for changing the text of the next button.
		/// </summary>
		public event ChangeTextEventHandler ChangeNextButtonText;

		#endregion Public Events

		#region Constructors and Destructors
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="workingSet"></param>
		public ReviewPageUIElement(object workingSet) : base(workingSet)
		{
			//
			// Required for Windows Forms Designer support
			//
			InitializeComponent();

			// Get the resource manager
			_resourceManager = new System.Resources.ResourceManager("Sage.Windows.Forms.CRE.StringTable", Assembly.GetExecutingAssembly());
			
			// Set the description
			Description = _resourceManager.GetString("REVIEW_SUBTITLE");
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#endregion Constructors and Destructors

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ReviewPageUIElement));
			this.entitiesLbl = new System.Windows.Forms.Label();
			this.warningLbl = new System.Windows.Forms.Label();
			this.warningPnl = new System.Windows.Forms.Panel();
			this.warningPictureBox = new System.Windows.Forms.PictureBox();
			this.entitiesPnl = new System.Windows.Forms.Panel();
			this.entitiesPictureBox = new System.Windows.Forms.PictureBox();
			this.criteriaSummaryPnl = new System.Windows.Forms.Panel();
			this.criteriaSummaryTxt = new System.Windows.Forms.TextBox();
			this.instructionsPnl = new System.Windows.Forms.Panel();
			this.instructionsLbl = new System.Windows.Forms.Label();
			this.spacerPnl = new System.Windows.Forms.Panel();
			this.waitProgressPnl = new System.Windows.Forms.Panel();
			this.waitProgressControl = new Sage.Windows.Forms.Shared.WaitProgressControl();
			this.reviewPagePnl = new System.Windows.Forms.Panel();
			this.journalInfoPnl = new System.Windows.Forms.Panel();
			this.journalInfoLbl = new System.Windows.Forms.Label();
			this.warningPnl.SuspendLayout();
			this.entitiesPnl.SuspendLayout();
			this.criteriaSummaryPnl.SuspendLayout();
			this.instructionsPnl.SuspendLayout();
			this.waitProgressPnl.SuspendLayout();
			this.reviewPagePnl.SuspendLayout();
			this.journalInfoPnl.SuspendLayout();
			this.SuspendLayout();
			// 
			// entitiesLbl
			// 
			this.entitiesLbl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.entitiesLbl.Location = new System.Drawing.Point(36, 0);
			this.entitiesLbl.Name = "entitiesLbl";
			this.entitiesLbl.Size = new System.Drawing.Size(658, 46);
			this.entitiesLbl.TabIndex = 0;
			this.entitiesLbl.Text = "{0} {1}  meet the criteria and will be moved.";
			this.entitiesLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// warningLbl
			// 
			this.warningLbl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.warningLbl.Location = new System.Drawing.Point(36, 0);
			this.warningLbl.Name = "warningLbl";
			this.warningLbl.Size = new System.Drawing.Size(656, 44);
			this.warningLbl.TabIndex = 1;
			this.warningLbl.Text = "Moving more than {0} {1} may take a long time. To reduce the number of {1}, click" +
				" [Back] and change the criteria.";
			this.warningLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// warningPnl
			// 
			this.warningPnl.BackColor = System.Drawing.SystemColors.Info;
			this.warningPnl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.warningPnl.Controls.Add(this.warningLbl);
			this.warningPnl.Controls.Add(this.warningPictureBox);
			this.warningPnl.Dock = System.Windows.Forms.DockStyle.Top;
			this.warningPnl.ForeColor = System.Drawing.SystemColors.ControlText;
			this.warningPnl.Location = new System.Drawing.Point(0, 46);
			this.warningPnl.Name = "warningPnl";
			this.warningPnl.Size = new System.Drawing.Size(694, 46);
			this.warningPnl.TabIndex = 3;
			// 
			// warningPictureBox
			// 
			this.warningPictureBox.Dock = System.Windows.Forms.DockStyle.Left;
			this.warningPictureBox.Image = ((System.Drawing.Image)(resources.GetObject("warningPictureBox.Image")));
			this.warningPictureBox.Location = new System.Drawing.Point(0, 0);
			this.warningPictureBox.Name = "warningPictureBox";
			this.warningPictureBox.Size = new System.Drawing.Size(36, 44);
			this.warningPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.warningPictureBox.TabIndex = 4;
			this.warningPictureBox.TabStop = false;
			// 
			// entitiesPnl
			// 
			this.entitiesPnl.Controls.Add(this.entitiesLbl);
			this.entitiesPnl.Controls.Add(this.entitiesPictureBox);
			this.entitiesPnl.Dock = System.Windows.Forms.DockStyle.Top;
			this.entitiesPnl.Location = new System.Drawing.Point(0, 0);
			this.entitiesPnl.Name = "entitiesPnl";
			this.entitiesPnl.Size = new System.Drawing.Size(694, 46);
			this.entitiesPnl.TabIndex = 4;
			// 
			// entitiesPictureBox
			// 
			this.entitiesPictureBox.Dock = System.Windows.Forms.DockStyle.Left;
			this.entitiesPictureBox.Image = ((System.Drawing.Image)(resources.GetObject("entitiesPictureBox.Image")));
			this.entitiesPictureBox.Location = new System.Drawing.Point(0, 0);
			this.entitiesPictureBox.Name = "entitiesPictureBox";
			this.entitiesPictureBox.Size = new System.Drawing.Size(36, 46);
			this.entitiesPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.entitiesPictureBox.TabIndex = 5;
			this.entitiesPictureBox.TabStop = false;
			this.entitiesPictureBox.Visible = false;
			// 
			// criteriaSummaryPnl
			// 
			this.criteriaSummaryPnl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.criteriaSummaryPnl.Controls.Add(this.criteriaSummaryTxt);
			this.criteriaSummaryPnl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.criteriaSummaryPnl.Location = new System.Drawing.Point(0, 98);
			this.criteriaSummaryPnl.Name = "criteriaSummaryPnl";
			this.criteriaSummaryPnl.Size = new System.Drawing.Size(694, 227);
			this.criteriaSummaryPnl.TabIndex = 5;
			// 
			// criteriaSummaryTxt
			// 
			this.criteriaSummaryTxt.BackColor = System.Drawing.SystemColors.Window;
			this.criteriaSummaryTxt.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.criteriaSummaryTxt.Cursor = System.Windows.Forms.Cursors.Default;
			this.criteriaSummaryTxt.Dock = System.Windows.Forms.DockStyle.Fill;
			this.criteriaSummaryTxt.Location = new System.Drawing.Point(0, 0);
			this.criteriaSummaryTxt.Multiline = true;
			this.criteriaSummaryTxt.Name = "criteriaSummaryTxt";
			this.criteriaSummaryTxt.ReadOnly = true;
			this.criteriaSummaryTxt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.criteriaSummaryTxt.Size = new System.Drawing.Size(692, 225);
			this.criteriaSummaryTxt.TabIndex = 6;
			this.criteriaSummaryTxt.TabStop = false;
			this.criteriaSummaryTxt.Text = "";
			// 
			// instructionsPnl
			// 
			this.instructionsPnl.Controls.Add(this.instructionsLbl);
			this.instructionsPnl.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.instructionsPnl.DockPadding.Top = 3;
			this.instructionsPnl.Location = new System.Drawing.Point(0, 385);
			this.instructionsPnl.Name = "instructionsPnl";
			this.instructionsPnl.Size = new System.Drawing.Size(694, 29);
			this.instructionsPnl.TabIndex = 7;
			// 
			// instructionsLbl
			// 
			this.instructionsLbl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.instructionsLbl.Location = new System.Drawing.Point(0, 3);
			this.instructionsLbl.Name = "instructionsLbl";
			this.instructionsLbl.Size = new System.Drawing.Size(694, 26);
			this.instructionsLbl.TabIndex = 8;
			this.instructionsLbl.Text = "Click [Start] to move the selected data.";
			// 
			// spacerPnl
			// 
			this.spacerPnl.Dock = System.Windows.Forms.DockStyle.Top;
			this.spacerPnl.Location = new System.Drawing.Point(0, 92);
			this.spacerPnl.Name = "spacerPnl";
			this.spacerPnl.Size = new System.Drawing.Size(694, 6);
			this.spacerPnl.TabIndex = 8;
			this.spacerPnl.Visible = false;
			// 
			// waitProgressPnl
			// 
			this.waitProgressPnl.Controls.Add(this.waitProgressControl);
			this.waitProgressPnl.Dock = System.Windows.Forms.DockStyle.Top;
			this.waitProgressPnl.Location = new System.Drawing.Point(0, 0);
			this.waitProgressPnl.Name = "waitProgressPnl";
			this.waitProgressPnl.Size = new System.Drawing.Size(696, 40);
			this.waitProgressPnl.TabIndex = 9;
			// 
			// waitProgressControl
			// 
			this.waitProgressControl.ControlText = new string[0];
			this.waitProgressControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.waitProgressControl.Location = new System.Drawing.Point(0, 0);
			this.waitProgressControl.Name = "waitProgressControl";
			this.waitProgressControl.Size = new System.Drawing.Size(696, 40);
			this.waitProgressControl.TabIndex = 0;
			// 
			// reviewPagePnl
			// 
			this.reviewPagePnl.Controls.Add(this.criteriaSummaryPnl);
			this.reviewPagePnl.Controls.Add(this.journalInfoPnl);
			this.reviewPagePnl.Controls.Add(this.instructionsPnl);
			this.reviewPagePnl.Controls.Add(this.spacerPnl);
			this.reviewPagePnl.Controls.Add(this.warningPnl);
			this.reviewPagePnl.Controls.Add(this.entitiesPnl);
			this.reviewPagePnl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.reviewPagePnl.Location = new System.Drawing.Point(0, 0);
			this.reviewPagePnl.Name = "reviewPagePnl";
			this.reviewPagePnl.Size = new System.Drawing.Size(694, 414);
			this.reviewPagePnl.TabIndex = 9;
			// 
			// journalInfoPnl
			// 
			this.journalInfoPnl.Controls.Add(this.journalInfoLbl);
			this.journalInfoPnl.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.journalInfoPnl.DockPadding.Top = 6;
			this.journalInfoPnl.Location = new System.Drawing.Point(0, 325);
			this.journalInfoPnl.Name = "journalInfoPnl";
			this.journalInfoPnl.Size = new System.Drawing.Size(694, 60);
			this.journalInfoPnl.TabIndex = 9;
			// 
			// journalInfoLbl
			// 
			this.journalInfoLbl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.journalInfoLbl.Location = new System.Drawing.Point(0, 6);
			this.journalInfoLbl.Name = "journalInfoLbl";
			this.journalInfoLbl.Size = new System.Drawing.Size(694, 54);
			this.journalInfoLbl.TabIndex = 0;
			this.journalInfoLbl.Text = "";
			// 
			// ReviewPageUIElement
			// 
			this.Controls.Add(this.reviewPagePnl);
			this.Controls.Add(this.waitProgressPnl);
			this.Name = "ReviewPageUIElement";
			this.Size = new System.Drawing.Size(696, 456);
			this.warningPnl.ResumeLayout(false);
			this.entitiesPnl.ResumeLayout(false);
			this.criteriaSummaryPnl.ResumeLayout(false);
			this.instructionsPnl.ResumeLayout(false);
			this.waitProgressPnl.ResumeLayout(false);
			this.reviewPagePnl.ResumeLayout(false);
			this.journalInfoPnl.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Protected Methods

		/// <summary>
		/// Called when the page is activated.
		/// </summary>
		/// <returns></returns>
		public override bool OnElementActivate()
		{
			// Hold off painting changes until we finalize the panel layout
			this.SuspendLayout();

			// Setup the text for the next button 
			if(this.ChangeNextButtonText != null)
			{
				// On this page Next acts as Start. OnElementDeactivate sets the text back to NEXT
				// when the page is left in either direction.
				string nextText = _resourceManager.GetString("START").ToString();
				this.ChangeNextButtonText( this, new ChangeTextEventArgs(nextText));
			}

			// The summary stays hidden until the count is known, so no stale figures from an
			// earlier activation show under the spinner.
			this.reviewPagePnl.Visible = false;

			// Show the wait spinner, and give it some text
			this.waitProgressPnl.Visible = true;
			IReviewPage reviewPage = this.WorkingSetReference().GetValue("IReviewPage") as IReviewPage;
			// The spinner text always uses the plural form because the count is not yet known.
			this.waitProgressControl.ControlText = new string[]{ String.Format(_resourceManager.GetString("LOOKING"), 
				tsBusiness.FormattingService.ModifyString(reviewPage.DataType, tsBusiness.FormattingService.Modifier.PLURALIZE))};
			this.waitProgressControl.Start();
	
			// Disable navigation while we count
			this.ResumeLayout();
			// Back and Next stay disabled while counting. InitializeReviewPanel is the only place
			// that enables them again.
			if(this.DisableNext != null)
			{
				this.DisableNext(this, new EventArgs());
			}
			if(this.DisableBack != null)
			{
				this.DisableBack(this, new EventArgs());
			}

			// If we have a thread running, kill it.
			if(this._thread != null)
			{
				// Reactivation replaces any earlier counting thread before starting a new one, so
				// the timer polls only the current thread.
				this._thread.Dispose();
				this._thread = null;
			}
			// Activate our counting thread
			this._thread = new CountThread(this);
			this._thread.Invoke();

			// Dump the old timer if it was left over
			if(this._timer != null)
			{
				this._timer.Dispose();
				this._timer = null;
			}
			// A timer left over from an activation whose count never finished is dropped here, so
			// only one poll loop ever calls InitializeReviewPage.
			this._timer = new System.Timers.Timer(250);
			this._timer.Elapsed += new ElapsedEventHandler(this.OnTimeElapsed);
			// The timer's Elapsed handler runs on the UI thread through this control, so
			// OnTimeElapsed can touch controls directly and read the count that GetCount wrote on
			// the worker thread.
			this._timer.SynchronizingObject = this;
			this._timer.Enabled = true;

			return base.OnElementActivate();
		}

		/// <summary>
		/// Override this so we can do the next button.
		/// </summary>
		/// <param name="eDirection"></param>
		/// <returns></returns>
		public override bool OnElementDeactivate(ElementDeactivationDirection eDirection)
		{
			if(this.ChangeNextButtonText != null)
			{
				string nextText = _resourceManager.GetString("NEXT").ToString();
				this.ChangeNextButtonText( this, new ChangeTextEventArgs(nextText));
			}		
			
			return base.OnElementDeactivate (eDirection);
		}

		#endregion Protected Methods

		#region Public Methods

		/// <summary>
		/// This is the delegate the thread executes.
		/// </summary>
		public void GetCount()
		{
			VerboseTrace.WriteLine(this, "Invoked;  acquiring lock on typeof(ReviewPageUIElement)");

			try
			{
				// Only allow one thread to get this count at a time
				lock (typeof(ReviewPageUIElement))
				{
					VerboseTrace.WriteLine(this, "Lock typeof(ReviewPageUIElement) acquired");

					// Get a reference to the review page workingset object
					PerfTimer timer = new PerfTimer(PerfTimer.OutputType.Trace);
					timer.Start();
					IReviewPage reviewPage = this.WorkingSetReference().GetValue("IReviewPage") as IReviewPage;
					// If NumberOfEntities throws, the catch below only traces the message and
					// _numberOfEntities keeps its old value. On first use that value is 0, which
					// makes the page show the nothing-meets-the-criteria warning.
					this._numberOfEntities = reviewPage.NumberOfEntities;
					VerboseTrace.WriteLine(this, "It took {0} seconds to count {1} {2}.", 
						timer.TotalTime, this._numberOfEntities, tsBusiness.FormattingService.ModifyString(reviewPage.DataType, tsBusiness.FormattingService.Modifier.PLURALIZE ) );
				}
			}
			catch(Exception ex)
			{
				ErrorTrace.WriteLine(this, ex.Message);
			}
			finally
			{
				VerboseTrace.WriteLine(this, "Exiting");
			}
		}

		#endregion Public Methods

		#region Private Methods

		/// <summary>
		/// This is the callback that the timer calls.
		/// It checks the status of the thread execution.
		/// </summary>
		/// <param name="source"></param>
		/// <param name="e"></param>
		private void OnTimeElapsed(object source, ElapsedEventArgs e)
		{
			// A 250 ms poll that fires until the counting thread stops running. The null check
			// stops a tick that was already queued from disposing the timer a second time or
			// rebuilding the page twice.
			if(!this._thread.ThreadRunning() && this._timer != null)
			{
				this._timer.Enabled = false;
				this._timer.Dispose();
				this._timer = null;

				this.InitializeReviewPage();
			}
		}

		/// <summary>
		/// This is where we finalize the content on the review page.
		/// </summary>
		private void InitializeReviewPage()
		{
			// Layout is suspended so that hiding the spinner and filling in the summary appear as
			// a single change.
			this.SuspendLayout();
			this.HideTheWaitProgressPanel();
			this.InitializeReviewPanel();
			this.ResumeLayout();
		}

		/// <summary>
		/// Simple function to hide the wait progress panel.
		/// </summary>
		private void HideTheWaitProgressPanel()
		{
			this.waitProgressControl.Stop();
			this.waitProgressPnl.Visible = false;
		}
		
		/// <summary>
		/// Initializes the review page with the correct content.
		/// </summary>
		private void InitializeReviewPanel()
		{
			this.ShowTheReviewPagePanel();
			// Both buttons are enabled first. When the count is zero, Next is disabled again
			// further down, so the order of these calls matters.
			this.EnableNavigationButtons();

			IReviewPage reviewPage = this.WorkingSetReference().GetValue("IReviewPage") as IReviewPage;
			this.criteriaSummaryTxt.Text = reviewPage.CriteriaDescription;
			this.SetJournalInformationText();

			string dataType = this.GetDataType();

			// A count of zero or less is treated as nothing selected. The page shows the warning
			// and leaves the user only Back.
			if(this._numberOfEntities > 0)
			{
				this.ClearZeroEntriesWarning();
				this.SetEntitiesText(dataType);
				this.CheckRecommendedMaxAndDisplayWarning(dataType);
			}
			else
			{
				this.DisplayZeroEntriesWarning(dataType);
				this.HideRecommendedMaxWarning();

				// No entities found, so disable the next button
				if(this.DisableNext != null)
				{
					// Raised after EnableNavigationButtons, so Next ends up disabled when there is
					// nothing to move.
					this.DisableNext(this, new EventArgs());
				}
			}
		}

		/// <summary>
		/// Shows the review page.
		/// </summary>
		private void ShowTheReviewPagePanel()
		{
			this.reviewPagePnl.Visible = true;
			this.spacerPnl.Visible = false;
		}

		/// <summary>
		/// Enables the back and next navigation buttons.
		/// </summary>
		private void EnableNavigationButtons()
		{
			if(this.EnableNext != null)
			{
				this.EnableNext(this, new EventArgs());
			}
			if(this.EnableBack != null)
			{
				this.EnableBack(this, new EventArgs());
			}
		}

		/// <summary>
		/// Gets the data type, should we need to pluralize it.
		/// </summary>
		/// <returns></returns>
		private string GetDataType()
		{
			IReviewPage reviewPage = this.WorkingSetReference().GetValue("IReviewPage") as IReviewPage;
			string dataType = reviewPage.DataType;
			// Any count other than one takes the plural, so 0 and 5 both use the pluralized form
			// and only a count of exactly 1 keeps the singular.
			if( this._numberOfEntities != 1 )
			{
				dataType = tsBusiness.FormattingService.ModifyString(dataType, tsBusiness.FormattingService.Modifier.PLURALIZE);
			}

			return dataType;
		}


		/// <summary>
		/// Displays the zero entries warning.
		/// </summary>
		/// <param name="dataType"></param>
		private void DisplayZeroEntriesWarning(string dataType)
		{
			// The warning form uses a 46-pixel bordered panel with the icon.
			// ClearZeroEntriesWarning shrinks it back to 23 pixels with no border, so these two
			// methods must stay in step.
			this.entitiesPnl.Size = new Size(entitiesLbl.Size.Width, 46);
			this.entitiesLbl.TextAlign = ContentAlignment.MiddleLeft;
			this.entitiesPnl.BackColor = SystemColors.Info;
			this.entitiesPnl.BorderStyle = BorderStyle.FixedSingle;
			this.entitiesPictureBox.Visible = true;
			// The spacer separates the zero warning from the criteria box. ShowTheReviewPagePanel
			// hides it on each refresh and this method or the max warning turns it back on.
			this.spacerPnl.Visible = true;
			this.entitiesLbl.Text = String.Format(_resourceManager.GetString("NOTHING_MEETS_THE_CRITERIA"), dataType);
			// The Start instructions are hidden because there is nothing to start.
			// ClearZeroEntriesWarning shows them again.
			this.instructionsLbl.Visible = false;
		}

		/// <summary>
		/// Hides the zero entries warning.
		/// </summary>
		private void ClearZeroEntriesWarning()
		{
			this.entitiesPnl.Size = new Size(entitiesLbl.Size.Width, 23);
			this.entitiesLbl.TextAlign= ContentAlignment.TopLeft;
			this.entitiesPnl.BackColor = SystemColors.Window;
			this.entitiesPnl.BorderStyle = BorderStyle.None;
			this.entitiesPictureBox.Visible = false;
			this.instructionsLbl.Visible = true;
		}

		/// <summary>
		/// Sets the label text.
		/// </summary>
		/// <param name="dataType"></param>
		private void SetEntitiesText(string dataType)
		{
			//Get the count string
			string countString = _resourceManager.GetString("MEET");
			// The verb agrees with the count: MEETS for exactly one, MEET otherwise, for example
			// "5 ... meet".
			if(this._numberOfEntities == 1)
			{
				countString = _resourceManager.GetString("MEETS");
			}

			// Create the text for the summary area
			System.Text.StringBuilder summaryText = new System.Text.StringBuilder();
			IReviewPage reviewPage = this.WorkingSetReference().GetValue("IReviewPage") as IReviewPage;
			
			summaryText.Append(String.Format(_resourceManager.GetString("MET_THE_CRITERIA"), 
				this._numberOfEntities, dataType, countString));

			this.entitiesLbl.Text = summaryText.ToString();
		}

		/// <summary>
		/// Sets the text in the label that displays the journaling information.
		/// </summary>
		private void SetJournalInformationText()
		{
			// Create the text for the journal information area
			System.Text.StringBuilder journalInformationText = new System.Text.StringBuilder();
			tsBusiness.IJournal journaling = this.WorkingSetReference().GetValue("IJournal") as tsBusiness.IJournal;
			// When journal settings exist, the log goes to the named printer. Otherwise the file
			// path is shown.
			if(journaling.Settings != null)
			{
				journalInformationText.Append(String.Format(_resourceManager.GetString("PRINTER_INFORMATION"), journaling.Settings.PrinterName));
			}
			else
			{
				journalInformationText.Append(String.Format(_resourceManager.GetString("FILE_INFORMATION"), journaling.FilePath ));
			}
			this.journalInfoLbl.Text = journalInformationText.ToString();
		}

		/// <summary>
		/// Checks to see if we need to warn the user about exceeding 
		/// the recommended max of the data type.
		/// </summary>
		private void CheckRecommendedMaxAndDisplayWarning(string dataType)
		{
			IReviewPage reviewPage = this.WorkingSetReference().GetValue("IReviewPage") as IReviewPage;
			// The warning appears only when the count is strictly above RecommendedMax, so a count
			// equal to the maximum shows no warning.
			if(this._numberOfEntities > reviewPage.RecommendedMax)
			{
				this.spacerPnl.Visible = true;
				this.warningLbl.Text = String.Format(_resourceManager.GetString("CRITERIA_WARNING"), reviewPage.RecommendedMax, dataType);
				this.warningPnl.Visible = true;
			}
			else
			{
				this.HideRecommendedMaxWarning();
			}
		}

		/// <summary>
		/// Hides the recommended max warning.
		/// </summary>
		private void HideRecommendedMaxWarning()
		{
			this.warningPnl.Visible = false;
		}
		#endregion Private Methods
	}
	#endregion ReviewPageUIElement Class
}
