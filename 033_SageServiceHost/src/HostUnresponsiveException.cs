using System;
using System.Runtime.Serialization;

namespace Sage.ServiceHost
{
	/// <summary>
	/// Exception thrown when a process cannot call into the ServiceHost process.
	/// </summary>
	[Serializable]
	public class HostUnresponsiveException : ServiceHostBaseException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="HostUnresponsiveException"/> class.
		/// </summary>
		public HostUnresponsiveException() { }

		/// <summary>
		/// Initializes a new instance of the <see cref="HostUnresponsiveException"/> class with a specified error message.
		/// </summary>
		/// <param name="message">A message that describes the error.</param>
		public HostUnresponsiveException(string message) : base(message) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="HostUnresponsiveException"/> class with serialized data.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo"/> that holds the serialized object data about the exception being thrown.</param>
		/// <param name="context">The <see cref="StreamingContext"/> that contains contextual information about the source or destination.</param>
		protected HostUnresponsiveException(SerializationInfo info, StreamingContext context) : base(info, context) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="HostUnresponsiveException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
		/// </summary>
		/// <param name="message">A message that describes the error.</param>
		/// <param name="innerException">The exception that is the cause of the current exception. If the innerException parameter is not a null reference (Nothing in Visual Basic), the current exception should be raised in a catch block that handles the inner exception.</param>
		public HostUnresponsiveException(string message, Exception innerException) : base(message, innerException) { }
	}
}
