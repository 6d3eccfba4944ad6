using System;
using System.Collections;

namespace Sage.Diagnostics
{
	/// <summary>
	/// Table of exception types and the action taken for each; types not in the table get the
	/// unhandled action. Action and CustomHandler are nested, so derived classes see them before
	/// System.Action.
	/// </summary>
	public class ExceptionHandler
	{
		/// <summary>
		/// What a handler does with an exception.
		/// </summary>
		public enum Action
		{
			None,
			ShowModally,
			Custom,
			Rethrow
		}

		public delegate void CustomHandler(Exception ex);

		private Hashtable _handled = new Hashtable();
		private Action _unhandledAction = Action.Rethrow;
		private CustomHandler _unhandledHandler = null;

		protected void AddHandledException(Type exceptionType, Action action, CustomHandler customHandler)
		{
			_handled[exceptionType] = new object[] { action, customHandler };
		}

		protected void UnhandledExceptionAction(Action action, CustomHandler customHandler)
		{
			_unhandledAction = action;
			_unhandledHandler = customHandler;
		}

		/// <summary>
		/// True with the registered action for the exception's exact type; otherwise false with
		/// the unhandled action.
		/// </summary>
		protected virtual bool CanHandleException(Exception ex, ref Action action, ref CustomHandler customHandler)
		{
			object[] entry = (object[])_handled[ex.GetType()];
			action = entry != null ? (Action)entry[0] : _unhandledAction;
			customHandler = entry != null ? (CustomHandler)entry[1] : _unhandledHandler;
			return entry != null;
		}
	}
}
