/*
 * Loads and saves the file-type list as a DataTable keyed on FILE_TYPE, by default TS.NAM under
 * the table name NAM_TS_FILE_TYPES. Each line holds a type code, a one-token description, then
 * keywords that set boolean columns and up to five free names stored in NAME_0 to NAME_4. The base
 * class handles file access; this class defines the schema and the line format.
 */
using System;
using System.Data;
using System.IO;
using System.Text;

namespace Sage.Data.CRE.Transactional
{
    internal class NamFile : BaseTextFile
    {
        public const string FILE_TYPE = "FILE_TYPE";
        public const string DESCRIPTION = "DESCRIPTION";
        public const string NO_DICTIONARY = "NO_DICTIONARY";
        public const string PRENAMED_ONLY = "PRENAMED_ONLY";
        public const string NAMED_ONLY = "NAMED_ONLY";
        public const string ALLOW_DIR_CHANGE = "ALLOW_DIR_CHANGE";
        public const string EXT_DISALLOW_DIR_CHANGE = "EXT_DISALLOW_DIR_CHANGE";
        public const string GLOBAL = "GLOBAL";
        public const string DLL_REQUIRED = "DLL_REQUIRED";
        public const string USING_RLS = "USING_RLS";
        public const string NO_SECURITY = "NO_SECURITY";
        public const string NUM_NAMES = "NUM_NAMES";
        public const string NAME_0 = "NAME_0";
        public const string NAME_1 = "NAME_1";
        public const string NAME_2 = "NAME_2";
        public const string NAME_3 = "NAME_3";
        public const string NAME_4 = "NAME_4";

        /// <summary>
        /// Ordinal of NAME_0 in the column array, so NAME_n is at 12 + n.
        /// </summary>
        public const int BASE_NAME_ORDINAL = 12;
        public const int MAX_NUM_NAMES = 5;

        private DataColumn[] columns;

        public NamFile()
            : this("NAM_TS_FILE_TYPES")
        {
        }

        public NamFile(string tableName)
            : this(tableName, "tsPath://Accounting.Miscellaneous/TS.NAM")
        {
        }

        public NamFile(string tableName, string path)
            : base(tableName, path)
        {
            int i;

            columns = new DataColumn[]
                          {
                              new DataColumn(FILE_TYPE, typeof (string)),
                              new DataColumn(DESCRIPTION, typeof (string)),
                              new DataColumn(NO_DICTIONARY, typeof (bool)),
                              new DataColumn(PRENAMED_ONLY, typeof (bool)),
                              new DataColumn(NAMED_ONLY, typeof (bool)),
                              new DataColumn(ALLOW_DIR_CHANGE, typeof (bool)),
                              new DataColumn(EXT_DISALLOW_DIR_CHANGE, typeof (bool)),
                              new DataColumn(GLOBAL, typeof (bool)),
                              new DataColumn(DLL_REQUIRED, typeof (bool)),
                              new DataColumn(USING_RLS, typeof (bool)),
                              new DataColumn(NO_SECURITY, typeof (bool)),
                              new DataColumn(NUM_NAMES, typeof (int)),
                              new DataColumn(NAME_0, typeof (string)),
                              new DataColumn(NAME_1, typeof (string)),
                              new DataColumn(NAME_2, typeof (string)),
                              new DataColumn(NAME_3, typeof (string)),
                              new DataColumn(NAME_4, typeof (string))
                          };
            // Columns 2 to 10 are the nine flags. They default to false, so the bool casts in
            // SaveToStream work for flags absent from a line.
            for (i = 2; i < 11; i++) columns[i].DefaultValue = false;

            SetTableSchema(columns);
            SetPrimaryKey(new DataColumn[] {columns[0]});
        }

