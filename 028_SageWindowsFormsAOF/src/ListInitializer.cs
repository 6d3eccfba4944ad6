/*
 * Binds a WinForms ListControl to a field's list. A ComboBox first gets its max length. The data
 * source then comes from the field's list data or, failing that, from a custom list fetched by
 * correspondence code, with Description as the display member. It returns false only for a null
 * field or a non-list control.
 */
using System.Data;
using System.Windows.Forms;

using Sage.Data.CRE;
using Sage.Business.CRE;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for ListInitializer.
	/// </summary>
	internal class ListInitializer : IControlInitializer
	{
		#region IControlInitializer Members
		public bool Initialize(object c, IDataField field, FormattingService services)
		{
			if (field == null)
				return false;

			if (!(c is ListControl))
				return false;
            
			ListControl lc = (ListControl)c;

			if (c is ComboBox)
			{
				((ComboBox)c).MaxLength = field.Formatted || field.DataType != typeof (string) ? field.DefaultWidth : field.ColumnSize;
			}

			// use the data already in the column (from a query?)
			if (field.ListData != null && field.ListData.Tables.Count > 0 && field.ListData.Tables[0].Rows.Count > 0)
			{
				lc.DataSource = field.ListData.Tables[0].Copy();
				lc.ValueMember = field.DataType == typeof(string) ? Constants.DESCRIPTION : Constants.ID;
				lc.DisplayMember = Constants.DESCRIPTION;
			}
			else if (field.CorrespondenceCode != 0)
			{
				DataTable dt = services.GetCustomListForFieldCode(field.CorrespondenceCode);
				if (dt != null)
				{
					// Duplicate descriptions are removed from the table the service returned, and
					// a copy of it is bound; an empty table is still bound.
					CustomListHelper.SanitizeTable(dt);

					lc.DataSource = dt.Copy();
					lc.ValueMember = field.DataType == typeof(string) ? Constants.DESCRIPTION : Constants.ID;
					lc.DisplayMember = Constants.DESCRIPTION;
				}
			}
		
			return true;

		}
		#endregion

	}
}
