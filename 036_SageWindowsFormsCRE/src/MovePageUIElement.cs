/*
 * Runs a data move on a separate foreground thread while a wizard page shows its progress and lets
 * the user cancel it. Activating the page calls StartMove, which builds a MoveThread around
 * MoveData and starts a 500 ms timer whose ticks run on the UI thread. MoveData reads the move
 * input and journal from the working set and calls MoveService.Move. Progress events from the
 * service are copied into fields and posted to the UI with BeginInvoke, where ProgressUpdate
 * redraws the label and bar. When a tick finds the thread stopped, the outcome and summary go back
 * into the working set and ClickNext is raised.
 */
using System;
using System.Text;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using Sage.Windows.Forms;
using Sage.Windows.Forms.Controls;
using Sage.Business.CRE;
using System.Threading;

namespace Sage.Windows.Forms.CRE
{
	public class MovePageUIElement : UIElementsBase, IClickNext
    {
        #region Constants

        /// <summary>
        /// This 0 to 100 scale serves only the Retrieval phase; InitializeProgressBar replaces the
        /// maximum once rolling starts.
        /// </summary>
        private const int PROGRESS_MIN = 0, PROGRESS_MAX = 100;

        #endregion

        #region Controls

        private System.Windows.Forms.Panel progressPnl;
        private System.Windows.Forms.ProgressBar progressBar;
        private System.Windows.Forms.Label progressLbl;
        private System.Windows.Forms.Button cancelMoveBtn;
        private System.Windows.Forms.Panel cancelBtnPnl;
        private System.Windows.Forms.Panel progressLblPnl;
        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.Panel buttonSpacerPnl;

        #endregion

        #region Declarations

        private MoveThread               _thread;
        /// <summary>
        /// The delegate is built once, so each BeginInvoke posts the same ProgressUpdate.
        /// </summary>
        private MethodInvoker            _progressUpdate;
        private Sage.Business.CRE.MoveAction _action;
        /// <summary>
        /// Fields 40 to 43 hold the latest progress event; moveAgent_ProgressUpdate writes them and
        /// ProgressUpdate reads them later on the UI thread.
        /// </summary>
        private int                      _itemBeingProcessed;
        private int                      _totalNumberOfItems;
        /// <summary>
        /// MoveData clears this, so the first Rolling update of each move rescales the bar.
        /// </summary>
        private bool                     _progressBarInitialized;
        private TimeSpan                 _processTime;
        private MoveService              _moveService;
        /// <summary>
        /// Only a return from Move sets this; it keeps its earlier value when Move throws.
        /// </summary>
        private bool                     _success;
        private System.Timers.Timer      _timer;
        private ResourceManager          _resourceManager;
        /// <summary>
        /// Once the cancel button sets CancelledByUser, it stays unless the move still reports
        /// success.
        /// </summary>
        private MoveStatus               _moveStatus;

        #endregion

        #region Events

        public event EventHandler ClickNext;
        public event EventHandler DisableNavBarButtons;

        #endregion

        #region Public Functions

