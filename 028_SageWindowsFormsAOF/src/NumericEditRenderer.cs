using System;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using Styles = Syncfusion.Styles;

using Syncfusion.Windows.Forms.Grid;
using Sage.Data.AOF;

namespace Sage.Windows.Forms.AOF
{
    /// <summary>
    /// renders the text of the currency type.  Most of its work will involve text formatting.
    /// </summary>
    public class NumericEditRenderer : GridTextBoxCellRenderer
    {
        #region Private Members
        /// <summary>
        /// used for checking the length of text string
        /// </summary>
        private static Regex _lengthChecker = new Regex(@"\A(?'minus'-{0,1})(?'before'[0-9]*)(?'period'\.{0,1})(?'after'[0-9]*)([ ]{0,1})(?'percent'%{0,1})\Z");
        /// <summary>
        /// Text captured on each accepted key press; TextBoxChanged restores it when the new text
        /// breaks a limit. Null until the first accepted key.
        /// </summary>
        private string _previousTextValue;
        #endregion

        #region Constructor

        public NumericEditRenderer(GridControlBase grid, GridCellModelBase cellBase)
            : base(grid, cellBase)
        {
        }

        #endregion

        #region Private methods
        /// <summary>
        /// Text that breaks a limit is reformatted with style.Format. Example: Format "N2" turns
        /// "1.234" into "1.23", and CheckText then checks the reformatted text.
        /// </summary>
        private static string Round(GridStyleInfo styleInfo, string text)
        {
            string originalText = text;
            if (!DoCheck(styleInfo, text, originalText, -1, -1, false))
                text = GetFormattedDouble(text, styleInfo).Replace(styleInfo.CultureInfo.NumberFormat.NumberGroupSeparator, "");
            return text;
        }

