using System;
using System.IO;
using System.Threading;

namespace Sage.Threading
{
	/// <summary>
	/// A named manual-reset event that every process of this machine and user sees. Mono on Unix
	/// shares no named kernel events between processes, so the event is a file in the temporary
	/// folder: set while the file exists.
	/// </summary>
	public sealed class InterProcessEvent : IDisposable
	{
		private const int PollMilliseconds = 50;

		/// <summary>
		/// Waits up to the timeout for the named event to be set; true when it is.
		/// </summary>
		public bool Wait(string name, int millisecondsTimeout)
		{
			string path = PathOf(name);
			DateTime end = DateTime.UtcNow.AddMilliseconds(millisecondsTimeout);
			while (!File.Exists(path))
			{
				if (DateTime.UtcNow >= end)
				{
					return false;
				}
				Thread.Sleep(PollMilliseconds);
			}
			return true;
		}

		public void Set(string name)
		{
			File.WriteAllText(PathOf(name), string.Empty);
		}

		public void Reset(string name)
		{
			File.Delete(PathOf(name));
		}

		public void Dispose()
		{
		}

		/// <summary>
		/// "Global\__X_READY" is the file __X_READY.event; the Global\ or Local\ prefix names a
		/// Windows session scope and is dropped.
		/// </summary>
		private static string PathOf(string name)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(name, "name", "InterProcessEvent");
			return Path.Combine(Path.GetTempPath(), name.Substring(name.IndexOf('\\') + 1) + ".event");
		}
	}
}
