using System.Drawing.Printing;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Status of a journal.
	/// </summary>
	public enum JournalStatus
	{
		NotStarted              = 0,
		SuccessfullyPrinted     = 1,
		SuccessfullySaved       = 2,
		FailedToPrint	        = 3,
		/// <summary>
		/// The numeric values 0 to 4 are explicit so stored or compared values stay stable.
		/// </summary>
		FiledToSave				= 4,
		// Names of other versions (036's wizard pages).
		Unknown = NotStarted, SentToPrinterSucceeded = SuccessfullyPrinted, SavedToFileSucceeded = SuccessfullySaved, GenerationFailed = FiledToSave
	}

	/// <summary>
	/// Defines a journal that can be saved to and printed.
	/// </summary>
	public interface IJournal
	{
		/// <summary>
		/// Printer settings used when the journal is printed.
		/// </summary>
		PrinterSettings Settings
		{
			get ;
			set ;
		}

		string FilePath
		{
			get ;
			set ;
		}

		string DataType
		{
			get ;
			set ;
		}

		string Title
		{
			get ;
			set ;
		}

		string CriteriaDescription
		{
			get ;
			set ;
		}

		JournalStatus Status
		{
			get ;
			set ;
		}
	}
}
