/*
 * A DateTimePickerAdv subclass that fixes its own look and behaviour in its constructor. It uses
 * Tahoma fonts and set colours, allows dates from 1753-01-01 to 9999-12-31, and allows a null
 * date. The drop-down calendar gets None and Today buttons in a single row.
 */
using Syncfusion.Windows.Forms.Tools;
using Syncfusion.Drawing;
using System.Windows.Forms;
using System.Drawing;

namespace Sage.Windows.Forms.Shared
{
   public class DateTimePickerExt2 : DateTimePickerAdv
   {
      public DateTimePickerExt2() : base()
      {
        SetProperties();
      }

      private void SetProperties()
      {
        this.BackColor = SystemColors.Window;
        BorderColor = Color.Black;
        UseCurrentCulture = true;

        Calendar.AllowMultipleSelection = false;
        // Runs after UseCurrentCulture is set, so the calendar copies the picker's culture as it
        // stands at that point.
        Calendar.Culture = Culture ;

        Calendar.DayNamesFont = new System.Drawing.Font("Tahoma", 7F, FontStyle.Regular, GraphicsUnit.Point, ((System.Byte)(0)));
        Calendar.DaysFont = new System.Drawing.Font("Tahoma", 7F);
        BrushInfo s1 = new BrushInfo(Color.FromArgb(212, 220, 238));
        Calendar.DaysHeaderInterior = s1;
        Calendar.Dock = System.Windows.Forms.DockStyle.Fill;
        Calendar.Font = new System.Drawing.Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((System.Byte)(0)));
        Calendar.HeadForeColor = SystemColors.ControlText;
        // These bounds equal MaxValue and MinValue set on the picker itself below, so the calendar
        // cannot offer a date the picker's range excludes.
        Calendar.MaxValue = new System.DateTime(9999, 12, 31, 23, 59, 59, 999);
        Calendar.MinValue = new System.DateTime(1753, 1, 1, 0, 0, 0, 0);
        Calendar.Name = "monthCalendar";
        Calendar.ScrollButtonSize = new System.Drawing.Size(15, 15);
        Calendar.Size = new System.Drawing.Size(266, 174);
        Calendar.SizeToFit = true;
        Calendar.TabIndex = 0;
        Calendar.NoneButton.Dock = System.Windows.Forms.DockStyle.Right;
        // The None button sits at x 194 and is 72 wide. The Today button fills the remaining 194,
        // giving the calendar's 266 width.
        Calendar.NoneButton.Location = new System.Drawing.Point(194, 0);
        Calendar.NoneButton.Name = "nullButton";
        Calendar.NoneButton.Size = new System.Drawing.Size(72, 20);
        Calendar.NoneButton.TabIndex = 1;
        Calendar.NoneButton.Text = "None";
        Calendar.TodayButton.Dock = System.Windows.Forms.DockStyle.Fill;
        Calendar.TodayButton.Name = "todayButton";
        Calendar.TodayButton.Size = new System.Drawing.Size(194, 20);
        Calendar.TodayButton.TabIndex = 0;
        Calendar.TodayButton.Text = "Today";

        CalendarFont = new System.Drawing.Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((System.Byte)(0)));
        CalendarForeColor = SystemColors.ControlText;
        CalendarMonthBackground = SystemColors.Window;
        CalendarSize = new System.Drawing.Size(176, 176);
        CalendarTitleBackColor = System.Drawing.Color.FromArgb(156, 173, 214);
        CalendarTitleForeColor = SystemColors.ControlText;
        CalendarTrailingForeColor = SystemColors.InactiveCaptionText;
        CustomDrop = false;
        CustomFormat = "";
        CustomPopupWindow = null;
        DigitYear = 2000;
        DropDownAlign = System.Windows.Forms.LeftRightAlignment.Left;
        // With null dates enabled, a cleared value is shown using NullString, a single space, so
        // the box looks empty.
        EnableNullDate = true;
        Format = System.Windows.Forms.DateTimePickerFormat.Short;
        // These location and size values are only defaults; a form placing the control can
        // overwrite them afterwards.
        Location = new System.Drawing.Point(88, 120);
        MaxValue = new System.DateTime(9999, 12, 31, 23, 59, 59, 999);
        MinValue = new System.DateTime(1753, 1, 1, 0, 0, 0, 0);
        MonthImageList = null;
        NullModeKeyReset = NullModeKeyReset.Number;
        NullString = " ";
        ShowCheckBox = false;
        Size = new System.Drawing.Size(88, 20);
        TabForwarding = true;
        TabLeave = true;
        TabStop = true;
      }

    }
}
