/*
 * A COM-visible service that forwards formatting, description replacement, section, length and
 * custom-list requests to a FormatParser obtained from FormatParser.GetParser. Formatting calls go
 * to its Formatter, lookups to its Reader, saves to its Writer and section splitting to its
 * Section. Constructors get the parser with a final false argument, and Refresh and
 * RefreshWithPath replace it by calling again with true. Later calls then go through the new
 * parser.
 */
using System;
using System.Data;
using System.Text.RegularExpressions;
using System.Runtime.InteropServices;

namespace Sage.Business.CRE
{
	/// <summary>
	/// The fixed Guid and ProgId identify the class to COM clients; ClassInterfaceType.None exposes
	/// only the implemented interfaces, not a generated class interface.
	/// </summary>
	[ComVisible(true), Guid("7637CD7C-D0CA-4a7a-B861-BD431745EBE4")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("Sage.Business.CRE.FormattingService")]
	public sealed class FormattingService : IFormattingService
	{
		/// <summary>
		/// Each flag adds one letter in ModifyString(String, Modifier); NoroWrap is 0 and adds
		/// none, and PLURALIZE and InitCap have the same values as Pluralize and InitialCaps.
		/// </summary>
		[Flags]
		public enum Modifier
		{
			Pluralize =   1,
			UpperCase =   2,
			LowerCase =   4,
			InitialCaps = 8,
			FirstCaps =   16,
			// Names of other versions: NoroWrap changes nothing.
			NoroWrap = 0, PLURALIZE = Pluralize, InitCap = InitialCaps
		}

		private FormatParser _parser;

		public FormattingService()
		{
			_parser = FormatParser.GetParser(false);
		}

		public FormattingService(String accountingDataPath, String userId, String password)
		{
			_parser = FormatParser.GetParser(accountingDataPath, userId, password, false);
		}

		public FormattingService(Sage.Data.CRE.AccountingConnectionInfo connectionInfo)
		{
			_parser = FormatParser.GetParser(connectionInfo, false);
		}
		
		public String ReplaceDescriptions(String input)
		{
			return _parser.ReplaceDescriptions(input);
		}
	
		public String ReplaceRawDescriptions(String input)
		{
			// The input's percent markers are turned into delimiters first, so the same
			// description replacement can then handle it.
			String temp = _parser.ReplacePercentsWithDelims(input);
			return _parser.ReplaceDescriptions(temp);
		}
	
		public void Refresh()
		{
			_parser = FormatParser.GetParser(true);
		}
	
		public void RefreshWithPath(string accountingDataPath, string userId, string password)
		{
			_parser = FormatParser.GetParser(accountingDataPath, userId, password, true);
		}
	
		public String FormatText(String tableName, String fieldName, String input)
		{
			return _parser.Formatter.FormatText(tableName, fieldName, input);
		}
	
		public String FormatText(String tableName, String fieldName, String input, Int32 sectionNumber)
		{
			return _parser.Formatter.FormatText(tableName, fieldName, input, sectionNumber);
		}
	
		public String UnformatText(String tableName, String fieldName, String input)
		{
			return _parser.Formatter.UnformatText(tableName, fieldName, input);
		}
	
		public Boolean NeedsFormatting(String tableName, String fieldName)
		{
			return _parser.Formatter.NeedsFormatting(tableName, fieldName);
		}
	
		public DataTable GetCustomListForFieldCode(Int32 fieldCode)
		{
			return _parser.Reader.CustomListTable(fieldCode);
		}
	
		public DataTable GetCustomLists()
		{
			return _parser.Reader.CustomListTable();
		}
	
		public String GetSection(String tableName, String fieldName, Int32 sectionNum, String text)
		{
			return _parser.Section.GetSection(tableName, fieldName, sectionNum, text);
		}

		public Int32 GetSectionCount(String tableName, String fieldName)
		{
			return _parser.Section.GetSectionCount(tableName, fieldName);
		}

		public DataTable GetSections()
		{
			// Passing 0 for both values returns all accounting sections, with no filter applied.
			return _parser.Reader.SectionsTable(0, 0);
		}
	
		public DataTable GetSectionsForFieldCode(Int32 fieldCode)
		{
			// A section of 0 filters by field code only.
			return GetSectionsForFieldCode(fieldCode, 0);
		}
	
		public DataTable GetSectionsForFieldCode(Int32 fieldCode, Int32 section)
		{
			return _parser.Reader.SectionsTable(fieldCode, section);
		}

		public static String ModifyString(String input, string modifiers)
		{
			return FormatParser.ModifyString(input, modifiers);
		}
	
		public static String ModifyString(String input, Modifier modifiers)
		{
			// Letters are added in the fixed order P, U, L, I, F, whatever order the flags were
			// combined in. For example, UpperCase | Pluralize gives "PU", and 0 gives an empty
			// string.
			String temp = String.Empty;
			if ((modifiers & Modifier.Pluralize) == Modifier.Pluralize) temp += "P";
			if ((modifiers & Modifier.UpperCase) == Modifier.UpperCase) temp += "U";
			if ((modifiers & Modifier.LowerCase) == Modifier.LowerCase) temp += "L";
			if ((modifiers & Modifier.InitialCaps) == Modifier.InitialCaps) temp += "I";
			if ((modifiers & Modifier.FirstCaps) == Modifier.FirstCaps) temp += "F";
			return ModifyString(input, temp);
		}
	
		public void SaveCustomLists(DataTable dt)
		{
			_parser.Writer.SaveCustomLists(dt);
		}
	
		public void SaveSections(DataTable dt)
		{
			_parser.Writer.SaveSections(dt);
		}

		public Match TokenMatch(String input)
		{
			return FormatParser.TokenMatch(input);
		}

		public Int32 GetSectionLength(Int32 field, Int32 section)
		{
			return _parser.Reader.Length(field, section); 
		}

		public Int32 GetCustomLength(Int32 field, Int32 section)
		{
			// Passes true as the extra argument, while GetSectionLength uses the two-argument
			// overload.
			return _parser.Reader.Length(field, section, true);
		}

		public void Parse(String input, out Int32 field, out Int32 section)
		{
			_parser.Parse(input, out field, out section);
		}

	} // public sealed class FormattingService : IFormattingService
}
