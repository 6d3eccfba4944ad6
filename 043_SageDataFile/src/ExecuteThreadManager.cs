using System.Threading;

namespace Sage.Data.File
{
	public class ExecuteThreadManager : ThreadManager
	{
		public ExecuteThreadManager(Operation operation) : base(operation) {}
		
		protected override void CreateThread(Operation operation)
		{
			_thread = new Thread(new ThreadStart(operation.Execute));
			_thread.Name = "OperationExecution";
			// As a background thread, it won't keep the process alive after the main threads end.
			_thread.IsBackground = true;
		}
	}
}
