/*
 * Provides a Syncfusion grid cell type whose text follows a mask, a helper that saves and restores
 * a form's position and size, and a designer extender that fills combo boxes with month names. In
 * the cell model, `#` stands for one digit, every other mask character is a literal, and `;`
 * separates alternative formats. Text typed by the user is checked against these formats, with
 * literals stripped out when the clip mode excludes them. When the cell is displayed, literals are
 * inserted back around the stored value. The renderer blocks keystrokes that fit no format, and it
 * turns save failures into the same format message the model builds.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Runtime.Serialization;
using System.Text.RegularExpressions;
using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Grid cell model that converts between the masked display text and the raw cell value, using
	/// static helpers that each re-read the style's mask.
	/// </summary>
	public class FormattedTextBoxGridCellModel : GridTextBoxCellModel 
	{
		/// <summary>
		/// IsLiteral treats any character missing from this string as a literal, so `#` is the only
		/// placeholder.
		/// </summary>
		private const string AllFormatChars = "#";
		public FormattedTextBoxGridCellModel(GridModel grid) : base(grid) { }
		protected FormattedTextBoxGridCellModel(SerializationInfo info, StreamingContext context) : base(info, context) { }

		public override GridCellRendererBase CreateRenderer(GridControlBase control)
		{
			return new FormattedTextBoxGridCellRenderer(control, this);
		}

		public override string GetFormattedText(GridStyleInfo style, object value, int textInfo)
		{
			return Format(style, value);
		}

		public override string GetText(GridStyleInfo style, object value)
		{
			return Format(style, value);
		}

		/// <summary>
		/// A textInfo of 1 makes invalid text throw a FormatException carrying the user-facing
		/// message. Any other textInfo just returns false.
		/// </summary>
		public override bool ApplyFormattedText(GridStyleInfo style, string text, int textInfo)
		{
			if (!ValidText(style, text))
			{
				if (1 == textInfo)
					throw new FormatException(GetFormatErrorMessage(style));
				return false;
			}
			// An empty entry in a non-string cell is stored as 0. This pairs with Format, which
			// shows 0 as blank in Numeric usage mode.
			if (text.Length == 0 && style.CellValueType != typeof(string))
			{
				style.CellValue = 0;
				return true;
			}
			return base.ApplyFormattedText(style, Unformat(style, text), textInfo);
		}

		public override bool ApplyText(GridStyleInfo style, string text)
		{
			if (!ValidText(style, text))
				return false;
			if (text.Length == 0 && style.CellValueType != typeof(string))
			{
				style.CellValue = 0;
				return true;
			}
			return base.ApplyText(style, Unformat(style, text));
		}

		/// <summary>
		/// A text whose length equals the placeholder count of the first format is checked as
		/// unformatted, with literals skipped. A text whose length equals the full length of some
		/// format is checked as formatted. Any other length is rejected. With mask "##-##", both
		/// "1234" and "12-34" pass.
		/// </summary>
		private static bool ValidText(GridStyleInfo style, string text)
		{
			if (text.Length == 0 || style.MaskEdit.Mask.Length == 0)
				return true;
			bool valid = false;
			if (text.Length == GetUnformattedLength(style))
				valid = ValidText(style, text, true);
			else
				if (ValidFormattedLength(style, text))
					valid = ValidText(style, text, false);
			return valid;
		}

		private static bool ValidText(GridStyleInfo style, string text, bool bTextIsUnformatted)
		{
			if (text.Length == 0 || style.MaskEdit.Mask.Length == 0)
				return true;
			bool valid = false;
			string[] strFormats = GetCellFormats(style);
			for (int iFormat = 0; iFormat < strFormats.Length && !valid; iFormat++)
				valid = _ValidText(text, strFormats[iFormat], bTextIsUnformatted);
			return valid;
		}

		/// <summary>
		/// Walks the text and the format in step. In unformatted mode, literal positions in the
		/// format are skipped before each comparison. The text is valid only when both are used up
		/// together. Trace for "##-##" and "1234": '1' and '2' match `#`, the '-' is skipped, '3'
		/// and '4' match `#`, and then i=4 and iFormat=5.
		/// </summary>
		private static bool _ValidText(string text, string styleFormat, bool bTextIsUnformatted)
		{
			bool valid = true;
			int iFormat = 0;
			int i = 0;
			for (; iFormat < styleFormat.Length && valid; i++, iFormat++)
			{
				while (bTextIsUnformatted && iFormat < styleFormat.Length && IsLiteral(styleFormat[iFormat]))
					iFormat++;
				if (iFormat < styleFormat.Length)
					valid = (i < text.Length) && ValidChar(styleFormat[iFormat], text[i]);
			}
			if (valid)
				valid = i == text.Length && iFormat >= styleFormat.Length;
			return valid;
		}

		private static bool ValidChar(char formatChar, char c)
		{
			bool valid = false;
			switch (formatChar)
			{
				case '#':
					valid = char.IsDigit(c);
					break;
				default:
					valid = formatChar == c;
					break;
			}
			return valid;
		}

		/// <summary>
		/// A character is accepted if it fits any single position of the format, so literals such
		/// as '-' are allowed anywhere while typing. The position of each character is only checked
		/// later, by ValidText.
		/// </summary>
		private static bool ValidChar(string styleFormat, char c)
		{
			bool valid = true;
			if (styleFormat.Length > 0)
			{
				valid = false;	//wait until we know
				for (int i = 0; i < styleFormat.Length && !valid; i++)
					valid = ValidChar(styleFormat[i], c);
			}
			return valid;
		}

		/// <summary>
		/// Called per keystroke by the renderer. An empty mask allows every character, otherwise
		/// the character must fit at least one of the alternative formats.
		/// </summary>
		internal static bool ValidChar(GridStyleInfo style, char c)
		{
			bool valid = true;
			if (style.MaskEdit.Mask.Length > 0)
			{
				valid = false;	//wait until we know
				string[] strFormats = GetCellFormats(style);
				for (int iFormat = 0; iFormat < strFormats.Length && !valid; iFormat++)
					valid = ValidChar(strFormats[iFormat], c);
			}
			return valid;
		}

		/// <summary>
		/// When ClipMode is not ExcludeLiterals, the literals stay in the stored value.
		/// </summary>
		private static string Unformat(GridStyleInfo style, string text)
		{
			string newtext = "";
			if (style.MaskEdit.ClipMode == ClipModes.ExcludeLiterals)
				newtext = _Unformat(style, text);
			else
				newtext = text;
			return newtext;
		}

		//Responsible for converting a formatted text to an unformatted text
		//style - the cell style containing the cell's FormattedTextBoxProperties
		//text  - the formatted text that needs to be unformatted
		private static string _Unformat(GridStyleInfo style, string text)
		{
			string newtext = "";
			//Get the format string that matches text
			string strMatchingFormat = GetMatchingFormat(style, text);
			if (strMatchingFormat.Length > 0 && strMatchingFormat.Length == text.Length)
			{
				for (int i = 0; i < strMatchingFormat.Length; i++)
				{
					if (!IsLiteral(strMatchingFormat[i]))
						newtext += text[i];
				}
			}
			else
				//Return the text unchanged
				newtext = text;
			return newtext;
		}

		/// <summary>
		/// Returns the first format that the text equals exactly or satisfies as formatted text. It
		/// returns "" when none match, and callers use that empty string to mean "no match".
		/// </summary>
		private static string GetMatchingFormat(GridStyleInfo style, string text)
		{
			if (style.MaskEdit.Mask.Length == 0)
				return "";
			string format = "";
			//Get an array of formats - this may only contain one entry.
			string[] formats = GetCellFormats(style);
			//Loop through the array, running ValidText() on each format until we have a valid format
			for (int currentFormat = 0; currentFormat < formats.Length && format.Length == 0; currentFormat++)
			{
				//Check to see if text is already formatted correctly.
				if (formats[currentFormat] == text)
					format = formats[currentFormat];
					//Call _ValidText() explicitly (we already verified that text is not already formatted)
				else if (_ValidText(text, formats[currentFormat], false))
					format = formats[currentFormat];
			}
			return format;
		}

		/// <summary>
		/// A value that already matches a format is shown as it is. Otherwise the value is padded
		/// and its characters are dropped into the placeholders of the first format. A value that
		/// still has the wrong length after padding is shown raw.
		/// </summary>
		private static string Format(GridStyleInfo style, object value)
		{
			if (value == null || value.ToString().Length == 0)	return "";
			if (style.MaskEdit.Mask == null || style.MaskEdit.Mask.Length == 0)
				return value.ToString();
			//Check for 'Leading Zeroes' mode where a cell value contains 0
			try
			{
				// Convert.ToInt32 throws FormatException for non-numeric strings and
				// OverflowException for out-of-range values. Those cases fall through to normal
				// formatting.
				if (style.MaskEdit.UsageMode == MaskedUsageMode.Numeric && Convert.ToInt32(value) == 0)
					return "";
			}
			catch (FormatException) {}
			catch (OverflowException) {}
			string formatted = "";
			//Check to see if this value has already been formatted
			string matchingformat = GetMatchingFormat(style, value.ToString());
			if (matchingformat.Length != 0)
				formatted = value.ToString();
			else
			{
				//Pad the value to the unformatted length first
				string unformattedValue = GetRawValue(style, value);
				if (unformattedValue.Length == GetUnformattedLength(style))
				{
					string format = GetCellFormats(style)[0];
					// Trace for format "###-###" and raw "012345": the placeholders take 0, 1, 2,
					// the literal '-' is copied, then 3, 4, 5, giving "012-345".
					for (int iFormat = 0, iUnformatted = 0; iFormat < format.Length; iFormat++)
					{
						if (IsLiteral(format[iFormat]))
							formatted += format[iFormat];
						else if (iUnformatted < unformattedValue.Length)
							formatted += unformattedValue[iUnformatted++];
					}
				}
				else
					formatted = value.ToString();
			}
			return formatted;
		}

		/// <summary>
		/// In Numeric mode, a short value is left-padded with the padding character of the matching
		/// placeholder position. Non-numeric values are never padded.
		/// </summary>
		private static string GetRawValue(GridStyleInfo style, object value)
		{
			string rawValue = value.ToString();
			int unformattedLen = GetUnformattedLength(style);
			if (rawValue.Length < unformattedLen && style.MaskEdit.UsageMode == MaskedUsageMode.Numeric)
			{
				// Unformatting the first format against itself strips its literals. For "###-###"
				// this leaves "######", the placeholder layout used for padding.
				string format = _Unformat(style, GetCellFormats(style)[0]);
				// Trace for raw "12345" and a six-placeholder layout: the loop starts at index
				// 6-5-1=0 and prepends one '0', giving "012345".
				for (int iFormat = format.Length - rawValue.Length - 1; iFormat >= 0; iFormat--)
					rawValue = string.Format("{0}{1}", GetFormatPaddingChar(format[iFormat]), rawValue);
			}
			return rawValue;
		}

		//Uses the style settings to determine an appropriate error message.
		internal static string GetFormatErrorMessage(GridStyleInfo style)
		{
			string msg = "";
			if (style.Description.Length > 0)
				msg = string.Format("Invalid {0}.", style.Description);
			else
				if (style.MaskEdit.Mask.Length > 0)
				msg = "The value you entered does not match the required format.";
			else
				msg = "Invalid value.";
			if (style.MaskEdit.Mask.Length > 0)
				msg += string.Format("\nExpected format: {0}", GetFormatPreview(style));
			return msg;
		}

		/// <summary>
		/// A mask of "###-###;######" yields the preview "000-000 or 000000".
		/// </summary>
		private static string GetFormatPreview(GridStyleInfo style)
		{
			string preview = "";
			string[] formats = GetCellFormats(style);
			for (int iFormat = 0; iFormat < formats.Length; iFormat++)
			{
				if (preview.Length > 0)
					preview += " or ";
				preview += GetFormatPreview(formats[iFormat]);
			}
			return preview;
		}

		private static string GetFormatPreview(string strFormat)
		{
			string preview = "";
			for (int iFormat = 0; iFormat < strFormat.Length; iFormat++)
				preview += GetFormatPaddingChar(strFormat[iFormat]);
			return preview;
		}

		//Returns a character that can be used to placehold the specified formatChar
		//e.g. 0 for a '#' format char; any other char is returned unchanged.
		private static char GetFormatPaddingChar(char formatChar)
		{
			char formatPaddingChar = formatChar;
			switch (formatChar)
			{
				case '#':
					formatPaddingChar = '0';
					break;
			}
			return formatPaddingChar;
		}

		private static bool IsLiteral(char c)
		{
			return AllFormatChars.IndexOf(c) < 0;
		}

		private static bool ValidFormattedLength(GridStyleInfo style, string text)
		{
			bool valid = false;
			string[] formats = GetCellFormats(style);
			for (int currentFormat = 0; currentFormat < formats.Length && !valid; currentFormat++)
			{
				if (formats[currentFormat].Length == text.Length)
					valid = true;
			}
			return valid;
		}

		/// <summary>
		/// Only the first format is counted. Alternative formats with a different number of
		/// placeholders are not considered as unformatted input.
		/// </summary>
		private static int GetUnformattedLength(GridStyleInfo style)
		{
			int len = 0;
			if (style.MaskEdit.Mask.Length > 0)
			{
				string format = GetCellFormats(style)[0];
				for (int i = 0; i < format.Length; i++)
				{
					if (!IsLiteral(format[i])) 
						len++;
				}
			}
			return len;
		}

		/// <summary>
		/// An empty or null mask yields a single empty format, so callers that index [0] still get
		/// a string.
		/// </summary>
		private static string[] GetCellFormats(GridStyleInfo style)
		{
			if (style.MaskEdit.Mask == null || style.MaskEdit.Mask.Length == 0)
				return new string[] { "" };
			return style.MaskEdit.Mask.Split(new char[] { ';' });
		}
	}
	/// <summary>
	/// Renderer that applies the model's per-character check while typing and adds the format hint
	/// to save errors.
	/// </summary>
	public class FormattedTextBoxGridCellRenderer : GridTextBoxCellRenderer 
	{
		public FormattedTextBoxGridCellRenderer(GridControlBase control, FormattedTextBoxGridCellModel model) : base(control, model) { }

		protected override bool OnSaveChanges()
		{
			try
			{
				return base.OnSaveChanges();
			}
			//Capture the ArgumentException exception specifically, as this may be caused by
			// OnSaveChanges() running out of function if the textbox is invalid but SaveChangesMode is NOT
			// selected.  Add some more information to the ArgumentException.
			catch (ArgumentException e)
			{
				// The message is built from the style of the cell being edited. The original
				// exception is kept as the inner exception.
				throw new ArgumentException(FormattedTextBoxGridCellModel.GetFormatErrorMessage(this.Grid.Model[this.RowIndex, this.ColIndex]), e);
			}
		}

		protected override void OnKeyPress(System.Windows.Forms.KeyPressEventArgs e)
		{
			// Control characters such as backspace always pass. Any other key that fits no mask
			// position is swallowed before the base textbox sees it.
			if (!char.IsControl(e.KeyChar) && !FormattedTextBoxGridCellModel.ValidChar(this.Grid.Model[this.RowIndex, this.ColIndex], e.KeyChar)) e.Handled = true;
			if (!e.Handled) base.OnKeyPress(e);
		}
	}

    /// <summary>
    /// Saves and restores a form's location and client size through StateSerializer, keyed by the
    /// form's Name and an optional instance id. This lets several instances of one form keep
    /// separate positions.
    /// </summary>
    public class FormStatePersist
    {
        /// <summary>
        /// Holds the four integers that are persisted, with each written as a string property.
        /// </summary>
        private class FormPos
        {
            internal System.Drawing.Point Location;
            internal System.Drawing.Size ClientSize;

            internal FormPos()
            {}

            internal void Serialize(StateSerializer serializer)
            {
                serializer.WriteProperty("Location.X" , Convert.ToString(Location.X));
                serializer.WriteProperty("Location.Y", Convert.ToString(Location.Y));
                serializer.WriteProperty("ClientSize.Height", Convert.ToString(ClientSize.Height));
                serializer.WriteProperty("ClientSize.Width", Convert.ToString(ClientSize.Width));
                // Save is called after all four properties are written. The caller still has to
                // close the serializer.
                serializer.Save();
            }

            internal bool Deserialize (StateSerializer serializer)
            {
                // Initialise the serialized values into string
                String strX = serializer.ReadProperty( "Location.X");
                String strY = serializer.ReadProperty( "Location.Y");
                String strHeight = serializer.ReadProperty("ClientSize.Height");
                String strWidth = serializer.ReadProperty("ClientSize.Width");

                bool boolDeserialize = false;

                // A position is applied only if all four values are present. Convert.ToInt32
                // throws on a stored value that is not numeric.
                if (strX.Length > 0 && strY.Length > 0 && strHeight.Length > 0 && strWidth.Length > 0)
                {
                    boolDeserialize = true;
                    //Initialise Location & ClientSize Properties
                    Location.X = Convert.ToInt32(strX);
                    Location.Y = Convert.ToInt32(strY);
                    ClientSize.Height = Convert.ToInt32(strHeight);
                    ClientSize.Width = Convert.ToInt32(strWidth);
                }
                return boolDeserialize;
            }
        }


        public static void LoadWindowPosition(System.Windows.Forms.Form form)
        {
            LoadWindowPosition(form, null, true);
        }

        public static void LoadWindowPosition(System.Windows.Forms.Form form, string instanceId, bool bLoadSize)
        {
            StateSerializer serializer = new StateSerializer(form.Name, instanceId);
            FormPos formpos = new FormPos();
            // When nothing is stored, the form keeps its designer position and size.
            if (formpos.Deserialize(serializer))
            {
                // To make sure ClientSize can be set as if it doesnt exceed the desktop area
                form.StartPosition = FormStartPosition.Manual;
                form.WindowState = FormWindowState.Normal;

                // Set ClientSize when bLoadSize is True
                if (bLoadSize) form.ClientSize = formpos.ClientSize;
                
                // Set Form Location
                form.Location = formpos.Location;
            }

            // Close the StateSerializer
            serializer.Close();
        }

        public static void SaveWindowPosition(System.Windows.Forms.Form form)
        {
            SaveWindowPosition(form, null, true);
        }

        /// <summary>
        /// Bounds are saved only while the form is in the Normal state, so minimized or maximized
        /// bounds are never stored. When bSaveSize is false, ClientSize keeps its default of zero
        /// width and height, and that value is what gets written.
        /// </summary>
        public static void SaveWindowPosition(System.Windows.Forms.Form form, string instanceId, bool bSaveSize)
        {
            if (form.WindowState == System.Windows.Forms.FormWindowState.Normal)
            {
                FormPos formpos = new FormPos();

                // Save ClientSize when bSaveSize is True
                if (bSaveSize) formpos.ClientSize = form.ClientSize;

                // Save Form location 
                formpos.Location = form.Location;

                StateSerializer serializer = new StateSerializer(form.Name, instanceId);
                formpos.Serialize(serializer);

                // Close the StateSerializer
                serializer.Close();
            }
        }
    }

    /// <summary>
    /// Designer extender that adds a PopulateMonth property to every ComboBox. The per-box flag is
    /// kept in a hashtable keyed by the ComboBox.
    /// </summary>
    [ProvidePropertyAttribute("PopulateMonth", typeof(ComboBox))]
    public class MonthComboBoxExtender : Component, IExtenderProvider
    {
        private System.Collections.Hashtable _htMonthControls;

        public MonthComboBoxExtender()
        {
            _htMonthControls = new System.Collections.Hashtable();
        }

        /// <summary>
        /// Returns false for a box that was never set.
        /// </summary>
        public bool GetPopulateMonth(ComboBox cmbx)
        {
            return _htMonthControls != null && _htMonthControls.Contains(cmbx) && (bool)_htMonthControls[cmbx];
        }

        public void SetPopulateMonth(ComboBox cmbx, bool value)
        {
            if(_htMonthControls != null)
                _htMonthControls[cmbx] = value;

            // Setting true binds the box to a freshly built month table. Setting false only
            // records the flag and leaves any existing data source in place.
            if (value && cmbx != null)
            {
                cmbx.DataSource = MonthTable;
                cmbx.ValueMember = Constants.ID;
                cmbx.DisplayMember = Constants.DESCRIPTION;
            }
        }

        public bool CanExtend(object extendee)
        {
            return extendee is ComboBox;
        }

        /// <summary>
        /// Constants definition.
        /// </summary>
        internal class Constants
        {
            /// <summary>
            /// AOFConstant: "Id"
            ///</summary>
            public const string ID = "Id";
            /// <summary>
            /// AOFConstant: "Description"
            ///</summary>
            public const string DESCRIPTION = "Description";
        }

        /// <summary>
        /// Builds a new table on each access, with ids starting at 1 and month names taken from the
        /// current thread's culture.
        /// </summary>
        private DataTable MonthTable
        {
            get
            {
                DataTable dtMonths = new DataTable();                
                dtMonths.Columns.Add(Constants.ID, Type.GetType("System.UInt16"));
                dtMonths.Columns.Add(Constants.DESCRIPTION, Type.GetType("System.String"));

                ushort id = 1;                
                DateTimeFormatInfo dtfi = DateTimeFormatInfo.GetInstance(null); //Read the activecurrentthread
                string[] months = dtfi.MonthNames;
                foreach (string month in months)
                {
                    dtMonths.Rows.Add(new object[] { id++, month });
                }

                // MonthNames always has 13 entries, and in twelve-month calendars the last one is
                // empty. Removing it leaves ids 1 to 12.
                dtMonths.Rows.RemoveAt(dtMonths.Rows.Count-1);
                return dtMonths;
            }
        }
	}
}
