/*
 * Reads an interface list text file into a DataTable keyed by source and destination application.
 * The whole file is matched against a multiline regex, and each matching line becomes one row.
 * Lines that do not match are skipped without error. Saving throws.
 */
using System;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using Sage.Configuration;

namespace Sage.Data.CRE.Transactional
{
	internal class DstFile : BaseTextFile
	{
		public const string SOURCE_APPL = "SOURCE_APPL";
		public const string DESTINATION_APPL = "DESTINATION_APPL";
		public const string DESTINATION_NAME = "DESTINATION_NAME";
		public const string INSTALLATION_REQUIRED = "INSTALLATION_REQUIRED";
		public const string ACTIVATION_REQUIRED = "ACTIVATION_REQUIRED";
		public const string CREATE_ENTRIES = "CREATE_ENTRIES";
		public const string UPDATE_TYPE = "UPDATE_TYPE";
		public const string SHOW_INTERFACE = "SHOW_INTERFACE";

		/// <summary>
		/// The expected line is a two-character source code, then four Y/N flags and one A/M/E
		/// code, then a show flag, a two-character destination code and the name. For example, "GL
		/// Y N Y M Y AP Accounts Payable" gives source GL, install true, activate false, create
		/// true, update 2, show true, destination AP.
		/// </summary>
		private const string pattern =	"^(?<src_app>\\w{2})\\s+(?<install_req>Y|N)\\s+(?<activate_req>Y|N)\\s+(?<create_req>Y|N)"
			+ "\\s+(?<update_type>A|M|E)\\s+(?<show>Y|N)\\s+(?<dest_app>\\w{2})\\s+(?<dest_name>.*)$";
		private static Regex s_regex = new Regex(pattern, RegexOptions.Compiled | RegexOptions.Multiline | RegexOptions.IgnoreCase);
		private DataColumn[] columns;

		public DstFile() : this("DST_TS_INTERFACES") { }

		public DstFile(string tableName) : this(tableName, "tsPath://Accounting.Miscellaneous/TS.DST") { }

		public DstFile(string tableName, string namPath) : base(tableName, namPath) 
		{
			columns = new DataColumn[]
			{
				new DataColumn(SOURCE_APPL, typeof(string)),
				new DataColumn(DESTINATION_APPL, typeof(string)),
				new DataColumn(DESTINATION_NAME, typeof(string)),
				new DataColumn(INSTALLATION_REQUIRED, typeof(bool)),
				new DataColumn(ACTIVATION_REQUIRED, typeof(bool)),
				new DataColumn(CREATE_ENTRIES, typeof(bool)),
				new DataColumn(UPDATE_TYPE, typeof(int)),
				new DataColumn(SHOW_INTERFACE, typeof(bool))
			};
			columns[3].DefaultValue = false;
			columns[4].DefaultValue = false;
			columns[5].DefaultValue = false;
			columns[7].DefaultValue = false;

			SetTableSchema(columns);
			// Source and destination together form the key, so one source can feed several
			// destinations.
			SetPrimaryKey(new DataColumn[] {columns[0], columns[1]});
		}

		private bool ParseYN(string value)
		{
			// The regex admits only Y or N, so this amounts to a case-insensitive test for Y.
			return ((value.ToUpper() == "Y") ? true : false);
		}

		/// <summary>
		/// Maps A to 1, M to 2 and E to 3. Any other value falls back to 1.
		/// </summary>
		private int ParseAME(string value)
		{
			value = value.ToUpper();
			if (value == "A")
				return 1;
			if (value == "M")
				return 2;
			if (value == "E")
				return 3;

			return 1;
		}

		protected override void LoadFromStream(TextReader reader, DataTable table)
		{
			MatchCollection matches = s_regex.Matches(reader.ReadToEnd());
			foreach (Match rx in matches)
			{
				DataRow row = table.NewRow();
				row[SOURCE_APPL] = rx.Groups["src_app"].Value;
				row[DESTINATION_APPL] = rx.Groups["dest_app"].Value;
				// With Multiline, $ matches before "\n" but not before "\r". The trim therefore
				// removes a trailing carriage return or spaces from the name.
				row[DESTINATION_NAME] = rx.Groups["dest_name"].Value.TrimEnd();
				row[INSTALLATION_REQUIRED] = ParseYN(rx.Groups["install_req"].Value);
				row[ACTIVATION_REQUIRED] = ParseYN(rx.Groups["activate_req"].Value);
				row[CREATE_ENTRIES] = ParseYN(rx.Groups["create_req"].Value);
				row[UPDATE_TYPE] = ParseAME(rx.Groups["update_type"].Value);
				row[SHOW_INTERFACE] = ParseYN(rx.Groups["show"].Value);
				table.Rows.Add(row);
			}
		}

		protected override void SaveToStream(TextWriter writer, DataTable table) 
		{
			throw new NotImplementedException("DST File Save To Stream");
		}
	}
}
