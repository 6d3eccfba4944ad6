using System.Threading;

namespace Sage.Data.File
{
	/// <summary>
	/// Runs one step of an Operation on a thread of its own: a subclass makes the thread in
	/// CreateThread, Invoke starts it, ThreadRunning tells whether it is still at work.
	/// </summary>
	public abstract class ThreadManager
	{
		protected Thread _thread;

		public ThreadManager(Operation operation)
		{
			CreateThread(operation);
		}

		protected abstract void CreateThread(Operation operation);

		public void Invoke()
		{
			_thread.Start();
		}

		public bool ThreadRunning()
		{
			return _thread.IsAlive;
		}
	}
}
