/*
 * Turns file paths and record types into upper-case table names that use only letters, digits and
 * underscores.
 */
using System;
using System.Text.RegularExpressions;

namespace Sage.Data.CRE.Transactional
{
	public sealed class TableNameServices
	{
		private static readonly Regex nameConverter = new Regex("[^A-Z_0-9]");
        private static readonly Regex underscoreCollapser = new Regex("__+");

        public static string ConvertName(string name)
        {
            string n = name.Trim().ToUpper();
            string newName = nameConverter.Replace(n, "_");
            string result = underscoreCollapser.Replace(newName, "_");    // Collapse multi- underscores to single underscores
            return result;
        }

        public static string GetTableName(string path, string recordType)
        {
            string fileName = System.IO.Path.GetFileNameWithoutExtension(path);
            string extension = System.IO.Path.GetExtension(path).Replace(".", "");
            // For example, "Jobs.dat" with record type "Cost Code" gives "DAT_Jobs_Cost Code",
            // which becomes "DAT_JOBS_COST_CODE". With no extension the name starts with "_".
            return ConvertName(string.Format("{0}_{1}_{2}", extension, fileName, recordType));
        }
    }
}
