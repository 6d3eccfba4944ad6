using System;
using System.Diagnostics;
using System.Globalization;

namespace Sage.Diagnostics
{
	/// <summary>
	/// Times a piece of work from Start: TotalTime is the seconds since, Total writes them to the
	/// trace with a format ("took {0}"). Minutes timers are the long ones (reads, moves); both
	/// give seconds.
	/// </summary>
	public class PerfTimer
	{
		public enum OutputType
		{
			Trace,
			Minutes
		}

		private readonly OutputType _outputType;
		private readonly Stopwatch _watch = new Stopwatch();

		public PerfTimer(OutputType outputType)
		{
			_outputType = outputType;
		}

		public void Start()
		{
			_watch.Reset();
			_watch.Start();
		}

		public double TotalTime
		{
			get { return Math.Round(_watch.Elapsed.TotalSeconds, 3); }
		}

		public void Total(string format)
		{
			Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, format, TotalTime), "Sage " + _outputType);
		}
	}
}
