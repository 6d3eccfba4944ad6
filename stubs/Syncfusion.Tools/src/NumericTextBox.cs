// Stand-in for Syncfusion.Windows.Forms.Tools.NumericTextBox, DoubleTextBox, IntegerTextBox and
// MaskedEditBox (Syncfusion.Tools): TextBoxes for one number. NumericTextBox keeps the number
// format (decimal digits, group separator) and the text standing for "no value"; DoubleTextBox
// and IntegerTextBox take only the characters of a number of their kind and put the value back
// within MinValue..MaxValue when the box is left.
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Tools
{
    public class NumericTextBox : TextBox
    {
        private int _decimalDigits = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalDigits;
        private string _groupSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator;

        // The text the designer gives for "no value".
        public string NullString { get; set; } = "";

        public int NumberDecimalDigits
        {
            get { return _decimalDigits; }
            set { _decimalDigits = Math.Max(0, value); }
        }

        public string NumberGroupSeparator
        {
            get { return _groupSeparator; }
            set { _groupSeparator = value ?? ""; }
        }

        // The characters a number may hold: digits, one decimal separator (with decimals) and a
        // leading minus (when negative values are allowed).
        protected bool AcceptsChar(char c, bool decimals, bool negative)
        {
            string separator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            string kept = Text.Remove(SelectionStart, SelectionLength);
            return char.IsControl(c) || char.IsDigit(c)
                || (decimals && c.ToString() == separator && !kept.Contains(separator))
                || (negative && c == '-' && SelectionStart == 0 && !kept.Contains("-"));
        }

        // The number written in the box; null when it holds none.
        protected decimal? ParseNumber()
        {
            string number = Text;
            if (_groupSeparator.Length > 0)
                number = number.Replace(_groupSeparator, "");
            number = number.Trim();
            decimal value;
            if (number.Length == 0 || number == NullString || !decimal.TryParse(number, NumberStyles.Number, CultureInfo.CurrentCulture, out value))
                return null;
            return value;
        }

        protected string FormatNumber(decimal value, int decimals)
        {
            var format = (NumberFormatInfo)CultureInfo.CurrentCulture.NumberFormat.Clone();
            format.NumberGroupSeparator = _groupSeparator;
            format.NumberDecimalDigits = decimals;
            return value.ToString("N", format);
        }
    }

    public class DoubleTextBox : NumericTextBox
    {
        public double MinValue { get; set; } = double.MinValue;

        public double MaxValue { get; set; } = double.MaxValue;

        public double DoubleValue
        {
            get { return (double)(ParseNumber() ?? 0m); }
            set { Text = FormatNumber((decimal)value, NumberDecimalDigits); }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (!AcceptsChar(e.KeyChar, NumberDecimalDigits > 0, MinValue < 0))
                e.Handled = true;
            base.OnKeyPress(e);
        }

        protected override void OnValidating(CancelEventArgs e)
        {
            decimal? value = ParseNumber();
            if (value.HasValue)
                Text = FormatNumber((decimal)Math.Min(Math.Max((double)value.Value, MinValue), MaxValue), NumberDecimalDigits);
            else
                Text = NullString;
            base.OnValidating(e);
        }
    }

    public class IntegerTextBox : NumericTextBox
    {
        public IntegerTextBox()
        {
            NumberDecimalDigits = 0;
        }

        public long MinValue { get; set; } = long.MinValue;

        public long MaxValue { get; set; } = long.MaxValue;

        public long IntegerValue
        {
            get { return (long)(ParseNumber() ?? 0m); }
            set { Text = FormatNumber(value, 0); }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (!AcceptsChar(e.KeyChar, false, MinValue < 0))
                e.Handled = true;
            base.OnKeyPress(e);
        }

        protected override void OnValidating(CancelEventArgs e)
        {
            decimal? value = ParseNumber();
            if (value.HasValue)
                Text = FormatNumber(Math.Min(Math.Max(decimal.Truncate(value.Value), MinValue), MaxValue), 0);
            else
                Text = NullString;
            base.OnValidating(e);
        }
    }

    // A text box for masked input; the mask is kept only.
    public class MaskedEditBox : TextBox
    {
        public string Mask { get; set; } = "";
    }
}
