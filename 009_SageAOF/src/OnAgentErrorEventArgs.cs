using System;
using Sage.Diagnostics;


namespace Sage.AOF
{
	/// <summary>
	/// Summary description for OnAgentErrorEventArgs.
	/// </summary>
	public sealed class OnAgentErrorEventArgs : EventArgs
	{
        private Exception _error;
        private bool _errorHandled;
        private readonly WorkingSet _workingSet;

        /// <summary>
        /// Construct an instance to be passed to the OnAgentErrorEventHandler with the specified error reference.
        /// </summary>
        /// <remarks>
        /// This should <b>not</b> be called directly by clients. It exists as a public 
        /// method so that derived service framework classes can get access to the event 
        /// object.
        /// </remarks>
        /// <exception cref="System.ArgumentNullException">Thrown when a null <see cref="System.Exception"/> is passed into <paramref name="error"/> or 
        /// a null <see cref="WorkingSet"/> is passed into <paramref name="workingSet"/>.</exception>
        /// <param name="error">The <see cref="System.Exception"/> being reported by the event.</param>
        /// <param name="workingSet">The process context of the <see cref="IAgent"/> reporting the error.</param>
        public OnAgentErrorEventArgs(Exception error, WorkingSet workingSet)
        {
            ArgumentValidator.ValidateNonNullReference(error, "error", "OnAgentErrorEventArgs");
            ArgumentValidator.ValidateNonNullReference(workingSet, "workingSet", "OnAgentErrorEventArgs");

            // A new instance always starts as not handled, so each listener must opt in
            // explicitly.
            _errorHandled = false;
            _error = error;
            _workingSet = workingSet;
        }

        /// <summary>
        /// Gets/Sets a value indicating whether the error event has been fully handled by a listener.
        /// </summary>
        public bool ErrorHandled
        {
            get { return _errorHandled; }
            set { _errorHandled = value; }
        }

		/// <summary>
		/// Returns the working set for the Agent that threw the exception.
		/// </summary>
		public WorkingSet WorkingSet
		{
			get { return _workingSet;}
		}
		/// <summary>
		/// Returns the Exception generated so that the consumer of this event can determine what is going on.
		/// </summary>
		public Exception Error
		{
			get{ return _error;}
		}
	}
}
