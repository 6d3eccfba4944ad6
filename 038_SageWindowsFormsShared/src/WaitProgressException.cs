using System;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

using Sage.Diagnostics;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// The exception thrown when a problem occurs within a wait progress operation
	/// </summary>
	[ComVisible(false), Serializable]
	public class WaitProgressException : LoggingBaseException
	{
		/// <summary>
		/// Source tag passed to the logging base by the message and inner-exception constructors
		/// only; the parameterless and serialization constructors leave it to the base class. The
		/// inner-exception constructor reads inner.Message before calling the base, so a null inner
		/// cannot be used.
		/// </summary>
		private const string SOURCE = "WaitProgress";

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the WaitProgressException class from serialized data.
		/// </summary>
		/// <param name="si">The serialized object data about the exception object throw</param>
		/// <param name="sc">Reserved.</param>
		protected WaitProgressException( System.Runtime.Serialization.SerializationInfo si, System.Runtime.Serialization.StreamingContext sc )
            : base( si, sc )
		{
		}

		/// <summary>
		/// Initializes a new instance of the WaitProgressException class.
		/// </summary>
		public WaitProgressException()
		{
		}

		/// <summary>
		/// Initializes a new instance of the WaitProgressException class.
		/// </summary>
		/// <param name="errorMsg">The error message produced by the thrown exception.</param>
		public WaitProgressException( String errorMsg ) : base( SOURCE, errorMsg )
		{
		}

		/// <summary>
		/// Initializes a new instance of the WaitProgressException class.
		/// </summary>
		/// <param name="inner">The inner exception.</param>
		public WaitProgressException( Exception inner ) : base( SOURCE, inner.Message, inner )
		{
		}

		#endregion
	}
}
