/*
 * Builds the wizard's closing page from the shared working set each time the page is activated.
 * OnElementActivate reads the move status to pick a localized title, copies any move summary into
 * the description, and uses the journal's status to decide whether to offer a link to the saved
 * log file, name the printer it went to, or report that no log was made. It then raises
 * DisableBack. The link's click handler fetches the same journal from the working set again to
 * open its file.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;
using System.Diagnostics;

using Sage.Business.CRE;

namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// Final wizard page showing the outcome and where the log went.
	/// </summary>
	public class FinishPageUIElement : UIElementsBase, IElementTitle
	{
		private System.Windows.Forms.Label logLbl;
		private System.Windows.Forms.Label instructionsLbl;
        private System.Windows.Forms.Panel logPnl;
        private LinkLabel logLnkLbl;
        private Panel logLnkPnl;
        private Label locationLbl;
        private Panel locationPnl;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
		/// <summary>
		/// Loads localized strings from the StringTable resource embedded in this assembly; it is
		/// created once in the constructor and used for every title and location message.
		/// </summary>
		private ResourceManager				_resourceManager			=	null;
		private string						_title						=	string.Empty;
        /// <summary>
        /// Notify parent that the finish page no longer needs Back button
        /// </summary>
        public event EventHandler DisableBack;
        public FinishPageUIElement(object workingSet) : base(workingSet)
		{
			// Required for Windows Form Designer support
			InitializeComponent();
			
			_resourceManager = new ResourceManager("Sage.Windows.Forms.CRE.StringTable", Assembly.GetExecutingAssembly());
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

        #region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.logLbl = new System.Windows.Forms.Label();
            this.instructionsLbl = new System.Windows.Forms.Label();
            this.logPnl = new System.Windows.Forms.Panel();
            this.logLnkLbl = new System.Windows.Forms.LinkLabel();
            this.logLnkPnl = new System.Windows.Forms.Panel();
            this.locationPnl = new System.Windows.Forms.Panel();
            this.locationLbl = new System.Windows.Forms.Label();
            this.logPnl.SuspendLayout();
            this.logLnkPnl.SuspendLayout();
            this.locationPnl.SuspendLayout();
            this.SuspendLayout();
            // 
            // logLbl
            // 
            this.logLbl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.logLbl.Location = new System.Drawing.Point(0, 0);
            this.logLbl.Name = "logLbl";
            this.logLbl.Size = new System.Drawing.Size(360, 23);
            this.logLbl.TabIndex = 1;
            this.logLbl.Text = "View the log for additional information.";
            // 
            // instructionsLbl
            // 
            this.instructionsLbl.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.instructionsLbl.Location = new System.Drawing.Point(0, 127);
            this.instructionsLbl.Name = "instructionsLbl";
            this.instructionsLbl.Size = new System.Drawing.Size(360, 23);
            this.instructionsLbl.TabIndex = 2;
            this.instructionsLbl.Text = "Click [Finish] to exit the wizard.";
            // 
            // logPnl
            // 
            this.logPnl.Controls.Add(this.logLbl);
            this.logPnl.Dock = System.Windows.Forms.DockStyle.Top;
            this.logPnl.Location = new System.Drawing.Point(0, 0);
            this.logPnl.Name = "logPnl";
            this.logPnl.Size = new System.Drawing.Size(360, 23);
            this.logPnl.TabIndex = 3;
            // 
            // logLnkLbl
            // 
            this.logLnkLbl.Dock = System.Windows.Forms.DockStyle.Top;
            this.logLnkLbl.Location = new System.Drawing.Point(0, 0);
            this.logLnkLbl.Name = "logLnkLbl";
            this.logLnkLbl.Size = new System.Drawing.Size(360, 23);
            this.logLnkLbl.TabIndex = 4;
            this.logLnkLbl.TabStop = true;
            this.logLnkLbl.Text = "View the log.";
            this.logLnkLbl.Click += new System.EventHandler(this.ViewLog_OnClick);
            // 
            // logLnkPnl
            // 
            this.logLnkPnl.Controls.Add(this.logLnkLbl);
            this.logLnkPnl.Dock = System.Windows.Forms.DockStyle.Top;
            this.logLnkPnl.Location = new System.Drawing.Point(0, 23);
            this.logLnkPnl.Name = "logLnkPnl";
            this.logLnkPnl.Size = new System.Drawing.Size(360, 23);
            this.logLnkPnl.TabIndex = 5;
            // 
            // locationPnl
            // 
            this.locationPnl.Controls.Add(this.locationLbl);
            this.locationPnl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.locationPnl.Location = new System.Drawing.Point(0, 46);
            this.locationPnl.Name = "locationPnl";
            this.locationPnl.Size = new System.Drawing.Size(360, 81);
            this.locationPnl.TabIndex = 6;
            // 
            // locationLbl
            // 
            this.locationLbl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.locationLbl.Location = new System.Drawing.Point(0, 0);
            this.locationLbl.Name = "locationLbl";
            this.locationLbl.Size = new System.Drawing.Size(360, 81);
            this.locationLbl.TabIndex = 0;
            // 
            // FinishPageUIElement
            // 
            this.Controls.Add(this.locationPnl);
            this.Controls.Add(this.logLnkPnl);
            this.Controls.Add(this.logPnl);
            this.Controls.Add(this.instructionsLbl);
            this.Name = "FinishPageUIElement";
            this.Size = new System.Drawing.Size(360, 150);
            this.logPnl.ResumeLayout(false);
            this.logLnkPnl.ResumeLayout(false);
            this.locationPnl.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion

		public override bool OnElementActivate()
		{
			// The working-set value is converted to an int and then cast to the enum, so it may be
			// stored as any type Convert.ToInt32 accepts, such as a boxed int or a numeric string.
			MoveStatus					status					=	(MoveStatus)Convert.ToInt32(WorkingSetReference().GetValue("MoveStatus"));

			// A status outside the three handled cases leaves Title as it was.
			switch (status)
			{
				case MoveStatus.CompletedSuccessfully:
					Title					=	_resourceManager.GetString("PROCESS_COMPLETE");
					break;
				case MoveStatus.CancelledByUser:
					Title					=	_resourceManager.GetString("CANCELED");
					break;
				case MoveStatus.CompletedUnsuccessfully:
					Title					=	_resourceManager.GetString("DID_NOT_COMPLETE");
					break;
			}

            // The description is replaced only when a summary was stored; otherwise whatever
            // Description already held stays.
            if (WorkingSetReference().Contains("MoveSummary"))
            {
                string moveSummary = WorkingSetReference().GetValue("MoveSummary").ToString();
                Description = moveSummary;
            }

            IJournal journal = (IJournal)WorkingSetReference().GetValue("IJournal");

            // Only a file result shows the clickable link, because ViewLog_OnClick opens
            // journal.FilePath. Any status not tested here leaves both panels and the location
            // text unchanged.
            if (journal.Status == JournalStatus.SavedToFileSucceeded)
            {
                logPnl.Visible = false;
                logLnkPnl.Visible = true;
                locationLbl.Text = string.Format(_resourceManager.GetString("FILE_LOCATION"), journal.FilePath);
            }
            else if (journal.Status == JournalStatus.SentToPrinterSucceeded)
            {
                logPnl.Visible = true;
                logLnkPnl.Visible = false;
                locationLbl.Text = string.Format(_resourceManager.GetString("PRINTER_LOCATION"), journal.Settings.PrinterName);
            }
            else if (journal.Status == JournalStatus.GenerationFailed || journal.Status == JournalStatus.Unknown)
            {
                logPnl.Visible = false;
                logLnkPnl.Visible = false;
                locationLbl.Text = string.Format(_resourceManager.GetString("FAILED_TO_GENERATE_LOG"));
            }

            // Raised on every activation, not only the first.
            if (DisableBack != null)
            {
                DisableBack(this, new EventArgs());
            }

			return base.OnElementActivate ();
		}
        private void ViewLog_OnClick(object sender, EventArgs e)
        {
            IJournal journal = (IJournal)WorkingSetReference().GetValue("IJournal");
            // UseShellExecute lets the shell open the path with the program associated with its
            // extension, such as .pdf or .txt.
            ProcessStartInfo logFile = new ProcessStartInfo(journal.FilePath);
            logFile.UseShellExecute = true;
            Process.Start(logFile);
        }
        #region IElementTitle Members
		/// <summary>
		/// Title  get / The Title of this data element
		/// </summary>
		public string Title
		{
			get { return _title; }
			set { _title = value; }
		}

		#endregion

	}
}
