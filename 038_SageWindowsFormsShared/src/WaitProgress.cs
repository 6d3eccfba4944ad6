using System.Threading;
using System.Windows.Forms;
using Sage.Windows.Forms.Shared;
using Sage.Business.Shared;


namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Provides popup dialog with a spinning ball GIF and optional text controls.
	/// Dialog is displayed until specified worker function completes.
	/// </summary>
	public sealed class WaitProgress
	{
		private string[] _text;
		private WorkerDelegate _worker;
		private object[] _workerParams;
		private ApartmentState _state;
		private WaitProgressForm _form;

		#region Static methods and ctors
		/// <summary>
		/// Pops up the wait dialog until the provided worker function ends.
		/// </summary>
		/// <param name="worker">Worker function that will be called in the new thread</param>
		/// <param name="text">The initial text to display in the dialog box</param>
		public static void ShowDialog(WorkerDelegate worker, string text)
		{
			ShowDialog(worker, new string[] { text });
		}


		/// <summary>
		/// Pops up the wait dialog until the provided worker function ends.
		/// </summary>
		/// <param name="worker">Worker function that will be called in the new thread</param>
		/// <param name="text">The initial text to display in the dialog box</param>
		/// <param name="state">The apartment state to use in the new thread.</param>
		public static void ShowDialog(WorkerDelegate worker, string text, ApartmentState state)
		{
			ShowDialog(worker, new string[] { text }, state);
		}


		/// <summary>
		/// Pops up the wait dialog until the provided worker function ends.
		/// </summary>
		/// <param name="worker">Worker function that will be called in the new thread</param>
		/// <param name="args">An array of arguments that can be retrieved in the new thread</param>
		/// <param name="text">The initial text to display in the dialog box</param>
		public static void ShowDialog(WorkerDelegate worker, object[] args, string text)
		{
			ShowDialog(worker, args, new string[] { text });
		}


		/// <summary>
		/// Pops up the wait dialog until the provided worker function ends.
		/// </summary>
		/// <param name="worker">Worker function that will be called in the new thread</param>
		/// <param name="args">An array of arguments that can be retrieved in the new thread</param>
		/// <param name="text">The initial text to display in the dialog box</param>
		/// <param name="state">The apartment state to use in the new thread.</param>
		public static void ShowDialog(WorkerDelegate worker, object[] args, string text, ApartmentState state)
		{
			ShowDialog(worker, args, new string[] { text }, state);
		}


		/// <summary>
		/// Pops up the wait dialog until the provided worker function ends.
		/// </summary>
		/// <param name="worker">Worker function that will be called in the new thread</param>
		/// <param name="text">The initial text(one string per line) to display in the dialog box</param>
		public static void ShowDialog(WorkerDelegate worker, string[] text)
		{
			// Unknown means the worker thread's apartment is left at the runtime default.
			ShowDialog(worker, text, ApartmentState.Unknown);
		}


		/// <summary>
		/// Pops up the wait dialog until the provided worker function ends.
		/// </summary>
		/// <param name="worker">Worker function that will be called in the new thread</param>
		/// <param name="text">The initial text(one string per line) to display in the dialog box</param>
		/// <param name="state">The apartment state to use in the new thread.</param>
		public static void ShowDialog(WorkerDelegate worker, string[] text, ApartmentState state)
		{
			WaitProgress wp = new WaitProgress(worker, text, state);

			wp.ShowDialog();
		}


		/// <summary>
		/// Pops up the wait dialog until the provided worker function ends.
		/// </summary>
		/// <param name="worker">Worker function that will be called in the new thread</param>
		/// <param name="args">An array of arguments that can be retrieved in the new thread</param>
		/// <param name="text">The initial text(one string per line) to display in the dialog box</param>
		public static void ShowDialog(WorkerDelegate worker, object[] args, string[] text)
		{
			ShowDialog(worker, args, text, ApartmentState.Unknown);
		}


		/// <summary>
		/// Pops up the wait dialog until the provided worker function ends.
		/// </summary>
		/// <param name="worker">Worker function that will be called in the new thread</param>
		/// <param name="args">An array of arguments that can be retrieved in the new thread</param>
		/// <param name="text">The initial text(one string per line) to display in the dialog box</param>
		/// <param name="state">The apartment state to use in the new thread.</param>
		public static void ShowDialog(WorkerDelegate worker, object[] args, string[] text, ApartmentState state)
		{
			WaitProgress wp = new WaitProgress(worker, args, text, state);

			wp.ShowDialog();
		}


		/// <summary>
		/// Internal constructor; instances are created by the static ShowDialog methods.
		/// </summary>
		internal WaitProgress(WorkerDelegate worker, string[] text, ApartmentState state)
		{
			_worker = worker;
			_text = text;
			_state = state;
		}


		/// <summary>
		/// Internal constructor; instances are created by the static ShowDialog methods.
		/// </summary>
		internal WaitProgress(WorkerDelegate worker, object[] args, string[] text, ApartmentState state) : this(worker, text, state)
		{
			_workerParams = args;
		}
		#endregion


		/// <summary>
		/// Pops up the dialog and executes the worker passed as a delegate
		/// </summary>
		private void ShowDialog()
		{
			_form = new WaitProgressForm(_worker, _workerParams, _text, _state);

			// Blocks the calling thread until the worker's thread closes the form.
			_form.ShowDialog();

			if (_form.ThreadException != null)
			{
				// A worker exception is rethrown on the calling thread wrapped in
				// WaitProgressException, after the dialog has closed.
				throw new WaitProgressException(_form.ThreadException);
			}
		}

	}
}
