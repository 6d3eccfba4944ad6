/*
 * Event argument types that carry a loose array of parameter objects, plus a subclass that also
 * carries the WorkerDelegate to run with them.
 */
using System;

namespace Sage.Business.Shared
{
    public class WorkerEventArgs : EventArgs
    {
        /// <summary>
        /// Stays null after the parameterless constructor; otherwise it holds the caller's array
        /// reference, not a copy.
        /// </summary>
        public object[] Parameters;

        public WorkerEventArgs()
        {
        }

        public WorkerEventArgs(object[] args)
        {
            Parameters = args;
        }
    }

    public class WorkerHandlerEventArgs : WorkerEventArgs
    {

        public WorkerDelegate WorkerDelegate;

        /// <summary>
        /// Leaves Parameters null.
        /// </summary>
        public WorkerHandlerEventArgs(WorkerDelegate workerDelegate)
        {
            this.WorkerDelegate = workerDelegate;
        }

        public WorkerHandlerEventArgs(WorkerDelegate workerDelegate, object[] args)
            : base(args)
        {
            this.WorkerDelegate = workerDelegate;
        }


    }
}
