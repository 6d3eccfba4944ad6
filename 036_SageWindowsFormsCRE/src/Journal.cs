/*
 * Holds the settings and outcome of one journal as plain get/set properties with no checks. The
 * wizard pages share one instance through the working set: JournalPageUIElement fills FilePath and
 * Settings, and FinishPageUIElement reads Status, FilePath and Settings.PrinterName to describe
 * where the log went.
 */
using System.Drawing.Printing;

using Sage.Business.CRE;

namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// Implements iJournal.
	/// </summary>
	public class Journal : IJournal
	{
		#region class variables
		private string _dataType = string.Empty;
		private string _title = string.Empty;
		private string _criteriaDescription = string.Empty;
		private string _filePath = string.Empty;
		/// <summary>
		/// Null for a file result; JournalPageUIElement clears it when the file option is chosen.
		/// </summary>
		private PrinterSettings _settings = null;
		/// <summary>
		/// Starts as Unknown, which FinishPageUIElement treats the same as a failed generation.
		/// </summary>
		private JournalStatus _status = JournalStatus.Unknown;
		#endregion
		#region Constructor
		/// <summary>
		/// Constructs an empty journal object.  
		/// </summary>
		public Journal()
		{
		}
		#endregion
		#region IJournal Members

		public string DataType
		{
			get
			{
				return _dataType;
			}
			set
			{
				_dataType = value;
			}
		}

		public string Title
		{
			get
			{
				return _title;
			}
			set
			{
				_title = value;
			}
		}

		public string FilePath
		{
			get
			{
				return _filePath;
			}
			set
			{
				_filePath = value;
			}
		}

		public PrinterSettings Settings
		{
			get
			{
				return _settings;
			}
			set
			{
				_settings = value;
			}
		}

		public string CriteriaDescription
		{
			get
			{
				return _criteriaDescription;
			}
			set
			{
				_criteriaDescription = value;
			}
		}

		public JournalStatus Status
		{
			get
			{
				return _status;
			}
			set
			{
				_status = value;
			}
		}

		#endregion
	}
}
