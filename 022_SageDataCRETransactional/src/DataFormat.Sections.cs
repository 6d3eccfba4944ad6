/*
 * Section rows come from the folder's control tables on every call, sorted by SECTION.
 * UnformatField turns any input into fixed-width sections. FormatField and GetSection first pass
 * their input through UnformatField and then cut the result back into sections with Parts, so
 * formatted and unformatted input give the same output.
 */
using System;
using System.Data;
using System.Text;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Formats a sectioned field (e.g. an account number) by the folder's section rules
	/// (CTL_TS_SECTIONS: FLDCODE, SECTION, CSLEN, CNPUNCT, CNTRJ, CNTCAP). Unformatted text is the
	/// sections in order, each padded to its length (right-justified if CNTRJ, upper case if
	/// CNTCAP); formatted text is the trimmed sections joined by each section's punctuation.
	/// sectionnumber limits the sections used (0: all).
	/// </summary>
	public sealed partial class DataFormat
	{
		private static DataRow[] Sections(IVirtualDataFolder folder, int fieldcode, int sectionnumber)
		{
			DataRow[] rows = ((DataFolder)folder).Sections("CTL_TS_SECTIONS").Select("FLDCODE = " + fieldcode, "SECTION");
			// A sectionnumber at or beyond the row count keeps all rows: with 3 sections, a
			// sectionnumber of 5 uses all 3.
			if (sectionnumber > 0 && sectionnumber < rows.Length)
				Array.Resize(ref rows, sectionnumber);
			return rows;
		}

		private static string[] Parts(DataRow[] sections, string unformatted)
		{
			string[] parts = new string[sections.Length];
			int at = 0;
			for (int i = 0; i < sections.Length; i++)
			{
				int len = Convert.ToInt32(sections[i]["CSLEN"]);
				// A string shorter than the layout leaves its trailing parts empty: lengths 3 and
				// 2 over "AB" give "AB" and "".
				parts[i] = at < unformatted.Length ? unformatted.Substring(at, Math.Min(len, unformatted.Length - at)).Trim() : "";
				at += len;
			}
			return parts;
		}

		public String FormatField(IVirtualDataFolder folder, int fieldcode, int sectionnumber, string data)
		{
			DataRow[] sections = Sections(folder, fieldcode, sectionnumber);
			string[] parts = Parts(sections, UnformatField(folder, fieldcode, sectionnumber, data));
			StringBuilder text = new StringBuilder();
			for (int i = 0; i < parts.Length; i++)
			{
				text.Append(parts[i]);
				if (i < parts.Length - 1)
					text.Append(Convert.ToString(sections[i]["CNPUNCT"]).Trim());
			}
			return text.ToString();
		}

		public String UnformatField(IVirtualDataFolder folder, int fieldcode, int sectionnumber, string data)
		{
			DataRow[] sections = Sections(folder, fieldcode, sectionnumber);
			// With no section rules, data passes through unchanged, while FormatField then returns
			// "" because Parts gets no sections.
			if (sections.Length == 0)
				return data;
			StringBuilder text = new StringBuilder();
			int at = 0;
			for (int i = 0; i < sections.Length; i++)
			{
				int len = Convert.ToInt32(sections[i]["CSLEN"]);
				string punct = Convert.ToString(sections[i]["CNPUNCT"]).Trim();
				// When IsFormatted accepts the input, a section ends at its next punctuation;
				// otherwise, and for the last section, it ends after CSLEN characters. For
				// example, lengths 3 and 4 with "-" turn "12-AB" into "12 AB  ".
				int end = !IsFormatted(data) || punct == "" || i == sections.Length - 1 || data.IndexOf(punct, at) < 0 ? Math.Min(at + len, data.Length) : data.IndexOf(punct, at);
				string part = at < end ? data.Substring(at, end - at).Trim() : "";
				at = end + (IsFormatted(data) && punct != "" && end < data.Length && data.Substring(end).StartsWith(punct) ? punct.Length : 0);
				if (Convert.ToBoolean(sections[i]["CNTCAP"]))
					part = part.ToUpper();
				text.Append(Convert.ToBoolean(sections[i]["CNTRJ"]) ? part.PadLeft(len) : part.PadRight(len));
			}
			return text.ToString();
		}

		public String GetSection(IVirtualDataFolder folder, int fieldcode, int sectionnumber, int section, string data)
		{
			string[] parts = Parts(Sections(folder, fieldcode, sectionnumber), UnformatField(folder, fieldcode, sectionnumber, data));
			// section counts from 1; a value out of range gives "".
			return section >= 1 && section <= parts.Length ? parts[section - 1] : "";
		}

		public short GetNumSections(IVirtualDataFolder folder, int fieldcode)
		{
			return (short)Sections(folder, fieldcode, 0).Length;
		}
	}
}
