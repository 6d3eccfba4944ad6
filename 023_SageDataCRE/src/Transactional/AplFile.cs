/*
 * Reads an application list text file into a DataTable, with one row per application keyed by its
 * abbreviation. BaseTextFile.Load clears the table and passes the file reader to LoadFromStream.
 * For each non-blank line, the first token becomes the abbreviation. Later tokens are either flag
 * keywords that override the column defaults, or words of the application name. Saving is not
 * supported and throws.
 */
using System;
using System.Data;
using System.IO;
using System.Text;
using Sage.Configuration;

namespace Sage.Data.CRE.Transactional
{
	internal class AplFile : BaseTextFile
	{
		public const string APPL_ABBR = "APPL_ABBR";
		public const string APPL_NAME = "APPL_NAME";
		public const string SHOW = "SHOW";
		public const string BATCH_TOTALS = "BATCH_TOTALS";
		public const string UPDATES = "UPDATES";
		public const string EIS = "EIS";
		public const string USING_RLS = "USING_RLS";
		public const string IN_PARTIAL_WSI = "IN_PARTIAL_WSI";

		private DataColumn[] columns;

		public AplFile(): this("APL_TS_APPLICATIONS") { }

		public AplFile(string tableName) : this(tableName, "tsPath://Accounting.Miscellaneous/TS.APL") { }

		public AplFile(string tableName, string path) : base(tableName, path) 
		{
			columns = new DataColumn[] 
			{
				new DataColumn(APPL_ABBR, typeof(string)),
				new DataColumn(APPL_NAME, typeof(string)),
				new DataColumn(SHOW, typeof(bool)),
				new DataColumn(BATCH_TOTALS, typeof(bool)),
				new DataColumn(UPDATES, typeof(bool)),
				new DataColumn(EIS, typeof(bool)),
				new DataColumn(USING_RLS, typeof(bool)),
				new DataColumn(IN_PARTIAL_WSI, typeof(bool))
			};
			// The flags that are absent from a line keep these defaults, because NewRow fills them
			// in: SHOW and EIS start true, and the rest start false.
			columns[2].DefaultValue = true;
			columns[3].DefaultValue = false;
			columns[4].DefaultValue = false;
			columns[5].DefaultValue = true;
			columns[6].DefaultValue = false;
			columns[7].DefaultValue = false;

			SetTableSchema(columns);
			// Making APPL_ABBR the primary key requires abbreviations to be unique within the
			// loaded table.
			SetPrimaryKey(new DataColumn[] {columns[0]});
		}

		protected override void LoadFromStream(TextReader reader, DataTable table) 
		{
			string line;
			while ((line = reader.ReadLine()) != null)
			{
				DataRow row = table.NewRow();
				string lineTrim = line.Trim();
				if (lineTrim.Length == 0)
					continue;
				// Splitting on single separators turns runs of spaces or tabs into empty tokens,
				// which NextNonEmpty skips.
				string[] tokens = lineTrim.Split(new char[] {' ', '\t'});
				int index = 0;
				row[APPL_ABBR] = NextNonEmpty(tokens, ref index);
				// The second token always starts the name and is never tested as a flag.
				StringBuilder nameBuilder = new StringBuilder(NextNonEmpty(tokens, ref index));
				// build the app name from the rest of the tokens
				while (index < tokens.Length) {
					string token = NextNonEmpty(tokens, ref index);
					// Keywords are matched case-insensitively and can appear anywhere after the
					// name's first word. For example, "GL  General Ledger NO_SHOW use_rls" gives
					// name "General Ledger", SHOW false and USING_RLS true.
					switch (token.ToUpper())
					{
						case "NO_SHOW":
							row[SHOW] = false;
							break;
						case BATCH_TOTALS:
							row[BATCH_TOTALS] = true;
							break;
						case UPDATES:
							row[UPDATES] = true;
							break;
						// FULL_SCREEN is recognised only so that it is kept out of the name.
						case "FULL_SCREEN":
							break;
						case "NO_EIS":
							row[EIS] = false;
							break;
						case "USE_RLS":
							row[USING_RLS] = true;
							break;
						case IN_PARTIAL_WSI:
							row[IN_PARTIAL_WSI] = true;
							break;
						default:
							// Name words are rejoined with single spaces, so repeated whitespace
							// inside a name collapses.
							nameBuilder.Append(' ');
							nameBuilder.Append(token);
							break;
					}
				}
				row[APPL_NAME] = nameBuilder.ToString();
				table.Rows.Add(row);
			}
		}

		protected override void SaveToStream(TextWriter writer, DataTable table) 
		{
			throw new NotImplementedException("APL File Save To Stream");
		}

	}
}
