// Stand-in for Syncfusion.Windows.Forms.Tools.DateTimePickerAdv and MonthCalendarAdv
// (Syncfusion.Tools): a date picker (here the Windows Forms one) that may hold no date: with
// EnableNullDate, Delete or Backspace empties it and it shows NullString; typing (a digit, for
// NullModeKeyReset.Number) or setting Value gives it a date again. MinValue/MaxValue bound the
// dates (within what the Windows Forms picker takes). The calendar's look is kept as set.
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Syncfusion.Drawing;

namespace Syncfusion.Windows.Forms.Tools
{
    public enum NullModeKeyReset
    {
        None,
        Number,
        Any
    }

    public class DateTimePickerAdv : DateTimePicker
    {
        private CultureInfo _culture = CultureInfo.CurrentCulture;
        private DateTimePickerFormat _format = DateTimePickerFormat.Long;
        private string _customFormat = "";
        private bool _isNullDate;

        public DateTimePickerAdv()
        {
            Calendar = new MonthCalendarAdv();
        }

        public MonthCalendarAdv Calendar { get; }

        public Color BorderColor { get; set; }

        public bool UseCurrentCulture { get; set; }

        public CultureInfo Culture
        {
            get { return UseCurrentCulture ? CultureInfo.CurrentCulture : _culture; }
            set { _culture = value ?? CultureInfo.CurrentCulture; }
        }

        public Size CalendarSize { get; set; }

        public bool CustomDrop { get; set; }

        public Control CustomPopupWindow { get; set; }

        // The century base for two-digit years.
        public int DigitYear { get; set; } = 1900;

        public ImageList MonthImageList { get; set; }

        public bool TabForwarding { get; set; }

        public bool TabLeave { get; set; }

        public bool EnableNullDate { get; set; }

        public NullModeKeyReset NullModeKeyReset { get; set; }

        public string NullString { get; set; } = "";

        public DateTime MinValue
        {
            get { return MinDate; }
            set { MinDate = value < MinimumDateTime ? MinimumDateTime : value; }
        }

        public DateTime MaxValue
        {
            get { return MaxDate; }
            set { MaxDate = value > MaximumDateTime ? MaximumDateTime : value; }
        }

        public new DateTimePickerFormat Format
        {
            get { return _format; }
            set { _format = value; ShowFormat(); }
        }

        public new string CustomFormat
        {
            get { return _customFormat; }
            set { _customFormat = value ?? ""; ShowFormat(); }
        }

        // Whether it holds no date (only with EnableNullDate).
        public bool IsNullDate
        {
            get { return _isNullDate; }
            set { _isNullDate = value && EnableNullDate; ShowFormat(); }
        }

        public new DateTime Value
        {
            get { return base.Value; }
            set { base.Value = value; IsNullDate = false; }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (EnableNullDate && (e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back))
            {
                IsNullDate = true;
                e.Handled = true;
                return;
            }
            bool digit = (e.KeyCode >= Keys.D0 && e.KeyCode <= Keys.D9) || (e.KeyCode >= Keys.NumPad0 && e.KeyCode <= Keys.NumPad9);
            if (_isNullDate && (NullModeKeyReset == NullModeKeyReset.Any || (NullModeKeyReset == NullModeKeyReset.Number && digit)))
                IsNullDate = false;
            base.OnKeyDown(e);
        }

        protected override void OnValueChanged(EventArgs eventargs)
        {
            _isNullDate = false;
            ShowFormat();
            base.OnValueChanged(eventargs);
        }

        // Mono makes the picker's window anew when its format changes; a focused picker keeps the focus.
        private void ShowFormat()
        {
            bool focused = Focused;
            base.Format = _isNullDate ? DateTimePickerFormat.Custom : _format;
            base.CustomFormat = _isNullDate ? "'" + NullString.Replace("'", "''") + "'" : _customFormat;
            if (focused && !Focused)
                Focus();
        }
    }

    // The drop-down calendar with its Today and None buttons.
    public class MonthCalendarAdv : Control
    {
        public MonthCalendarAdv()
        {
            var buttons = new Panel { Dock = DockStyle.Bottom, Height = 20 };
            buttons.Controls.Add(TodayButton);
            buttons.Controls.Add(NoneButton);
            Controls.Add(buttons);
        }

        public Button NoneButton { get; } = new Button();

        public Button TodayButton { get; } = new Button();

        public bool AllowMultipleSelection { get; set; }

        public CultureInfo Culture { get; set; } = CultureInfo.CurrentCulture;

        public Font DayNamesFont { get; set; }

        public Font DaysFont { get; set; }

        public BrushInfo DaysHeaderInterior { get; set; }

        public Color HeadForeColor { get; set; }

        public DateTime MaxValue { get; set; } = DateTime.MaxValue;

        public DateTime MinValue { get; set; } = DateTime.MinValue;

        public Size ScrollButtonSize { get; set; }

        public bool SizeToFit { get; set; }
    }
}
