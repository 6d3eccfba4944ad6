using System;
using System.Data;
using System.Collections;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for CustomListHelper.
	/// </summary>
	internal class CustomListHelper
	{
		/// <summary>
		/// Removes rows whose Description was already seen, keeping the first; for example
		/// Descriptions A, B, A, C leave A, B, C. The table must have a Description column. Rows
		/// are removed after the scan because the row collection cannot change while it is
		/// enumerated.
		/// </summary>
		public static void SanitizeTable(DataTable table)
		{
			ArrayList discardRows = new ArrayList();
			ArrayList seenDescriptions = new ArrayList();
			foreach (DataRow r in table.Rows)
			{
				if (seenDescriptions.Contains(r[Constants.DESCRIPTION]))
					discardRows.Add(r);
				else
					seenDescriptions.Add(r[Constants.DESCRIPTION]);
			}

			foreach (DataRow r in discardRows)
			{
				table.Rows.Remove(r);
			}

		}//end method SanitizeTable()
	}//end class CustomListHelper
}//end namespace Sage.Windows.Forms.AOF
