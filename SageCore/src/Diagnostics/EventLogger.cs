using System;
using System.Diagnostics;

namespace Sage.Diagnostics
{
	/// <summary>
	/// Kind of a logged message.
	/// </summary>
	public enum MessageType
	{
		Error,
		Exception,
		Warning
	}

	/// <summary>
	/// Writes log messages to the trace listeners of the process (System.Diagnostics.Trace), one
	/// line per message: "Sage Error: source: message".
	/// </summary>
	public sealed class EventLogger
	{
		private EventLogger() {}

		public static void WriteMessage(string source, string message, MessageType type)
		{
			Trace.WriteLine(source + ": " + message, "Sage " + type);
		}

		/// <summary>
		/// Logs the exception with its inner exceptions and stack traces.
		/// </summary>
		public static void LogException(Exception exception)
		{
			WriteMessage(exception.GetType().FullName, exception.ToString(), MessageType.Exception);
		}
	}
}
