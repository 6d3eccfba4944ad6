using System.IO;

namespace Sage.Data.File {
	/// <summary>
	/// Journal class keeps indented messages at 3 levels (Summary, Detail, Verbose).
	/// </summary>
	public class Journal
	{
		// internal data
		// journal string for messages
		private StringWriter _summary;
		/// <summary>
		/// Each writer receives every message at its own level and above, so Verbose is a superset
		/// of Detail, which is a superset of Summary.
		/// </summary>
		private StringWriter _detail;
		private StringWriter _verbose;

		// the current nesting levels
		private int _levelSummary;
		/// <summary>
		/// Each level has its own indent counter because a change at one level also shifts the
		/// deeper levels.
		/// </summary>
		private int _levelDetail;
		private int _levelVerbose;

		// const
		private const int NumSpacesPerLevel = 3;
		#region Constructor

		/// <summary>
		/// Constructs the object.
		/// </summary>
		public Journal()
		{
			_levelSummary = 0;
			_levelDetail = 0;
			_levelVerbose = 0;
			// Clear creates the writers. Clear does not reset the indent counters.
			Clear();
		}

		/// <summary>
		/// StreamWriter wrapper for writing a text msg to 3 levels: summary, detail, & verbose.
		/// </summary>
		/// <param name="s">Summary stream</param>
		/// <param name="msg">Message string</param>
		/// <param name="level">Indent level for formatting</param>
		private static void WriteLog(TextWriter s, string msg, int level)
		{
			// Each level indents 3 spaces, so level 2 gives 6 spaces.
			string spaces = string.Empty.PadLeft(level*NumSpacesPerLevel);
			s.WriteLine("{0}{1}", spaces, msg);
		}
		#endregion
		#region Accessors

		/// <summary>
		/// Clears or resets journal.
		/// </summary>
		public void Clear()
		{
			lock(this)
			{
				// close any currently opened journals
				if (_summary != null)
					_summary.Close();
				_summary = new StringWriter();
				if (_detail != null)
					_detail.Close();
				_detail = new StringWriter();
				if (_verbose != null)
					_verbose.Close();
				_verbose = new StringWriter();
			}
		}

		/// <summary>
		/// Increments level at which log messages are written to log.
		/// </summary>
		/// <param name="level">Journal Level</param>
		public void IncrementLevel(JournalLevel level)
		{
			lock(this)
			{
				switch (level)
				{
					case JournalLevel.Summary:
						// A Summary step also indents Detail and Verbose, which keeps their
						// nesting in line with Summary.
						_levelSummary += 1;
						_levelDetail += 1;
						_levelVerbose += 1;
						break;
					case JournalLevel.Detail:
						_levelDetail += 1;
						_levelVerbose += 1;
						break;
					case JournalLevel.Verbose:
						_levelVerbose += 1;
						break;
					default:
						break;
				}
			}
		}

		/// <summary>
		/// Decrements level at which log messages are written to log.
		/// </summary>
		/// <param name="level">Journal Level</param>
		public void DecrementLevel(JournalLevel level)
		{
			lock(this)
			{
				switch (level)
				{
					case JournalLevel.Summary:
						// Each counter stops at zero on its own, so extra decrements are ignored.
						if (_levelSummary > 0)
							_levelSummary -= 1;
						if (_levelDetail > 0)
							_levelDetail -= 1;
						if (_levelVerbose > 0)
							_levelVerbose -= 1;
						break;
					case JournalLevel.Detail:
						if (_levelDetail > 0)
							_levelDetail -= 1;
						if (_levelVerbose > 0)
							_levelVerbose -= 1;
						break;
					case JournalLevel.Verbose:
						if (_levelVerbose > 0)
							_levelVerbose -= 1;
						break;
					default:
						break;
				}
			}
		}
		#endregion
		#region Message send

		/// <summary>
		/// Writes Journal message to Journal levels below journalLevel used to format message.
		/// </summary>
        public void Message(string msg, JournalLevel level)
		{
			lock(this)
			{
				switch (level)
				{
					case JournalLevel.Summary:
						// A Summary message is written to all three logs, and a Detail message is
						// written to Detail and Verbose.
						WriteLog(_summary, msg, _levelSummary);
						WriteLog(_detail, msg, _levelDetail);
						WriteLog(_verbose, msg, _levelVerbose);
						break;
					case JournalLevel.Detail:
						WriteLog(_detail, msg, _levelDetail);
						WriteLog(_verbose, msg, _levelVerbose);
						break;
					case JournalLevel.Verbose:
						WriteLog(_verbose, msg, _levelVerbose);
						break;
					default:
						break;
				}
			}
		}

		/// <summary>
		/// Write an error message to detail and verbose logs.
		/// </summary>
		/// <param name="msg">Error message to write</param>
		public void Error(string msg)
		{
			lock(this)
			{
				// Errors skip the Summary log.
				WriteLog(_detail, msg, _levelDetail);
				WriteLog(_verbose, msg, _levelVerbose);
			}
		}
		#endregion
		#region Journal viewer calls
		/// <summary>
		/// Returns opened log string for Summary level.
		/// </summary>
		public string Summary
		{
			get
			{
				lock(this)
				{
					return _summary.ToString();
				}
			}
		}

		/// <summary>
		/// Returns opened log string for Detail level.
		/// </summary>
		public string Detail
		{
			get
			{
				lock(this)
				{
					return _detail.ToString();
				}
			}
		}

		/// <summary>
		/// Returns opened log string for Verbose level.
		/// </summary>
		public string Verbose
		{
			get
			{
				lock(this)
				{
					return _verbose.ToString();
				}
			}
		}
		#endregion
	}
}