        public MovePageUIElement(object workingSet) : base(workingSet)
        {
            InitializeComponent();
            _resourceManager = new ResourceManager("Sage.Windows.Forms.CRE.StringTable", System.Reflection.Assembly.GetExecutingAssembly());
            _moveService = new MoveService();
            _progressUpdate = new MethodInvoker(ProgressUpdate);
        }

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
        private void InitializeComponent()
        {
            this.progressPnl = new System.Windows.Forms.Panel();
            this.cancelBtnPnl = new System.Windows.Forms.Panel();
            this.buttonSpacerPnl = new System.Windows.Forms.Panel();
            this.cancelMoveBtn = new System.Windows.Forms.Button();
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.progressLblPnl = new System.Windows.Forms.Panel();
            this.progressLbl = new System.Windows.Forms.Label();
            this.progressPnl.SuspendLayout();
            this.cancelBtnPnl.SuspendLayout();
            this.progressLblPnl.SuspendLayout();
            this.SuspendLayout();
            // 
            // progressPnl
            // 
            this.progressPnl.Controls.Add(this.cancelBtnPnl);
            this.progressPnl.Controls.Add(this.progressBar);
            this.progressPnl.Controls.Add(this.progressLblPnl);
            this.progressPnl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.progressPnl.Location = new System.Drawing.Point(0, 0);
            this.progressPnl.Name = "progressPnl";
            this.progressPnl.Size = new System.Drawing.Size(368, 256);
            this.progressPnl.TabIndex = 2;
            // 
            // cancelBtnPnl
            // 
            this.cancelBtnPnl.Controls.Add(this.buttonSpacerPnl);
            this.cancelBtnPnl.Controls.Add(this.cancelMoveBtn);
            this.cancelBtnPnl.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.cancelBtnPnl.DockPadding.Top = 6;
            this.cancelBtnPnl.Location = new System.Drawing.Point(0, 55);
            this.cancelBtnPnl.Name = "cancelBtnPnl";
            this.cancelBtnPnl.Size = new System.Drawing.Size(368, 29);
            this.cancelBtnPnl.TabIndex = 3;
            // 
            // buttonSpacerPnl
            // 
            this.buttonSpacerPnl.Dock = System.Windows.Forms.DockStyle.Right;
            this.buttonSpacerPnl.Location = new System.Drawing.Point(287, 6);
            this.buttonSpacerPnl.Name = "buttonSpacerPnl";
            this.buttonSpacerPnl.Size = new System.Drawing.Size(6, 23);
            this.buttonSpacerPnl.TabIndex = 3;
            // 
            // cancelMoveBtn
            // 
            this.cancelMoveBtn.Dock = System.Windows.Forms.DockStyle.Right;
            this.cancelMoveBtn.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cancelMoveBtn.Location = new System.Drawing.Point(293, 6);
            this.cancelMoveBtn.Name = "cancelMoveBtn";
            this.cancelMoveBtn.TabIndex = 2;
            this.cancelMoveBtn.Text = "Cancel &Move";
            this.cancelMoveBtn.Click += new System.EventHandler(this.cancelMoveBtn_Click);
            // 
            // progressBar
            // 
            this.progressBar.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.progressBar.Location = new System.Drawing.Point(0, 32);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new System.Drawing.Size(368, 23);
            this.progressBar.TabIndex = 0;
            // 
            // progressLblPnl
            // 
            this.progressLblPnl.Controls.Add(this.progressLbl);
            this.progressLblPnl.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.progressLblPnl.Location = new System.Drawing.Point(0, 0);
            this.progressLblPnl.Name = "progressLblPnl";
            this.progressLblPnl.Size = new System.Drawing.Size(368, 32);
            this.progressLblPnl.TabIndex = 5;
            // 
            // progressLbl
            // 
            this.progressLbl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.progressLbl.Location = new System.Drawing.Point(0, 0);
            this.progressLbl.Name = "progressLbl";
            this.progressLbl.Size = new System.Drawing.Size(368, 32);
            this.progressLbl.TabIndex = 1;
            // 
            // MovePageUIElement
            // 
            this.Controls.Add(this.progressPnl);
            this.Name = "MovePageUIElement";
            this.Size = new System.Drawing.Size(368, 256);
            this.progressPnl.ResumeLayout(false);
            this.cancelBtnPnl.ResumeLayout(false);
            this.progressLblPnl.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion

        /// <summary>
        /// Runs on the move thread, not the UI thread, so it reports progress only through the
        /// service's events.
        /// </summary>
        public void MoveData()
        {
            _moveService.ProgressUpdate += new ProgressUpdateEventHandler(moveAgent_ProgressUpdate);
            _progressBarInitialized = false;
            // Both values must already be in the working set under these keys, or the casts fail.
            IMoveData moveData   = (IMoveData)WorkingSetReference().GetValue("IMoveData");
            IJournal journal     = (IJournal)WorkingSetReference().GetValue("IJournal");
            try
            {
                _success         = _moveService.Move(moveData, journal);
            }
            catch (Exception e)
            {
                // A move the data store refuses ends unsuccessfully; its reason is the summary.
                while (e.InnerException != null) e = e.InnerException;
                Sage.Diagnostics.ErrorTrace.WriteLine(this, e.Message);
                WorkingSetReference().SetValue("MoveSummary", e.Message);
            }
        }

        /// <summary>
        /// Returns true only while a move thread exists and reports that it is running; it is false
        /// before the first activation and after the move ends.
        /// </summary>
        public bool MovingData()
        {
            bool moving = false;

            if (_thread != null && _thread.ThreadRunning())
                moving = true;
            
            return moving;
        }

		/// <summary>
		/// Every activation starts a new move, and the base result is returned unchanged after
		/// that.
		/// </summary>
		public override bool OnElementActivate()
		{
			bool result = base.OnElementActivate();
            StartMove();  
			return result;
		}

        #endregion

        #region Private Functions

        private void StartMove()
        {
            // Navigation stays disabled while the move runs; the page leaves only through
            // ClickNext.
            if (DisableNavBarButtons != null)
                DisableNavBarButtons(this, new EventArgs());

            cancelMoveBtn.Focus();

            progressBar.Minimum = PROGRESS_MIN;
            progressBar.Maximum = PROGRESS_MAX;
            progressBar.Value   = PROGRESS_MIN;

            // The previous thread and timer are disposed before new ones are made, so a
            // re-activation doesn't keep the old ones.
            if (_thread != null)
            {
                _thread.Dispose();
                _thread = null;
            }

            _thread = new MoveThread(this);
            _moveService.SetCancelableThread(_thread);
            _thread.Invoke();

            if (_timer != null)
            {
                _timer.Dispose();
                _timer = null;
            }

            // SynchronizingObject makes each Elapsed run on this control's thread, so
            // OnTimeElapsed can raise ClickNext and update the working set there; polling every
            // 500 ms is how the end of the move is noticed.
            _timer = new System.Timers.Timer(500);
            _timer.Elapsed += new System.Timers.ElapsedEventHandler(this.OnTimeElapsed);
            _timer.SynchronizingObject = this;
            _timer.Enabled = true;
        }

        /// <summary>
        /// Does nothing while the thread runs; on the first tick after it stops, the timer is
        /// disposed so no further polling starts.
        /// </summary>
        private void OnTimeElapsed(object source, System.Timers.ElapsedEventArgs e)
        {
            if (!_thread.ThreadRunning())
            {
                if (_timer != null)
                {
                    _timer.Enabled = false;
                    _timer.Dispose();
                    _timer = null;
                }

                // Success wins over a cancel; a failed move keeps CancelledByUser if the user
                // cancelled, and otherwise becomes CompletedUnsuccessfully.
                if (_success)
                    _moveStatus = MoveStatus.CompletedSuccessfully;
                else if (_moveStatus != MoveStatus.CancelledByUser)
                    _moveStatus = MoveStatus.CompletedUnsuccessfully;

                WorkingSetReference().AddValue("MoveStatus", _moveStatus);

                String moveSummary = _moveService.MoveSummary();

                // A null summary skips the write, so a message stored by MoveData's catch block
                // stays.
                if (moveSummary != null)
                    WorkingSetReference().AddValue("MoveSummary", moveSummary);

                if (ClickNext != null)
                    ClickNext(this, new EventArgs());
            }
        }

        /// <summary>
        /// Clicks made while no move is running are ignored.
        /// </summary>
        private void cancelMoveBtn_Click(object sender, System.EventArgs e)
        {
            if (_thread != null && _thread.ThreadRunning())
            {
                StringBuilder message = new StringBuilder(_resourceManager.GetString("CANCEL_MOVE_WARNING"));
                ArchiveMetaData archiveMetaData = (ArchiveMetaData)WorkingSetReference().GetValue("ArchiveMetaData");
                // This StringBuilder belongs to the archive metadata, so appending part 2 to it
                // changes the shared text: later clicks find it non-empty and reuse it.
                StringBuilder cancelMoveWarning = archiveMetaData.CancelMoveWarning;

                // If the extra text is empty, a separator and the standard second part are added.
                // Text of only whitespace is appended with no separator. Any other text gets the
                // separator first.
                if (cancelMoveWarning.Length == 0)
                {
                    message.Append("\r\r");
                    cancelMoveWarning.Append(_resourceManager.GetString("CANCEL_MOVE_WARNING_PART_2"));
                }
                else if (cancelMoveWarning.ToString().Trim().Length != 0)
                    message.Append("\r\r");
                
                message.Append(cancelMoveWarning.ToString());

                // Button2 makes No the default, so pressing Enter does not cancel the move.
                DialogResult result = MessageBox.Show(this, message.ToString(), _resourceManager.GetString("CANCEL_MOVE"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);

                if (result == DialogResult.Yes)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    // The button is disabled first, so a second click pumped through DoEvents
                    // cannot start another cancel.
                    cancelMoveBtn.Enabled = false;
                    // Set before the wait, as the timer's tick that finds the move ended can run
                    // inside it.
                    _moveStatus = MoveStatus.CancelledByUser;
                    _thread.Cancel();

                    // DoEvents keeps the page painting and lets timer ticks run during the wait;
                    // the wait cursor is set again on each pass because handled messages can reset
                    // it.
                    while (_thread.ThreadRunning())
                    {
                        Application.DoEvents();
                        Cursor.Current = Cursors.WaitCursor;
                    }

                    Cursor.Current = Cursors.Default;
                }
            }
        }

        /// <summary>
        /// Can run on the move thread, so it only copies the event into fields and posts
        /// ProgressUpdate with BeginInvoke. A later event may overwrite the fields before the post
        /// runs, and ProgressUpdate then shows the newer values.
        /// </summary>
        private void moveAgent_ProgressUpdate(object sender, ProgressUpdateEventArgs e)
        {
            _action             = e.MoveAction;
            _totalNumberOfItems = e.TotalNumberOfItems;
            _itemBeingProcessed = e.ItemBeingProcessed;
            _processTime        = e.ProcessTime;

            this.BeginInvoke(_progressUpdate);
        }

        /// <summary>
        /// Each update sets Step in its branch and then advances the bar by one PerformStep.
        /// Retrieval steps a tenth of the maximum (10 of 100) and Rolling steps 10 on the rescaled
        /// bar. Cleanup sets Step to the gap left, so the bar fills; any other action changes no
        /// text and steps by the current Step.
        /// </summary>
        private void ProgressUpdate()
        {
            IReviewPage reviewPage = (IReviewPage)WorkingSetReference().GetValue("IReviewPage");

            switch(_action)
            {
                case MoveAction.Retrieval :
                    progressLbl.Text = String.Format(_resourceManager.GetString("READING_DATA"), FormattingService.ModifyString(reviewPage.DataType, FormattingService.Modifier.InitCap));
                    progressBar.Step = Convert.ToInt32(progressBar.Maximum * 0.1);
                    break;
                case MoveAction.Rolling :
                    string timeRemaining = CalculateTimeRemaining();

                    // The result is compared as text, so the "unknown" string selects the format
                    // that has no time.
                    if (timeRemaining == _resourceManager.GetString("UNKNOWN"))
                        progressLbl.Text = String.Format(_resourceManager.GetString("PROGRESS"), reviewPage.DataType, _itemBeingProcessed, _totalNumberOfItems);
                    else
                        progressLbl.Text = String.Format(_resourceManager.GetString("PROGRESS_WITH_TIME_REMAINING"), reviewPage.DataType, _itemBeingProcessed, _totalNumberOfItems, timeRemaining);

                    InitializeProgressBar();
                    break;
                case MoveAction.Cleanup :
                    progressLbl.Text = _resourceManager.GetString("CLEANUP");
                    progressBar.Step = progressBar.Maximum - progressBar.Value;
                    break;
            }

            progressBar.PerformStep();
        }

        /// <summary>
        /// Returns the "unknown" text until some processing time has been measured. Example: 10 s
        /// elapsed (100,000,000 ticks) at item 5 of 20 gives 20,000,000 minus 1 ticks times 16
        /// remaining items, about 32 seconds.
        /// </summary>
        private string CalculateTimeRemaining() 
        {
			if (_processTime.Ticks <= 0)
				return _resourceManager.GetString("UNKNOWN");

            TimeSpan averageTime   = new TimeSpan((_processTime.Ticks / _itemBeingProcessed - 1) * (_totalNumberOfItems - (_itemBeingProcessed - 1)));

			// Only the hours, minutes and seconds components of the estimate are used.
			int hours			   = averageTime.Hours;
            int minutes            = averageTime.Minutes;
            int seconds            = averageTime.Seconds;

            // Over an hour it shows hours and minutes, dropping the minutes when they are zero and
            // ignoring seconds; each unit word takes the "P" modified form when above one.
            if (hours > 0)
            {
                string hoursString = _resourceManager.GetString("HOUR");

                if (hours > 1)
                    hoursString    = FormattingService.ModifyString(hoursString, "P");

                if (minutes == 0)
                    return String.Format("{0} {1}", hours, hoursString);

                string minuteString = _resourceManager.GetString("MINUTE");

                if (minutes > 1)
                    minuteString   = FormattingService.ModifyString(minuteString, "P");
                
                return String.Format("{0} {1}, {2} {3}", hours, hoursString, minutes, minuteString);
            }
            else if (minutes > 0)
            {
					// Between one and sixty minutes, the seconds round the minutes: 2 min 45 s
					// shows as 3 minutes, and 2 min 29 s as 2 minutes.
					if (seconds >= 30) minutes++;

                string minuteString = _resourceManager.GetString("MINUTE");

                if (minutes > 1)
                    minuteString = FormattingService.ModifyString(minuteString, "P");
                
				return String.Format("{0} {1}", minutes, minuteString);
			}
			else
			{
                string secondsString = _resourceManager.GetString("SECOND");
			
				// Under a minute the estimate never shows zero; 0 seconds shows as 1.
				if (seconds == 0) seconds = 1;
				if (seconds > 1)
                    secondsString = FormattingService.ModifyString(secondsString, "P");

				return String.Format("{0} {1}", seconds, secondsString);
			}
        }

        /// <summary>
        /// Runs once per move, at the first Rolling update, and sets a scale of twelve units per
        /// item. Example: 50 items give a maximum of 600 and a start of 50. Each Rolling update
        /// adds 10, reaching 550 after 50 updates, and Cleanup fills the last 50.
        /// </summary>
        private void InitializeProgressBar()
        {
            if (_progressBarInitialized == false)
            {
                int cleanupTotal     = _totalNumberOfItems * 10;
                progressBar.Step     = 10;
                int readTotal        = _totalNumberOfItems;
                int maximum          = cleanupTotal + (readTotal * 2);

	            progressBar.Maximum  = maximum;
                progressBar.Value    = readTotal;
                _progressBarInitialized = true;
            }
        }

        #endregion
    }

    #region MoveThread

    /// <summary>
    /// Runs MovePageUIElement.MoveData on a thread named "Move". The object passed in must be that
    /// page, and IsBackground false keeps the process alive until the move ends.
    /// </summary>
    [System.CLSCompliant(false)]
    public class MoveThread : Sage.Threading.ThreadManager
    {
        public MoveThread(Object Object) : 
            base (Object)
        {

        }

        protected override void CreateThread(Object Object)
        {
            MovePageUIElement moveDialog = (MovePageUIElement)Object;
            _thread = new Thread(new ThreadStart(moveDialog.MoveData));
            _thread.Name = "Move";
            _thread.IsBackground = false;
        }
    }

    #endregion
}
