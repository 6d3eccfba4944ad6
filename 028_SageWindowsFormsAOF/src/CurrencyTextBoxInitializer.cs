using Sage.Data.CRE;
using Sage.Business.CRE;

using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.AOF 
{
	/// <summary>
	/// Initializes a CurrencyTextBox by setting 
	/// its DecimalDigits, whether or not Commas are used, it's
	/// max length and whether or not Print Zero matters.
	/// </summary>
	internal class CurrencyTextBoxInitializer : IControlInitializer
	{
		#region IControlInitializer Members

		/// <summary>
		/// Same rules as NumericInitializer but for CurrencyTextBox, whose properties carry
		/// currency names and a decimal MinValue.
		/// </summary>
		public bool Initialize(object c, IDataField field, FormattingService services)
		{
			if (field == null)
				return false;

			if (!(c is CurrencyTextBox))
				return false;

			CurrencyTextBox ctc = (CurrencyTextBox)c;
			ctc.CurrencyDecimalDigits = field.NumericDecimalPlaces;
			if (!field.NumericCommas)
				ctc.CurrencyGroupSeparator = "";
			if (!field.NumericSigned)
				ctc.MinValue = 0.0m;

			// note these are not the same for currency controls
			ctc.MaxLength = field.FieldLength;
			ctc.NullString = field.NumericPrintZero ? "0" : "";

			return true;
		}
		#endregion

	}
}
