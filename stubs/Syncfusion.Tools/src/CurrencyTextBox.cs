// Stand-in for Syncfusion.Windows.Forms.Tools.CurrencyTextBox (Syncfusion.Tools), as 008_HMDARAW
// uses it: a TextBox for one number that takes only digits (and one decimal separator when
// CurrencyDecimalDigits > 0), and on validation puts its value back between MinValue and
// MaxValue, written with CurrencyDecimalDigits decimals, CurrencyGroupSeparator and
// CurrencySymbol. Empty text reads back as NullString (the callers set Text = "" or ResetText()
// and then convert Text to a number); DecimalValue reads it as 0.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Tools
{
    /// <summary>
    /// Holds one currency amount as text: key presses other than control keys, digits, one decimal
    /// separator (only when decimals are kept) and a leading minus (only when MinValue is negative)
    /// are refused. On validation, or at EndInit, the text is read without its symbol and group
    /// separators, clamped to MinValue..MaxValue, rounded away from zero to CurrencyDecimalDigits
    /// and rewritten. Validation leaves the text as typed while BeginInit is open, and text that
    /// cannot be read counts as 0.
    /// </summary>
    public class CurrencyTextBox : NumericTextBox, ISupportInitialize
    {
        private bool _initializing;
        private int _decimalDigits = 2;
        private string _groupSeparator = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator;
        private string _symbol = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol;
        private decimal _minValue = decimal.MinValue;
        private decimal _maxValue = decimal.MaxValue;

        public Color BackGroundColor
        {
            get { return BackColor; }
            set { BackColor = value; }
        }

        // Kept only: a Windows Forms TextBox draws its own border in the system colour.
        public Color BorderColor { get; set; }

        public int CurrencyDecimalDigits
        {
            get { return _decimalDigits; }
            set { _decimalDigits = value; }
        }

        public string CurrencyGroupSeparator
        {
            get { return _groupSeparator; }
            set { _groupSeparator = value ?? ""; }
        }

        public string CurrencySymbol
        {
            get { return _symbol; }
            set { _symbol = value ?? ""; }
        }

        public decimal MinValue
        {
            get { return _minValue; }
            set { _minValue = value; }
        }

        public decimal MaxValue
        {
            get { return _maxValue; }
            set { _maxValue = value; }
        }

        public override string Text
        {
            get { return base.Text; }
            set { base.Text = string.IsNullOrEmpty(value) ? NullString : value; }
        }

        public decimal DecimalValue
        {
            get { return Parse(Text); }
            set { Text = Format(value); }
        }

        public void BeginInit()
        {
            _initializing = true;
        }

        public void EndInit()
        {
            _initializing = false;
            if (Text.Length > 0)
                Text = Format(Parse(Text));
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            string decimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            string kept = Text.Remove(SelectionStart, SelectionLength);
            bool accepted = char.IsControl(e.KeyChar) || char.IsDigit(e.KeyChar)
                || (_decimalDigits > 0 && e.KeyChar.ToString() == decimalSeparator && !kept.Contains(decimalSeparator))
                || (_minValue < 0 && e.KeyChar == '-' && SelectionStart == 0 && !kept.Contains("-"));
            if (!accepted)
                e.Handled = true;
            base.OnKeyPress(e);
        }

        protected override void OnValidating(CancelEventArgs e)
        {
            if (!_initializing)
                Text = Text.Length > 0 ? Format(Parse(Text)) : NullString;
            base.OnValidating(e);
        }

        private decimal Parse(string text)
        {
            string number = text ?? "";
            if (_symbol.Length > 0)
                number = number.Replace(_symbol, "");
            if (_groupSeparator.Length > 0)
                number = number.Replace(_groupSeparator, "");
            number = number.Trim();
            if (number.Length == 0 || number == NullString)
                return 0m;
            decimal value;
            return decimal.TryParse(number, NumberStyles.Number, CultureInfo.CurrentCulture, out value) ? value : 0m;
        }

        private string Format(decimal value)
        {
            value = Math.Round(Math.Min(Math.Max(value, _minValue), _maxValue), _decimalDigits, MidpointRounding.AwayFromZero);
            var format = (NumberFormatInfo)CultureInfo.CurrentCulture.NumberFormat.Clone();
            format.NumberGroupSeparator = _groupSeparator;
            format.NumberDecimalDigits = _decimalDigits;
            return _symbol + value.ToString("N", format);
        }
    }
}
