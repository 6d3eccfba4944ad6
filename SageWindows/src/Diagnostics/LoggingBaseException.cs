using System;
using System.Runtime.Serialization;

namespace Sage.Diagnostics
{
	/// <summary>
	/// An exception that writes its source and message to the event log when it is made.
	/// </summary>
	[Serializable]
	public class LoggingBaseException : Exception
	{
		public LoggingBaseException() {}

		public LoggingBaseException(string source, string message) : base(message)
		{
			Source = source;
			EventLogger.WriteMessage(source, message, MessageType.Error);
		}

		public LoggingBaseException(string source, string message, Exception innerException) : base(message, innerException)
		{
			Source = source;
			EventLogger.WriteMessage(source, message, MessageType.Error);
		}

		protected LoggingBaseException(SerializationInfo info, StreamingContext context) : base(info, context) {}
	}
}