        protected override void LoadFromStream(TextReader reader, DataTable table)
        {
            string line;

            while ((line = reader.ReadLine()) != null)
            {
                DataRow row = table.NewRow();
                string l = line.Trim();
                // Splitting on each space and tab yields empty strings between adjacent
                // separators; for example, "A  B" gives "A", "", "B".
                string[] tokens = l.Split(new char[] {' ', '\t'});
                int pos = 0;
                int num_names;
                string temp;

                row[FILE_TYPE] = NextNonEmpty(tokens, ref pos);
                row[DESCRIPTION] = NextNonEmpty(tokens, ref pos);

                num_names = 0;
                while (pos < tokens.Length)
                {
                    temp = NextNonEmpty(tokens, ref pos);
                    // Keywords match case-insensitively. GLOBAL also sets PRENAMED_ONLY and
                    // EXT_DISALLOW_DIR_CHANGE, and EXT_DISALLOW_DIRECTORY also sets PRENAMED_ONLY.
                    switch (temp.ToUpper())
                    {
                        case "PRENAMED":
                            row[PRENAMED_ONLY] = true;
                            break;
                        case "NAMED":
                            row[NAMED_ONLY] = true;
                            break;
                        case "NO_DCT":
                            row[NO_DICTIONARY] = true;
                            break;
                        case "DLL_REQ":
                            row[DLL_REQUIRED] = true;
                            break;
                        case "EXT_DISALLOW_DIRECTORY":
                            row[EXT_DISALLOW_DIR_CHANGE] = true;
                            row[PRENAMED_ONLY] = true;
                            break;
                        case "ALLOW_DIRECTORY":
                            row[ALLOW_DIR_CHANGE] = true;
                            break;
                        case "NO_SEC":
                            row[NO_SECURITY] = true;
                            break;
                        case "USE_RLS":
                            row[USING_RLS] = true;
                            break;
                        case GLOBAL:
                            row[GLOBAL] = true;
                            row[PRENAMED_ONLY] = true;
                            row[EXT_DISALLOW_DIR_CHANGE] = true;
                            break;
                        default:
                            // Any other token is a name, and names beyond five are dropped. A line
                            // "GLT General A B C D E F" keeps A to E and sets NUM_NAMES to 5.
                            if (num_names < MAX_NUM_NAMES) row[BASE_NAME_ORDINAL + num_names++] = temp;
                            break;
                    }
                }
                row[NUM_NAMES] = num_names;
                table.Rows.Add(row);
            }
        }

        /// <summary>
        /// Writes the type, the description and NUM_NAMES names, then one keyword per true flag in
        /// a fixed order. A line read and written back can change keyword order. GLOBAL comes back
        /// with the PRENAMED and EXT_DISALLOW_DIRECTORY it implied now written explicitly.
        /// </summary>
        protected override void SaveToStream(TextWriter writer, DataTable table)
        {
            foreach (DataRow row in table.Rows)
            {
                StringBuilder line = new StringBuilder();
                int names;

                line.AppendFormat("{0} {1}", row[FILE_TYPE], row[DESCRIPTION]);
                names = (int) row[NUM_NAMES];
                for (int n = 0; n < names; n++)
                {
                    line.Append(' ');
                    line.Append(row[BASE_NAME_ORDINAL + n]);
                }
                if ((bool) row[GLOBAL])
                {
                    line.Append(' ');
                    line.Append(GLOBAL);
                }
                if ((bool) row[NO_DICTIONARY])
                {
                    line.Append(' ');
                    line.Append("NO_DCT");
                }
                if ((bool) row[PRENAMED_ONLY])
                {
                    line.Append(' ');
                    line.Append("PRENAMED");
                }
                if ((bool) row[NAMED_ONLY])
                {
                    line.Append(' ');
                    line.Append("NAMED");
                }
                if ((bool) row[ALLOW_DIR_CHANGE])
                {
                    line.Append(' ');
                    line.Append("ALLOW_DIRECTORY");
                }
                if ((bool) row[EXT_DISALLOW_DIR_CHANGE])
                {
                    line.Append(' ');
                    line.Append("EXT_DISALLOW_DIRECTORY");
                }
                if ((bool) row[DLL_REQUIRED])
                {
                    line.Append(' ');
                    line.Append("DLL_REQ");
                }
                if ((bool) row[USING_RLS])
                {
                    line.Append(' ');
                    line.Append("USE_RLS");
                }
                if ((bool) row[NO_SECURITY])
                {
                    line.Append(' ');
                    line.Append("NO_SEC");
                }
                writer.WriteLine(line.ToString());
            }
        }
    }
}
