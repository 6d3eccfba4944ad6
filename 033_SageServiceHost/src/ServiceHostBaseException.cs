using System;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.Serialization;
using System.Threading;
using Sage.Diagnostics;

namespace Sage.ServiceHost
{
	/// <summary>
	/// Serializeable exception class used by the ServiceHost to store the attributes of the original exception that was thrown.
	/// </summary>
	[Serializable]
	public class ServiceHostBaseException : TracingBaseException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceHostBaseException"/> class.
		/// </summary>
		public ServiceHostBaseException() { }

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceHostBaseException"/> class with a specified error message.
		/// </summary>
		/// <param name="message">A message that describes the error.</param>
		public ServiceHostBaseException(string message) : base(BuildStackTrace(message)) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceHostBaseException"/> class with serialized data.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo"/> that holds the serialized object data about the exception being thrown.</param>
		/// <param name="context">The <see cref="StreamingContext"/> that contains contextual information about the source or destination.</param>
		/// <exception cref="ArgumentNullException"><c>info</c> is null.</exception>
		/// <exception cref="SerializationException"><c>info</c> does not contain all required values.</exception>
		protected ServiceHostBaseException(SerializationInfo info, StreamingContext context) : base(info, context) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceHostBaseException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
		/// </summary>
		/// <param name="message">The error message that explains the reason for the exception.</param>
		/// <param name="innerException">The exception that is the cause of the current exception. If the innerException parameter is not a null reference (Nothing in Visual Basic), the current exception should be raised in a catch block that handles the inner exception.</param>
		public ServiceHostBaseException(string message, Exception innerException) : base(BuildStackTrace(message), innerException) { }

		/// <summary>
		/// Appends the stack captured when the exception object is built, including these
		/// constructor frames, to the message text, so the serialization constructor carries it
		/// along with Message. The parameterless constructor skips this and has no trace text.
		/// </summary>
		private static string BuildStackTrace(string message)
		{
			CultureInfo resultFormattingProvider;
			string resultFormatString;
			object[] resultFormatArgs = new object[2];
			// Invariant culture keeps the layout independent of the host's locale.
			resultFormattingProvider = CultureInfo.InvariantCulture;
			resultFormatString = "{0}\nStackTrace: {1}";
			resultFormatArgs[0] = message;
			// The true argument requests file names and line numbers, which appear only where
			// symbol files are available.
			resultFormatArgs[1] = new StackTrace(Thread.CurrentThread, true).ToString();
			// "Timeout" becomes "Timeout\nStackTrace:    at ..."; a null message formats as empty,
			// leaving the text starting with the line feed.
			return string.Format(resultFormattingProvider, resultFormatString, resultFormatArgs);
		}
	}
}
