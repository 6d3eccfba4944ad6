using System;
using System.Data;
using System.Security;
using Sage.Diagnostics;

namespace Sage.Data.CRE 
{
	/// <summary>Handles data exceptions.</summary>
	public class DataExceptionHandler : ExceptionHandler
	{
		/// <summary>Delegate type for error message reporting</summary>
		public delegate void ReportErrorHandler(string message, Exception ex);

		private ReportErrorHandler _reportError = null;

		/// <summary>
		/// Initializes a new instance of the DataExceptionHandler class.
		/// </summary>
		public DataExceptionHandler(ReportErrorHandler reportError)
		{
			_reportError = reportError;

			// Out-of-memory is shown modally without a custom handler; data, constraint and
			// security exceptions go to ReportError; anything else is rethrown.
			AddHandledException(new OutOfMemoryException().GetType(), Action.ShowModally, null);
			AddHandledException(new DataException().GetType(), Action.Custom, ReportError);
			AddHandledException(new ConstraintException().GetType(), Action.Custom, ReportError);
			AddHandledException(new SecurityException().GetType(), Action.Custom, ReportError);
			UnhandledExceptionAction(Action.Rethrow, null);
		}

		/// <summary>Report an error</summary>
		public void ReportError(Exception ex)
		{
			if (_reportError != null)
			{
				// The delegate is optional; with none set, errors are handled silently.
				string message = ex.Message;
				if (ex is Transactional.TSMarshalDataException)
				{
					Transactional.TSMarshalDataException tsEx = (Transactional.TSMarshalDataException)ex;
					message = tsEx.GetContext();
					// Joins context and message with ". " only when context is non-empty, for
					// example "Posting. Record locked".
					if (message != String.Empty) message += ". ";
					message += tsEx.Message;
				}
				_reportError(message, ex);
			}
		}

		/// <summary>
		/// Determine if a data exception can be handled, and how. 
		/// </summary>
		override protected bool CanHandleException(System.Exception ex, ref Action action, ref CustomHandler customHandler)
		{
			bool canHandle = false;
			action = Action.None;
			customHandler = null;

			// Transactional exceptions are decided here and never reach the base handler table.
			if (ex is Transactional.TSMarshalDataException)
			{
				Transactional.TSMarshalDataException tsEx = (Transactional.TSMarshalDataException)ex;
				if (tsEx != null)
				{
        switch (tsEx.GetErrorCode()) 
        { 
          // These are back-end engine errors returned in case of deadlock and
          // must be retried. They are not to be reported.
          case Transactional.tsErrorCodes.TS_ERRORCODE_DEADLOCK:
          case Transactional.tsErrorCodes.TS_ERRORCODE_LOCKTIMEOUT:
            // Leaves canHandle false with Action.None, so deadlock and lock-timeout errors go back
            // to the caller for retry instead of being reported.
            break;
          
          // default exception handling for these cases
          default:
            canHandle = true;
            action = Action.Custom;
            customHandler = ReportError;
            break;
        }
				}
			}
			else
			{
				canHandle = base.CanHandleException(ex, ref action, ref customHandler);
			}

			return canHandle;
		}
	}
}
