using System;
using System.Threading;

using Sage.Threading;

namespace Sage.Windows.Forms.CRE
{
    /// <summary>
    /// The thread runs the review page's GetCount and, being a foreground thread, keeps the process
    /// alive until the count finishes.
    /// </summary>
    [CLSCompliant(false)]
    public class CountThread : ThreadManager
    {
        public CountThread(object Object)
            : base(Object)
        {
        }
        /// <summary>
        /// Creates the count thread for the review page.
        /// </summary>
        /// <param name="Object">The review page element whose count method the thread runs</param>

        protected override void CreateThread(object Object)
        {
            ReviewPageUIElement reviewUIElement;

            // The argument must be a ReviewPageUIElement or this cast throws InvalidCastException.
            reviewUIElement = (ReviewPageUIElement)Object;
            _thread = new Thread(new ThreadStart(reviewUIElement.GetCount));
            _thread.Name = "Count";
            _thread.IsBackground = false;
        }
    }
}
