using System;
using System.Runtime.Serialization;

namespace Sage.ServiceHost
{
	/// <summary>
	/// Exception thrown when a method call references a service that is not installed.
	/// </summary>
	[Serializable]
	public sealed class ServiceNotInstalledException : ServiceHostBaseException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceNotInstalledException"/> class.
		/// </summary>
		public ServiceNotInstalledException() { }

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceNotInstalledException"/> class with the given message.
		/// </summary>
		/// <param name="message">Message that explains the reason for the exception.</param>
		public ServiceNotInstalledException(string message) : base(message) { }


		/// <summary>
		/// Initializes an instance of the <see cref="ServiceNotInstalledException"/> class with the <see cref="SerializationInfo"/> and <see cref="StreamingContext"/>.
		/// </summary>
		/// <param name="info">The serialization information.</param>
		/// <param name="context">The streaming context.</param>
		ServiceNotInstalledException(SerializationInfo info, StreamingContext context) : base(info, context) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceNotInstalledException"/> class with the given message and inner exception.
		/// </summary>
		/// <param name="message">The error message.</param>
		/// <param name="innerException">The inner exception.</param>
		public ServiceNotInstalledException(string message, Exception innerException) : base(message, innerException) { }
	}
}
