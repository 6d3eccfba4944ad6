/*
 * Declares the COM-visible contract for a text formatting service: description replacement,
 * refreshing, possibly from an accounting data path with credentials, and formatting or
 * unformatting of text per table and field, including numbered sections.
 */
using System;
using System.Runtime.InteropServices;
using Sage.Data.CRE;

namespace Sage.Business.CRE
{
	/// <summary>
	/// The fixed GUID is the interface identity registered COM clients bind to, so changing it
	/// breaks them.
	/// </summary>
	[Guid("C2BE1F9D-2447-466d-B428-827185B3D690")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[AutomationProxy(true)]
	[ComVisible(true)]
	public interface IFormattingService
	{
		string ReplaceDescriptions (string input);
		string ReplaceRawDescriptions (string input);
		
		void Refresh ();
		
		void RefreshWithPath (string accountingDataPath, string userId, string password);
		
		string FormatText (string tableName, string fieldName, string input);
		
		/// <summary>
		/// COM has no overloading, so type library export gives this overload a decorated name for
		/// automation callers.
		/// </summary>
		string FormatText (string tableName, string fieldName, string input,
		                   int sectionNumber);
		
		string UnformatText (string tableName, string fieldName, string input);
		
		string GetSection (string tableName, string fieldName, int sectionNum,
		                   string text);
		
		int GetSectionCount (string tableName, string fieldName);
		
		int GetSectionLength (int field, int section);
		
		int GetCustomLength (int field, int section);
	}

}
