using System.Drawing.Printing;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Summary description for IJournalService.
	/// </summary>
	public interface IJournalService
	{
		#region Print
		/// <summary>
		/// Prints the document using the specified printer settings.
		/// </summary>
		/// <param name="settings">specifies the printer to use</param>
		void Print(PrinterSettings settings);
		#endregion

		#region string SaveToFile(string path, bool renameWhenInUse);
		/// <summary>
		/// saves the document to the file
		/// </summary>
		/// <param name="path">file path where to save</param>
		/// <param name="renameWhenInUse">
		/// if true and if the file is open for reading then the service renames the old file before writing a new one
		/// if false the service will try to rewrite the file
		/// </param>
		/// <returns>path to the file where the report was finally saved</returns>
		string SaveToFile(string path, bool renameWhenInUse);
		#endregion

		#region PageWidthInCharacters
		/// <summary>
		/// sets page width in characters
		/// </summary>
		int PageWidthInCharacters	{set;}
		#endregion

		#region void AddHeader(ISection section);
		/// <summary>
		/// adds a header to the document
		/// header is printed on top of each page
		/// </summary>
		/// <param name="section">section to print as header of the document</param>
		void AddHeader(ISection section);
		#endregion

		#region void AddFooter(ISection section);
		/// <summary>
		/// adds a footer to the document
		/// footer is printed on bottom of each page
		/// </summary>
		/// <param name="section">section to print as footer of the document</param>
		void AddFooter(ISection section);
		#endregion

		#region AddSection
		/// <summary>
		/// adds a section to the body of document
		/// </summary>
		/// <param name="section">section to add to the body of document</param>
		void AddSection(ISection section);
		#endregion
	}
}
