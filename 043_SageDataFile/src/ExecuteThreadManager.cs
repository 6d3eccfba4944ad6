/*
 * Creates a named background thread whose entry point is the given operation's Execute method.
 */
using System.Threading;
using Sage.Threading;

namespace Sage.Data.File
{
	public class ExecuteThreadManager : ThreadManager
	{
		public ExecuteThreadManager(Operation operation) : base(operation) {}
		
		protected override void CreateThread(object operation)
		{
			_thread = new Thread(new ThreadStart(((Operation)operation).Execute));
			_thread.Name = "OperationExecution";
			// Background threads don't keep the process alive once all foreground threads have
			// ended.
			_thread.IsBackground = true;
		}
	}
}
