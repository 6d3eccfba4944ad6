using System;
using System.Threading;

namespace Sage.Threading
{
	/// <summary>
	/// Runs a piece of work on a thread of its own: a subclass makes the thread in CreateThread,
	/// Invoke starts it, ThreadRunning tells whether it is still at work. Cancel asks the work to
	/// stop; the work reads CancelRequested at the points where it can stop cleanly.
	/// </summary>
	public abstract class ThreadManager : IDisposable
	{
		protected Thread _thread;
		private volatile bool _cancelRequested;

		protected ThreadManager(object argument)
		{
			CreateThread(argument);
		}

		protected abstract void CreateThread(object argument);

		public void Invoke()
		{
			_thread.Start();
		}

		public bool ThreadRunning()
		{
			return _thread.IsAlive;
		}

		public void Cancel()
		{
			_cancelRequested = true;
		}

		public bool CancelRequested
		{
			get { return _cancelRequested; }
		}

		/// <summary>
		/// Asks running work to stop.
		/// </summary>
		public void Dispose()
		{
			Cancel();
		}
	}
}
