using Sage.Data.CRE;
using Sage.Business.CRE;

using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Initializes a NumericTextBox by setting 
	/// its DecimalDigits, whether or not Commas are used, it's
	/// max length and whether or not Print Zero matters.
	/// </summary>
	internal class NumericInitializer : IControlInitializer
	{
		#region IControlInitializer Members

		/// <summary>
		/// Returns false without metadata or for a non-NumericTextBox, so later initializers in the
		/// chain can try the control.
		/// </summary>
		public bool Initialize(object c, IDataField field, FormattingService services)
		{
			if (field == null)
				return false;

			if (!(c is NumericTextBox))
				return false;

			NumericTextBox ntc = (NumericTextBox)c;
			ntc.NumberDecimalDigits = field.NumericDecimalPlaces;
			if (!field.NumericCommas)
				ntc.NumberGroupSeparator = "";
			// Double and integer boxes carry their own MinValue types, so each is cast separately;
			// unsigned fields get a floor of zero.
			if (ntc is DoubleTextBox && !field.NumericSigned)
				((DoubleTextBox)ntc).MinValue = 0;
			if (ntc is IntegerTextBox && !field.NumericSigned)
				((IntegerTextBox)ntc).MinValue = 0l;

			// note these are not the same for numeric controls
			ntc.MaxLength = field.FieldLength;
			// NullString sets the text shown for a null value: "0" when zero is printed, blank
			// otherwise.
			ntc.NullString = field.NumericPrintZero ? "0" : "";

			return true;
		}
		#endregion

	}
}
