using System;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;

namespace Sage.Business.Shared.GovernmentFields
{
  #region GovernmentFieldValidationException Class

  /// <summary>
  /// The exception type that will be thrown when the business layer
  /// fails to validate content on the GovernmentFields of any object.
  /// </summary>
  [ComVisible(false)]
  public class GovernmentFieldValidationException : Exception
  {
    /// <summary>
    /// Initializes a new instance of the GovernmentFieldValidationException class.
    /// </summary>
    public GovernmentFieldValidationException()
    {
    }

    /// <summary>
    /// Initializes a new instance of the GovernmentFieldValidationException class
    /// with the specified error message.
    /// </summary>
    /// <param name="message">The message that describes the error.</param>
    public GovernmentFieldValidationException( string message )
      : base( message )
    {
    }

    /// <summary>
    /// Initializes a new instance of the GovernmentFieldValidationException class
    /// with the specified error message and inner Exception.
    /// </summary>
    /// <param name="message">The message that describes the error.</param>
    /// <param name="innerException">
    /// The exception that is the cause of this Exception.
    /// </param>
    public GovernmentFieldValidationException( string message, Exception innerException )
      : base( message, innerException )
    {
    }

    /// <summary>
    /// Initializes a new instance of the GovernmentFieldValidationException class
    /// with serialized data.
    /// </summary>
    /// <param name="info">
    /// The data needed to serialize or deserialize an object. 
    /// </param>
    /// <param name="context">
    /// Describes the source and destination of a serialized stream.
    /// </param>
    protected GovernmentFieldValidationException( SerializationInfo info, StreamingContext context )
      : base( info, context )
    {
    }
  }

  #endregion
}
