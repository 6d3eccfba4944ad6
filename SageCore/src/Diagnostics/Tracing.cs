using System;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.Serialization;

// Sage.Diagnostics tracing; used by 003, 005, 033, 015 and 036.
namespace Sage.Diagnostics
{
	/// <summary>
	/// Writes one line to the process's trace listeners: "category: source type: message". A
	/// message with arguments is a format string.
	/// </summary>
	internal sealed class TraceWriter
	{
		private TraceWriter() {}

		public static void WriteLine(string category, object source, string format, object[] args)
		{
			string message = args != null && args.Length > 0 ? string.Format(CultureInfo.InvariantCulture, format, args) : format;
			Trace.WriteLine((source != null ? source.GetType().FullName + ": " : string.Empty) + message, category);
		}
	}

	public sealed class InfoTrace
	{
		private InfoTrace() {}

		public static void WriteLine(object source, string format, params object[] args)
		{
			TraceWriter.WriteLine("Sage Info", source, format, args);
		}
	}

	public sealed class VerboseTrace
	{
		private VerboseTrace() {}

		public static void WriteLine(object source, string format, params object[] args)
		{
			TraceWriter.WriteLine("Sage Verbose", source, format, args);
		}
	}

	public sealed class ErrorTrace
	{
		private ErrorTrace() {}

		public static void WriteLine(object source, string format, params object[] args)
		{
			TraceWriter.WriteLine("Sage Error", source, format, args);
		}
	}

	/// <summary>
	/// An exception that writes its message to the error trace when it is made.
	/// </summary>
	[Serializable]
	public class TracingBaseException : Exception
	{
		public TracingBaseException() {}

		public TracingBaseException(string message) : base(message)
		{
			ErrorTrace.WriteLine(this, message);
		}

		public TracingBaseException(string message, Exception innerException) : base(message, innerException)
		{
			ErrorTrace.WriteLine(this, message);
		}

		protected TracingBaseException(SerializationInfo info, StreamingContext context) : base(info, context) {}
	}
}
