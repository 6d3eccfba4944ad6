using System.Windows.Forms;

using Sage.Data.CRE;
using Sage.Business.CRE;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Initializes vanilla winforms textboxes
	/// </summary>
	internal class TextBoxInitializer : IControlInitializer
	{
		#region IControlInitializer Members
		public bool Initialize(object c, IDataField field, FormattingService services)
		{
			if (field == null)
				return false;

			if (!(c is TextBox))
				return false;

			// don't need to resanitize the data here since the field does that for us below
			// in addressing the MaxLength and FieldLength problem
			TextBox tb = (TextBox)c;
			// Formatted and non-string fields are limited by display width; plain strings by
			// ColumnSize, the character length of the stored data.
			tb.MaxLength = (field.Formatted || field.DataType != typeof(string) ? field.DefaultWidth : field.ColumnSize);
			// Right alignment follows the field's AlphaRightJustify flag.
			tb.TextAlign = field.AlphaRightJustify ? HorizontalAlignment.Right : HorizontalAlignment.Left;

			return true;

		}
		#endregion

	}
}