        /// <summary>
        /// Check text value constraints for it if has the right amount of the different digits
        /// </summary>
        /// <param name="before">any digits before</param>
        /// <param name="info">style info</param>
        /// <param name="text">text</param>
        /// <param name="displayText">the display text</param>
        /// <param name="rowIndex">row index of the cell</param>
        /// <param name="colIndex">column index of the cell</param>
        /// <param name="throwException">throw an exception</param>
        /// <returns>boolean indicating teh results</returns>
        private static bool CheckBeforeLength(Group before, GridStyleInfo info, string text, string displayText, int rowIndex, int colIndex, bool throwException)
        {
            bool result = true;

            // check before fails
            if (before.Value.Length > 0)
            {
                // CurrencyNumberDigits caps the digits before the separator. Example: with 5,
                // "12345" passes and "123456" fails. ".5" has no leading digits and always passes
                // here.
                if (info.CurrencyEdit.CurrencyNumberDigits < before.Value.Length)
                {
                    if (throwException)
                    {
                        throw new GridRowColumnException(rowIndex,
                            colIndex,
                            string.Format(StringTable.GetString("InvalidCellValue"),
                            displayText,
                            GetMinimum(info),
                            GetMaximum(info)),
                            RowColumnException.MessageType.Fatal);
                    }
                    else
                    {
                        result = false;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Check text value constraints for it if has the right amount of the different digits
        /// </summary>
        /// <param name="after">any digits after</param>
        /// <param name="info">style info</param>
        /// <param name="text">text</param>
        /// <param name="displayText">the display text</param>
        /// <param name="rowIndex">row index of the cell</param>
        /// <param name="colIndex">column index of the cell</param>
        /// <param name="throwException">throw an exception</param>
        /// <returns>boolean indicating teh results</returns>
        private static bool CheckAfterLength(Group after, GridStyleInfo info, string text, string displayText, int rowIndex, int colIndex, bool throwException)
        {
            bool result = true;

            if (after.Value.Length > 0)
            {
                // Decimals are capped by the culture's CurrencyDecimalDigits, not by style.Format.
                // Example: with 2, "1.234" fails.
                if (info.CultureInfo.NumberFormat.CurrencyDecimalDigits < after.Value.Length)
                {
                    if (throwException)
                    {
                        throw new GridRowColumnException(rowIndex,
                            colIndex,
                            string.Format(StringTable.GetString("InvalidCellValue"),
                            displayText,
                            GetMinimum(info),
                            GetMaximum(info)),
                            RowColumnException.MessageType.Fatal);
                    }
                    else
                    {
                        result = false;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Check text value constraints for it if has the right amount of the negative minus sign
        /// </summary>
        /// <param name="minus">has a minus sign</param>
        /// <param name="info">style info</param>
        /// <param name="text">text</param>
        /// <param name="displayText">the display text</param>
        /// <param name="rowIndex">row index of the cell</param>
        /// <param name="colIndex">column index of the cell</param>
        /// <param name="throwException">throw an exception</param>
        /// <returns>boolean indicating teh results</returns>
        private static bool CheckMinus(Group minus, GridStyleInfo info, string text, string displayText, int rowIndex, int colIndex, bool throwException)
        {
            bool result = true;

            // check minus fails
            if (minus.Value.Length > 0)
            {
                // A minus sign is allowed only when the minimum is negative, so a minimum of 0
                // rejects even "-0".
                if (info.ValidateValue.Minimum >= 0)
                {
                    if (throwException)
                    {
                        throw new GridRowColumnException(rowIndex,
                            colIndex,
                            string.Format(StringTable.GetString("InvalidCellValue"),
                            displayText,
                            GetMinimum(info),
                            GetMaximum(info)),
                            RowColumnException.MessageType.Fatal);
                    }
                    else
                    {
                        result = false;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// A count of zero or less gives an empty string.
        /// </summary>
        private static string Repeat(string s, int count)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < count; i++)
                sb.Append(s);
            return sb.ToString();
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Stripped text that ends up empty becomes "0", so base validation always sees a number.
        /// </summary>
        protected override bool OnValidate()
        {
            // used when the CultureInfo isn't passed in such as it created by the syn grid code
            if (this.StyleInfo.CultureInfo == null)
                this.StyleInfo.CultureInfo = new CultureInfo(Application.CurrentCulture.LCID);

            // this gets the numbers that we want
            ControlText = StripChars(this.StyleInfo.CultureInfo.NumberFormat, ControlText);

            // check to see if the current cell is a percent
            ControlText = RemovePercentChar(ControlText, this.StyleInfo.CultureInfo.NumberFormat);

            // if there's no number, leave the original text in there to return
            if (ControlText.Length == 0)
                ControlText = "0";

            return base.OnValidate();
        }

        /// <summary>
        /// Formatting method used to format the strings in cells
        /// </summary>
        /// <param name="style">style of the cell</param>
        /// <param name="cellValue">value to format.</param>
        /// <returns>formatted string</returns>
        public static string FormatNumber(GridStyleInfo style, object cellValue)
        {
            // A null value or style gives an empty string, and so does DBNull.
            if (cellValue != null && style != null)
            {
                string result = "";
                if (cellValue is int || cellValue is float || cellValue is double
                    || cellValue is short || cellValue is ushort
                    || cellValue is uint || cellValue is byte)
                {
                    result = GetFormattedDouble(cellValue, style);
                }
                else if (cellValue is string)
                {
                    try
                    {
                        string s = cellValue as string;
                        if (s.Length > 0)
                            result = GetFormattedDouble(cellValue, style);
                        else
                            result = "";
                    }
                    catch (Exception)
                    {
                        // probably have a minus sign or a decimal
                        string v = StripChars(style.CultureInfo.NumberFormat, (string)cellValue);
                        // A lone negative sign or decimal separator, as while typing, is kept as
                        // is. Anything else is formatted again, and a second failure reaches the
                        // caller.
                        if (v == style.CultureInfo.NumberFormat.NegativeSign || v == style.CultureInfo.NumberFormat.CurrencyDecimalSeparator)
                            result = v;
                        else
                            result = GetFormattedDouble(cellValue, style);
                    }

                }
                else if (!(cellValue is DBNull))
                {
                    result = GetFormattedDouble(cellValue, style);
                }

                return result;
            }
            return "";
        }


        /// <summary>
        /// Strips out everything that is not a number, decimal, negative or percent sign
        /// </summary>
        /// <param name="formattingInfo">number format</param>
        /// <param name="cellValue">text that is passed in</param>
        /// <returns>the stripped text</returns>
        public static string StripChars(NumberFormatInfo formattingInfo, string cellValue)
        {
            // Example in en-US: "$1,2-3.4.5%%" keeps "12-3.45%" and then becomes "-123.45%". Every
            // minus sign is kept, and they collapse into one leading sign, so "--5" gives "-5".
            string result = "";
            bool decimalShown = false;
            bool percentShown = false;

            // every char in the string must be a number or the decimal sign or the negative sign
            if (formattingInfo.NegativeSign.Length > 1)
                throw new ArgumentException(StringTable.GetString("BadNegativeSign"));

            if (formattingInfo.CurrencyDecimalSeparator.Length > 1)
                throw new ArgumentException(StringTable.GetString("BadDecimalSign"));

            // ignore anything that is not a number or negative or decimal
            foreach (char c in cellValue.ToCharArray())
            {
                if (char.IsNumber(c)
                    || c == formattingInfo.NegativeSign.ToCharArray(0, 1)[0]
                    || (c == formattingInfo.CurrencyDecimalSeparator.ToCharArray(0, 1)[0] && !decimalShown)
                    || (c == formattingInfo.PercentSymbol.ToCharArray(0, 1)[0] && !percentShown))
                    result += c;

                // The flag is set after the first separator is appended, so only that first one
                // survives.
                if (c == formattingInfo.CurrencyDecimalSeparator.ToCharArray(0, 1)[0])
                    decimalShown = true;

                if (c == formattingInfo.PercentSymbol.ToCharArray(0, 1)[0])
                    percentShown = true;
            }

            if (result.IndexOf(formattingInfo.NegativeSign) != -1)
            {
                // strip out the negative sign and stick it on the front
                result = result.Replace(formattingInfo.NegativeSign, "");
                result = string.Format("{0}{1}", formattingInfo.NegativeSign, result);
            }

            return result;
        }

        /// <summary>
        /// Passing -1 for rowIndex or colIndex means the current cell. displayText keeps the
        /// caller's text for error messages.
        /// </summary>
        public static bool CheckText(GridStyleInfo styleInfo, string text, int rowIndex, int colIndex, bool throwException, bool round)
        {
            // We need to keep the unadulterated text if our conversion fails as we display this to the user
            string displayText = text;

            // these are two constraint checks that syncfusion runs before our API.  They really don't apply in our environment
            text = text.Replace(",", "");
            // Literal commas are removed before this step.
            text = RemovePercentChar(text, styleInfo.CultureInfo.NumberFormat);

            // round numbers only if we actually need to
            if (round)
                text = Round(styleInfo, text);

            // Resolved here, and not in Round, so the error message names a real cell.
            if (rowIndex == -1)
                rowIndex = styleInfo.GetActiveGridView().CurrentCell.RowIndex;

            if (colIndex == -1)
                colIndex = styleInfo.GetActiveGridView().CurrentCell.ColIndex;

            return DoCheck(styleInfo, text, displayText, rowIndex, colIndex, throwException);
        }

        /// <summary>
        /// gets the minimum value possible for this type
        /// </summary>
        /// <param name="style">style of the control</param>
        /// <returns>minimum possible value</returns>
        public static string GetMinimum(GridStyleInfo style)
        {
            // Example: with 5 number digits and 2 decimal digits, this gives "-99999.99" when the
            // minimum is negative and "0.00" otherwise. With 0 decimal digits there is no
            // separator: "-99999" or "0". The separator is always '.'.
            if (style.ValidateValue.Minimum < 0)
                return string.Format("-{0}{1}{2}",
                    Repeat("9", style.CurrencyEdit.CurrencyNumberDigits),
                    (style.CultureInfo.NumberFormat.CurrencyDecimalDigits > 0) ? "." : "",
                    Repeat("9", style.CultureInfo.NumberFormat.CurrencyDecimalDigits));

            return string.Format("0{0}{1}",
                (style.CultureInfo.NumberFormat.CurrencyDecimalDigits > 0) ? "." : "",
                Repeat("0", style.CultureInfo.NumberFormat.CurrencyDecimalDigits));
        }

        /// <summary>
        /// Gets the maximum value possible for this type
        /// </summary>
        /// <param name="style">style of the control</param>
        /// <returns>maximum possible value</returns>
        public static string GetMaximum(GridStyleInfo style)
        {
            // With the same settings as the GetMinimum example, this gives "99999.99".
            return string.Format("{0}{1}{2}",
                Repeat("9", style.CurrencyEdit.CurrencyNumberDigits),
                (style.CultureInfo.NumberFormat.CurrencyDecimalDigits > 0) ? "." : "",
                Repeat("9", style.CultureInfo.NumberFormat.CurrencyDecimalDigits));
        }


        /// <summary>
        /// removes the % char for parsing, assumes it was already stripped out 
        /// </summary>
        /// <param name="text">text in the cell</param>
        /// <param name="info">number format</param>
        /// <returns>text in cell without the % symbol</returns>
        public static string RemovePercentChar(string text, NumberFormatInfo info)
        {
            // Trims only when the symbol was found: "5 %" becomes "5", but " 5 " stays unchanged.
            if (text.IndexOf(info.PercentSymbol) != -1)
            {
                text = text.Replace(info.PercentSymbol, "").Trim();
            }

            return text;
        }
        #endregion

        #region protected methods



        /// <summary>
        /// this just controls what the user will see after the edit is complete
        /// </summary>
        /// <param name="g">graphics</param>
        /// <param name="clientRectangle">client size</param>
        /// <param name="rowIndex">row index</param>
        /// <param name="colIndex">column index</param>
        /// <param name="style">style</param>
        protected override void OnDraw(Graphics g, Rectangle clientRectangle, int rowIndex, int colIndex, GridStyleInfo style)
        {
            try
            {
                // used when the CultureInfo isn't passed in such as it created by the syn grid code
                if (style.CultureInfo == null)
                    style.CultureInfo = new CultureInfo(Application.CurrentCulture.LCID);

                double d = 0;

                // Zero or unparsable text is shown as the NullString. This changes the passed
                // style's Text.
                if (style.Text.Length > 0)
                    d = Convert.ToDouble(RemovePercentChar(style.Text, GetNumberFormatFromStyle(style)));

                if (d == 0)
                    style.Text = style.CurrencyEdit.NullString;
            }
            catch
            {
                style.Text = style.CurrencyEdit.NullString;
            }

            // check to see if the text is negative
            if (style.Text.IndexOf(style.CultureInfo.NumberFormat.NegativeSign) != -1)
                style.TextColor = style.CurrencyEdit.NegativeColor;
            else
                style.TextColor = style.CurrencyEdit.PositiveColor;

            // Colour is chosen from the text after that substitution, so a NullString containing
            // the negative sign draws in NegativeColor.
            base.OnDraw(g, clientRectangle, rowIndex, colIndex, style);
        }

        #endregion

        /// <summary>
        /// Paste operation ensures that the proper amount of digits is pasted into the cells
        /// </summary>
        /// <returns>can paste operation be performed</returns>
        public override bool Paste()
        {
            // used when the CultureInfo isn't passed in such as it created by the syn grid code
            if (this.StyleInfo.CultureInfo == null)
                this.StyleInfo.CultureInfo = new CultureInfo(Application.CurrentCulture.LCID);

            // A scratch text box pastes the clipboard so its text can be checked before the real
            // paste.
            GridTextBoxControl t = new GridTextBoxControl(new GridTextBoxCellRenderer(this.StyleInfo.GetActiveGridView(), new GridTextBoxCellModel(this.StyleInfo.GetActiveGridView().Model)));
            t.Paste();

            // CheckText throws on a violation, and && short-circuits, so base.Paste runs only for
            // text that passes.
            return CheckText(this.StyleInfo, t.Text, -1, -1, true, true) && base.Paste();
        }

        /// <summary>
        /// This is called before the text changes.
        /// </summary>
        protected override void TextBoxChanged(object sender, EventArgs e)
        {
            // used when the CultureInfo isn't passed in such as it created by the syn grid code
            if (this.StyleInfo.CultureInfo == null)
                this.StyleInfo.CultureInfo = new CultureInfo(Application.CurrentCulture.LCID);

            // the user tried to break a sacred rule
            if (!CheckText(this.StyleInfo, this.TextBoxText, -1, -1, false, false))
            {
                // Restores the text from before the key press and moves the caret back one
                // position, over the rejected character. The base handler is skipped, so the
                // change is not passed on.
                int start = TextBoxControl.SelectionStart;
                int length = TextBoxControl.SelectionLength;

                // put back the original text
                this.TextBoxText = _previousTextValue;

                TextBoxControl.SelectionStart = start - 1;
                TextBoxControl.SelectionLength = length;
            }
            else
            {
                base.TextBoxChanged(sender, e);
            }
        }

        /// <summary>
        /// Makes sure the user isn't typing invalid characters and wipes out those they are.
        /// </summary>
        /// <param name="e">event args</param>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            // used when the CultureInfo isn't passed in such as it created by the syn grid code
            if (this.StyleInfo.CultureInfo == null)
                this.StyleInfo.CultureInfo = new CultureInfo(Application.CurrentCulture.LCID);

            // Control characters, such as backspace and paste shortcuts, always pass. Only the
            // first character of each symbol is compared. The minus key is accepted only when the
            // minimum is negative.
            if (char.IsControl(e.KeyChar)
                || char.IsNumber(e.KeyChar)
                || e.KeyChar == this.StyleInfo.CultureInfo.NumberFormat.CurrencyDecimalSeparator.ToCharArray()[0]
                || (e.KeyChar == this.StyleInfo.CultureInfo.NumberFormat.NegativeSign.ToCharArray()[0]
                && this.StyleInfo.ValidateValue.Minimum < 0))
            {
                // The snapshot is taken before the base handles the key; it is the text
                // TextBoxChanged puts back.
                _previousTextValue = this.TextBoxText;
                base.OnKeyPress(e);
            }
            else
            {
                // Marking the key handled drops the character.
                e.Handled = true;
            }
        }

        /// <summary>
        /// Helper method that grabs the correct number format 
        /// </summary>
        /// <param name="style">the style to use to grab the number information</param>
        /// <returns>NumberFormat information</returns>
        public static NumberFormatInfo GetNumberFormatFromStyle(GridStyleInfo style)
        {
            // A null style gives null. This fallback reads CultureInfo.CurrentCulture while the
            // others read Application.CurrentCulture; on the UI thread both are the thread's
            // culture.
            if (style == null)
                return null;

            // used when the CultureInfo isn't passed in such as it created by the syn grid code
            if (style.CultureInfo == null)
                style.CultureInfo = new CultureInfo(CultureInfo.CurrentCulture.LCID);

            return style.CultureInfo.NumberFormat;
        }
        /// <summary>
        /// Helper method that grabs the default format
        /// </summary>
        /// <param name="style">the style to use to grab the format information</param>
        /// <returns>format string</returns>
        public static string GetDefaultFormatFromStyle(GridStyleInfo style)
        {
            // "N" is used when the style is null or its Format is empty.
            string format = "N";

            if (style != null)
            {
                if (style.Format.Length > 0)
                    format = style.Format;
            }

            return format;
        }

        private static string GetFormattedDouble(object v, GridStyleInfo style)
        {
            string result = "";

            // strip out possibly percent symbol if the formatting wants it
            string s = RemovePercentChar(v.ToString(), style.CultureInfo.NumberFormat);

            double d = Convert.ToDouble(s);
            // "P" formatting multiplies by 100, so the value is divided first. Example: "25"
            // becomes 0.25, which formats as 25 percent. Only the exact format "P" (in any case)
            // is divided; "P2" is not.
            d = (style.Format.ToUpper() == "P") ? d / 100 : d;

            // Zero shows the NullString. A numeric NullString is formatted: "0" with Format "N2"
            // gives "0.00". A non-numeric one is shown as is, and an empty one gives "".
            if (d == 0)
            {
                try
                {
                    if (style.CurrencyEdit.NullString.Length > 0)
                    {
                        d = Convert.ToDouble(style.CurrencyEdit.NullString);
                        result = d.ToString(style.Format, style.CultureInfo.NumberFormat);
                    }
                    else
                    {
                        result = "";
                    }
                }
                catch
                {
                    result = style.CurrencyEdit.NullString;
                }
            }
            else
            {
                result = d.ToString(style.Format, style.CultureInfo.NumberFormat);
            }

            return result;
        }

        /// <summary>
        /// Check text value constraints for it if has the right amount of the different digits
        /// </summary>
        /// <param name="styleInfo">style info</param>
        /// <param name="text">text</param>
        /// <param name="displayText">the display text</param>
        /// <param name="rowIndex">row index of the cell</param>
        /// <param name="colIndex">column index of the cell</param>
        /// <param name="throwException">throw an exception</param>
        /// <returns>boolean indicating teh results</returns>
        private static bool DoCheck(GridStyleInfo styleInfo, string text, string displayText, int rowIndex, int colIndex, bool throwException)
        {
            // The pattern allows an optional leading '-', digits, at most one '.', digits, one
            // optional space and one optional '%'. Example: "-12.50 %" gives minus "-", before
            // "12" and after "50". "1-2" does not match.
            Match m = _lengthChecker.Match(text);
            // Stays false when the match fails and no exception is requested.
            bool result = false;

            if (m.Success)
            {
                Group minus = m.Groups["minus"];
                Group before = m.Groups["before"];
                Group period = m.Groups["period"];
                Group after = m.Groups["after"];
                Group percent = m.Groups["percent"];

                // put in reverse order so that the appropriate message is given back
                result = CheckMinus(minus, styleInfo, text, displayText, rowIndex, colIndex, throwException);
                // With throwException set, the first failing check throws, so a sign error is
                // reported before digit-count errors.
                result &= CheckBeforeLength(before, styleInfo, text, displayText, rowIndex, colIndex, throwException);
                result &= CheckAfterLength(after, styleInfo, text, displayText, rowIndex, colIndex, throwException);
            }
            else
            {
                if (throwException)
                {
                    throw new GridRowColumnException(rowIndex,
                        colIndex,
                        string.Format(StringTable.GetString("InvalidCellValue"),
                        displayText,
                        GetMinimum(styleInfo),
                        GetMaximum(styleInfo)),
                        RowColumnException.MessageType.Fatal);
                }
            }

            return result;
        }
    }
}
