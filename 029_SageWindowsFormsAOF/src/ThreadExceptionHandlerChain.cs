namespace Sage.Windows.Forms.AOF
{
	using System;
	using System.Windows.Forms;
	using System.Threading;
	using System.Collections;
	using Sage.AOF;
		
	/// <summary>
	/// A simple implementation that allows multiple event handlers 
	/// to be chained together and notified for uncaught thread
	/// exceptions.
	/// </summary>
	public class ThreadExceptionHandlerChain
	{
		// working set key
		private const string ThreadExceptionChain = "ThreadExceptionChain"; 

		/// <summary>
		/// A simple implementation that allows multiple event handlers 
		/// to be chained together and notified for uncaught thread
		/// exceptions.
		/// 
		/// </summary>
		public static event System.Threading.ThreadExceptionEventHandler ThreadException 
		{ 
			// The handler list is keyed per thread by the current thread's hash code, so each
			// interface thread keeps its own chain.
			add 
			{ 
				// generate scoped key
				string key = string.Format("{0}{1}", 
					ThreadExceptionChain, 
					Thread.CurrentThread.GetHashCode()); 
            
				// append to application
				Application.ThreadException += new ThreadExceptionEventHandler(Application_ThreadException);

				// stash into working set
				WorkingSet ws = new WorkingSet();      
				// A fresh list is used only when this thread has no chain stored yet; otherwise
				// the stored list is appended to.
				ArrayList al = new ArrayList();                                               
				if (ws.Contains(key, WorkingSetScope.STACKED)) 
				{ 
					// Get from working set
					al = (ArrayList) ws.GetValue(key, WorkingSetScope.STACKED); 
				} 

				// add new value
				al.Add(value); 

				// The list is stored only on first use, since later additions change the stored
				// list itself.
				if (!ws.Contains(key, WorkingSetScope.STACKED)) 
				{ 
					// Add to the working set
					ws.AddValue(key, al, WorkingSetScope.STACKED); 
				} 
			} 
			remove 
			{
				// generate scoped key
				string key = string.Format("{0}{1}", 
					ThreadExceptionChain, 
					Thread.CurrentThread.GetHashCode()); 
            
				// stash into working set
				WorkingSet ws = new WorkingSet();                                      
				// Removing when no chain exists for this thread does nothing.
				if (ws.Contains(key, WorkingSetScope.STACKED)) 
				{ 
					// Get from working set
					ArrayList al = (ArrayList) ws.GetValue(key, WorkingSetScope.STACKED); 

					// remove value as event handler
					al.Remove(value);
				} 
			} 
		} 

		private static void Application_ThreadException(object sender, ThreadExceptionEventArgs e) 
		{ 
			// generate scoped key
			string key = string.Format("{0}{1}", 
				ThreadExceptionChain, 
				Thread.CurrentThread.GetHashCode()); 
            
			// stash into working set
			WorkingSet ws = new WorkingSet();                                      
			if (ws.Contains(key, WorkingSetScope.STACKED)) 
			{ 
				// Get from working set
				ArrayList al = (ArrayList) ws.GetValue(key, WorkingSetScope.STACKED); 

				// Handlers run in the order they were added; if one throws, the rest are not
				// called.
				foreach (ThreadExceptionEventHandler eh in al) 
				{ 
					// notification
					eh(sender, e); 
				} 
			} 
		} 
	}
}
