using System.Diagnostics;

namespace Sage.Common
{
    /// <summary>
    /// Elapsed-time timer: starts when made, Reset starts it again, Interval gives the time since.
    /// </summary>
    public class QueryPerfTimer
    {
        private Stopwatch _watch = Stopwatch.StartNew();

        public void Reset()
        {
            _watch.Reset();
            _watch.Start();
        }

        public string Interval
        {
            get { return string.Format("{0:0.000} ms", _watch.Elapsed.TotalMilliseconds); }
        }
    }
}
