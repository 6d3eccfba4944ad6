using System;
using System.Runtime.Serialization;

namespace Sage.ServiceHost
{
	/// <summary>
	/// Exception thrown when an exception occurs setting, getting or otherwise manipulating registry type information.
	/// </summary>
	[Serializable]
	public class TypeRegistryException : ServiceHostBaseException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="TypeRegistryException"/> class.
		/// </summary>
		public TypeRegistryException() { }

		/// <summary>
		/// Initializes a new instance of the <see cref="TypeRegistryException"/> class with a specified error message.
		/// </summary>
		/// <param name="message">The message describing the error.</param>
		public TypeRegistryException(string message) : base(message) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="TypeRegistryException"/> class with serialized data.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo"/> that holds the serialized object data about the exception being thrown.</param>
		/// <param name="context">The <see cref="StreamingContext"/> that contains contextual information about the source or destination.</param>
		protected TypeRegistryException(SerializationInfo info, StreamingContext context) : base(info, context) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="TypeRegistryException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
		/// </summary>
		/// <param name="message">A message that describes the error. </param>
		/// <param name="innerException">The exception that is the cause of the current exception. If the innerException parameter is not a null reference (Nothing in Visual Basic), the current exception should be raised in a catch block that handles the inner exception.</param>
		public TypeRegistryException(string message, Exception innerException) : base(message, innerException) { }
	}
}
