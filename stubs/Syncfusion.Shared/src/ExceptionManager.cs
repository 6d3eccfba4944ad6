// Stand-in for Syncfusion.Windows.Forms.ExceptionManager (Syncfusion.Shared): the grids hand an
// exception caught while they save or validate a cell to whoever listens here; with no listener
// the caller lets it go on.
using System;

namespace Syncfusion.Windows.Forms
{
    public class ExceptionCatchedEventArgs : EventArgs
    {
        public ExceptionCatchedEventArgs(Exception exception)
        {
            Exception = exception;
        }

        public Exception Exception { get; }
    }

    public delegate void ExceptionCatchedEventHandler(object sender, ExceptionCatchedEventArgs e);

    public static class ExceptionManager
    {
        public static event ExceptionCatchedEventHandler ExceptionCatched;

        // True when a listener took the exception.
        public static bool RaiseExceptionCatched(object sender, Exception exception)
        {
            ExceptionCatchedEventHandler handler = ExceptionCatched;
            if (handler == null)
                return false;
            handler(sender, new ExceptionCatchedEventArgs(exception));
            return true;
        }
    }
}
