using System;
using System.Globalization;
using System.Windows.Forms;

using Syncfusion.Windows.Forms.Grid;
using Sage.Data.AOF;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Cell model for numeric edit cells.
	/// </summary>
	public class NumericEditCellModel : GridTextBoxCellModel
	{
        /// <summary>
        /// Paste context recorded by the model's PasteCellText event, so a validation error can
        /// name the pasted cell rather than the current cell.
        /// </summary>
        GridStyleInfo _currentCellPasteInfo = null;
        int _currentCellPasteRowIndex = -1;
        int _currentCellPasteColIndex = -1;

        public NumericEditCellModel(GridModel model) : base(model)
        {
            // Subscribes to the model's paste event, which supplies the paste context.
            model.PasteCellText += new GridPasteCellTextEventHandler(model_PasteCellText);
        }

        private void model_PasteCellText(object sender, GridPasteCellTextEventArgs e)
        {
            _currentCellPasteInfo = e.Style;
            _currentCellPasteRowIndex = e.RowIndex;
            _currentCellPasteColIndex = e.ColIndex;
        }

        /// <summary>
        /// The culture falls back to the application culture because Validate and Parse both read
        /// its number format.
        /// </summary>
        public override bool ApplyFormattedText(GridStyleInfo style, string text, int textInfo)
		{
            // used when the CultureInfo isn't passed in such as it created by the syn grid code
            if (style.CultureInfo == null)
                style.CultureInfo = new CultureInfo(Application.CurrentCulture.LCID);

            // this way we don't have to modify the syncfusion code
            Validate(style, ref text);

            // Always returns true: invalid input is reported by Validate throwing, never by
            // returning false.
            style.CellValue = GridCellValueConvert.Parse(text, style.CellValueType, style.CultureInfo.NumberFormat, style.Format);
			return true;
		}

        public override bool ApplyText(GridStyleInfo style, string text)
        {
            // used when the CultureInfo isn't passed in such as it created by the syn grid code
            if (style.CultureInfo == null)
                style.CultureInfo = new CultureInfo(Application.CurrentCulture.LCID);

            // this way we don't have to modify the syncfusion code
            Validate(style, ref text);
            return base.ApplyText(style, text);
        }

        public override string GetFormattedText(GridStyleInfo style, object value, int textInfo)
		{
            // used when the CultureInfo isn't passed in such as it created by the syn grid code
            if (style.CultureInfo == null)
                style.CultureInfo = new CultureInfo(Application.CurrentCulture.LCID);

            return NumericEditRenderer.FormatNumber(style, value);
		}

		public override string GetText(GridStyleInfo style, object value)
		{
            // used when the CultureInfo isn't passed in such as it created by the syn grid code
            if (style.CultureInfo == null)
                style.CultureInfo = new CultureInfo(Application.CurrentCulture.LCID);

            // The base text is formatted again by the renderer so display and edit text agree.
            return NumericEditRenderer.FormatNumber(style, base.GetText(style, value));
		}

		public override GridCellRendererBase CreateRenderer( GridControlBase control)
		{
			return new NumericEditRenderer(control, this);
		}

        /// <summary>
        /// Makes sure the user input doesn't exceed the fields maximum length and strips out unwanted characters
        /// </summary>
        /// <param name="style">style of the intended cell</param>
        /// <param name="text">string to check</param>
        private void Validate(GridStyleInfo style, ref string text)
        {
            string s = NumericEditRenderer.StripChars(style.CultureInfo.NumberFormat, text);

            int rowIndex = style.GetActiveGridView().CurrentCell.RowIndex;
            int colIndex = style.GetActiveGridView().CurrentCell.ColIndex;

            // When this style is the one recorded by the paste handler, errors name the pasted
            // cell.
            if (style.Equals(_currentCellPasteInfo))
            {
                rowIndex = _currentCellPasteRowIndex;
                colIndex = _currentCellPasteColIndex;
            }

            // Text with no usable character at all (for example "abc") fails here. Empty text
            // passes through.
            if (s.Length == 0 && text.Length != 0)
            {
                throw new GridRowColumnException(rowIndex,
                    colIndex,
                    string.Format(StringTable.GetString("InvalidCellValue"),
                    text,
                    NumericEditRenderer.GetMinimum(style),
                    NumericEditRenderer.GetMaximum(style)),
                    RowColumnException.MessageType.Fatal);
            }

            // validate the value
            text = s;
            // Steps run in this order: strip, remove the percent sign, then check with rounding.
            // Example in en-US: "12,5%" strips to "125%", then becomes "125".
            text = NumericEditRenderer.RemovePercentChar(text, style.CultureInfo.NumberFormat);
            NumericEditRenderer.CheckText(style, text, rowIndex, colIndex, true, true);

            // Reached only when the checks pass; after a failed check the recorded paste values
            // remain.
            ClearPasteValues();
        }

        private void ClearPasteValues()
        {
            _currentCellPasteInfo = null;
            _currentCellPasteRowIndex = -1;
            _currentCellPasteRowIndex = -1;
        }
	}
}
