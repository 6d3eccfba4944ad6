/*
 * Decides whether an exception should be shown to the user, reports it in an error message box if
 * so, and then traces it. HandleException runs InternalHandleException, which walks the
 * InnerException chain until it finds a data, constraint, security or marshal exception it
 * accepts. DebugOut then writes the whole chain and stack traces to Trace, and logs the exception
 * to the event log if it was not handled. Message texts and formats come from a lazily created
 * ResourceManager, and the last reported exception stays available through the Exception property.
 */
using System;
using System.Collections;
using System.Resources;
using System.Reflection;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;

using Sage.Data.CRE.Transactional;


using Sage.Diagnostics;

namespace Sage.Windows.Forms.CRE.Shared
{
	public class StandardExceptionHandler
	{
		public StandardExceptionHandler()
		{
			_caption = StringTable.GetString("DefaultMessageCaption");
		}

		public StandardExceptionHandler(string caption)
		{
			_caption = caption;
		}


		public bool HandleException(Exception ex)
		{
			bool bHandled = false;

			// The empty catch swallows any failure while reporting or tracing. If
			// InternalHandleException throws, DebugOut is skipped and false is returned; if only
			// DebugOut throws, the true from the first step still stands.
			try
			{
				bHandled = InternalHandleException(ex);
				bHandled = DebugOut(ex, bHandled);
			}
			catch{}


			return bHandled;
		}


		private bool InternalHandleException(Exception ex)
		{
			bool bHandled = false;

			// An OutOfMemoryException is neither reported nor searched for inner exceptions, so it
			// comes back unhandled and is logged.
			if (!ExceptionIsFatal(ex))
			{
				if (CanHandleException(ex))
				{
					ReportException(ex);	//display the error
					bHandled = true;

					// track the last exception handled to give
					// the client programmer an exception that
					// was handled by the handler.
					_handledException = ex;
				}
				else if (ex.InnerException != null)
				{
					// The recursion means the outermost acceptable exception in the chain is
					// reported. For example, a wrapper exception around a DataException shows the
					// DataException's message.
					bHandled = InternalHandleException(ex.InnerException);
				}
			}

			return bHandled;					
		}


		private void ReportException(Exception ex)
		{
			// Handled Exceptions are reported to the user via a message box
			string msg = ex.Message;

			//when an signalled tsMarshalDataException is handled, the exception information is appended to the message.
			if (ex is TSMarshalDataException)
			{
				TSMarshalDataException marshalException = (TSMarshalDataException)ex;

				string operation = marshalException.GetOperation();

				// Only a non-empty operation rebuilds the text; otherwise the plain Message is
				// shown.
				if (operation != null && operation.Length > 0)
				{
					string context = marshalException.GetContext();
				
					if (context != null && context.Length > 0)
					{
						msg = String.Format(StringTable.GetString("TSMarshalDataExceptionWithContextMessage"), operation, context, marshalException.Message);
					}
					else
					{
						msg = String.Format(StringTable.GetString("TSMarshalDataExceptionWithoutContextMessage"), operation, marshalException.Message);
					}
				}
			}

			MessageBox.Show(msg, _caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}


		private static bool CanHandleException(Exception ex)
		{
			bool bHandled = false;

			// Any data related exceptions, or security exceptions can be handled
			// Certain marshal exceptions are treated as link required errors,
			// and are not handled here.
			if (ex is TSMarshalDataException)
			{
				TSMarshalDataException tsex = (TSMarshalDataException)ex;
				if (tsex != null)
				{
					// The two connection codes leave the result false, so the caller goes on to
					// the inner exception instead of reporting this one.
					switch (tsex.GetErrorCode())
					{
						case tsErrorCodes.KErr_Connection_NotFound:
							break;

						case tsErrorCodes.KErr_Connection_LostUnhandled:
							break;

						default:
							bHandled = true;
							break;
					}
				}

			}
			else if (ex is System.Data.DataException || 
				ex is System.Data.ConstraintException ||
				ex is System.Security.SecurityException)
			{
				bHandled = true;
			}

			return bHandled;
		}

		private static bool ExceptionIsFatal(Exception ex)
		{
			return (ex is System.OutOfMemoryException);
		}

		private bool DebugOut(Exception ex, bool bHandled)
		{
			StringWriter wr = new StringWriter();

			// Exception header
			if (!bHandled)
			{
				wr.WriteLine(String.Format(StringTable.GetString("DebugOutUnhandledException"), GetType().Name));
			}
			else
			{
				wr.WriteLine(String.Format(StringTable.GetString("DebugOutHandledException"), GetType().Name));
			}
			
			wr.WriteLine();

			// Exception Details
			Stack stackTraces = new Stack();
			Exception exItem = ex;
			string sPrefix = "";
			// The first line gets no prefix, and every inner exception after it gets the
			// inner-exception prefix.
			while (exItem != null)
			{
				wr.WriteLine(String.Format(StringTable.GetString("DebugOutExceptionDetails"), sPrefix, exItem.GetType().Name, exItem.Message));
				if (exItem.StackTrace != null && exItem.StackTrace.Length > 0)
				{
					// Traces are pushed outermost first, so the popping loop below prints the
					// innermost exception's trace first.
					stackTraces.Push(exItem.StackTrace);
				}

				exItem = exItem.InnerException;

				if (sPrefix == string.Empty)
					sPrefix = StringTable.GetString("DebugOutInnerExceptionPrefix");
			}


			wr.WriteLine();
			wr.WriteLine("Stack Trace:");

			while (stackTraces.Count > 0)
			{
				wr.WriteLine(stackTraces.Pop().ToString());
			}


			// StackTrace
			StackTrace st = new StackTrace(true);
			wr.WriteLine();
			// This trace is the handler's own current call stack, captured with file information,
			// not the exception's stack.
			wr.WriteLine(StringTable.GetString("DebugOutExceptionStackDetailsHeader"));
			wr.WriteLine(st.ToString());

			System.Diagnostics.Trace.Write(wr.ToString());

			// write exception object to event log if unhandled.
			if (!bHandled)
				EventLogger.LogException(ex);

			// The flag is returned unchanged, so HandleException's result passes straight through
			// this step.
			return bHandled;
		}

		#region Properties

		private ResourceManager StringTable
		{
			get
			{
				// Created on first use, which can already happen in the default constructor.
				if (_resources == null)
				{
					_resources = new ResourceManager("Sage.Windows.Forms.CRE.Shared.StandardExceptionHandlerMessages", Assembly.GetExecutingAssembly());
				}

				return _resources;
			}
		}

		public Exception Exception
		{
			get
			{
				// Null until an exception has been reported. It is not cleared by later calls that
				// report nothing.
				return _handledException;
			}
		}

		#endregion


		#region Member variables and defaults
		private Exception _handledException = null;
		private string _caption;
		private ResourceManager _resources = null;
		#endregion
	}
}
