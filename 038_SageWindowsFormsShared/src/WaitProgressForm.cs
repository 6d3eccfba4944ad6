using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using Sage.Windows.Forms.Shared;
using Sage.Business.Shared;


namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Popup dialog that provides a Gif and text controls for showing we are waiting on something.
	/// </summary>
	class WaitProgressForm : Form
	{

		private WaitProgressControl waitProgressControl;

		private WorkerDelegate _worker;
		private object[] _workerParams;
		private ApartmentState _state;

		private Exception _threadException;


		/// <summary>
		/// Ctor to initialize this UC.
		/// </summary>
		/// <param name="worker">The worker function that needs to be run while the wait dialog is up.</param>
		/// <param name="args">An array of params passed to the new thread worker.</param>
		/// <param name="text">The text we want to display in the dialog.</param>
		/// <param name="state">The apartment state of type CLRAPI for the new thread.</param>
		public WaitProgressForm(WorkerDelegate worker, object[] args, string[] text, ApartmentState state)
		{
			InitializeComponent();

			// Supposedly the worker may have to wait until this happens before performing its
			// function
			waitProgressControl.ControlText = text;

			_worker = worker;
			_workerParams = args;
			_state = state;

			SetFormSize();
		}


		private void InitializeComponent() 
		{
			this.waitProgressControl = new WaitProgressControl();
			this.SuspendLayout();
			// 
			// waitProgressControl
			// 
			this.waitProgressControl.ControlText = new string[0];
			this.waitProgressControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.waitProgressControl.Location = new System.Drawing.Point(0, 0);
			this.waitProgressControl.Name = "waitProgressControl";
			this.waitProgressControl.Size = new System.Drawing.Size(292, 266);
			this.waitProgressControl.TabIndex = 0;
			// 
			// WaitProgressForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 266);
			this.ControlBox = false;
			this.Controls.Add(this.waitProgressControl);
			this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "WaitProgressForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Load += new System.EventHandler(WaitProgressForm_OnLoad);
			this.Closed += new System.EventHandler(WaitProgressForm_OnClosed);
			this.ResumeLayout(false);

		}

		#region Properties
		public Exception ThreadException
		{
			get
			{
				return _threadException;
			}
		}
		#endregion

		#region Events

		/// <summary>
		/// Form load event: Starts up the gif animation and starts the new worker thread
		/// </summary>
		/// <param name="sender">Unused</param>
		/// <param name="e">Unused</param>
		private void WaitProgressForm_OnLoad(object sender, EventArgs e)
		{
			waitProgressControl.Start();

			// Needed to make sure form shows and animates on top of all docking windows.
			BringToFront();

			// The worker starts from Load, so the dialog is shown before work begins.
			ExecuteThread();
		}


		/// <summary>
		/// Form closing clean up code: no orphaned Gifs please!
		/// </summary>
		/// <param name="sender">Unused</param>
		/// <param name="e">Unused</param>
		private void WaitProgressForm_OnClosed(object sender, EventArgs e)
		{
			waitProgressControl.Stop();
			waitProgressControl.Dispose();
		}
		#endregion

		#region Methods

		/// <summary>
		/// Re-sizes the form to the exact size of the control which automatically sizes to it's contents.
		/// </summary>
		private void SetFormSize()
		{
			SuspendLayout();

			ClientSize = waitProgressControl.ExactSize();

			ResumeLayout(false);
		}


		/// <summary>
		/// Worker thread method where the waiting actually occurs.
		/// Now, I could have used a BackgroundWorker in this code to handle the thread and then simplified
		/// the logic substantially.  The catch is that if you use a Background worker, it gets messed up
		/// in a nested Apartment.  The apartment within this dialog screws it up so the new thread doesn't
		/// actually reside in the nested apartment.  So, you will get exceptions about BSTRs invalid
		/// interface pointers...ugly code alert!
		/// </summary>
		private void ExecuteThread()
		{
			// Now the only requirement is to make sure our worker function is within the new worker
			// thread for the wait dialog.  That way when we close we are sure we are blocking to the
			// main thread while wating...  This is as simple as it gets

			// Kick off this wait
			Thread t = new Thread(new ThreadStart(DoWorkThreadFn));

			// The culture is copied so the worker formats and loads resources like the calling
			// thread.
			t.CurrentCulture = Thread.CurrentThread.CurrentCulture;
			t.CurrentUICulture = Thread.CurrentThread.CurrentUICulture;

			// Only set the apartment state when one was explicitly requested.
			if (_state != ApartmentState.Unknown)
			{
				// ApartmentState must be set before Start; the setter is ignored once the thread
				// runs.
				t.ApartmentState = _state;
			}

			t.Start();
		}
		#endregion


		/// <summary>
		/// This is where we actually call our worker function.  Closing the dialog will pop the
		/// ShowDialog() caller in the static method WaitProgress.ShowDialog().
		/// </summary>
		private void DoWorkThreadFn()
		{
			if (_worker != null)
			{
				// Give it a chance to run...
				Thread.Sleep(0);

				// Now call our worker
				try 
				{
					// The form itself is passed as the sender argument.
					_worker(this, new WorkerEventArgs(_workerParams));
				}
				catch (Exception exc)
				{
					// Stored for WaitProgress.ShowDialog to rethrow on the caller's thread.
					_threadException = exc;
				}
				// It could close the dialog in it's thread...
				finally
				{
					// Close is marshalled to the UI thread in every outcome, which is what ends the
					// modal ShowDialog; with a null worker the dialog is never closed.
					BeginInvoke(new MethodInvoker(Close));
				}
			}
		}
	}
}
