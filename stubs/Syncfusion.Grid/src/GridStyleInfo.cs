// Stand-in for Syncfusion.Windows.Forms.Grid.GridStyleInfo, GridBaseStyle, GridBorder and the
// style's sub-objects (Syncfusion.Grid). A style holds only the values set on it (sub-object values
// under "Font.Bold", "Borders.Right", ...), reads the rest as the grid's defaults, and can be laid
// over another (ModifyStyle). Text, FormattedText and the parsing of typed text go through the
// cell model of the style's CellType. A style the model hands out for a cell (Model[row, col])
// writes what is set on it back to that cell: CellValue into the bound record (or the cell store
// of an unbound grid), other values into the cell's own style. ApplyTo puts a style's colours,
// font, alignment and format onto a DataGridViewCellStyle, which is how the grid shows it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Syncfusion.Drawing;
using Syncfusion.Styles;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridStyleInfo : StyleInfoBase
    {
        private readonly Dictionary<string, object> _values = new Dictionary<string, object>();

        public GridStyleInfo()
        {
        }

        public GridStyleInfo(GridStyleInfo style)
        {
            if (style == null)
                return;
            foreach (KeyValuePair<string, object> pair in style._values)
                _values[pair.Key] = pair.Value;
            Identity = style.Identity?.AsView();
        }

        internal event EventHandler Changed;

        // The cell (and grid) this style belongs to; null for a free style.
        internal GridStyleIdentity Identity { get; set; }

        internal bool HasCellValue => _values.ContainsKey("CellValue");

        internal bool HasReadOnly => _values.ContainsKey("ReadOnly");

        public bool AllowEnter { get { return Get("AllowEnter", false); } set { Set("AllowEnter", value); } }

        public bool AutoSize { get { return Get("AutoSize", false); } set { Set("AutoSize", value); } }

        public bool Clickable { get { return Get("Clickable", true); } set { Set("Clickable", value); } }

        public bool Enabled { get { return Get("Enabled", true); } set { Set("Enabled", value); } }

        public bool ReadOnly { get { return Get("ReadOnly", false); } set { Set("ReadOnly", value); } }

        public bool WrapText { get { return Get("WrapText", true); } set { Set("WrapText", value); } }

        public bool StrictValueType { get { return Get("StrictValueType", false); } set { Set("StrictValueType", value); } }

        public string CellType { get { return Get("CellType", "TextBox"); } set { Set("CellType", value); } }

        // Name of the GridBaseStyle in the grid's BaseStylesMap whose values lie beneath this one.
        public string BaseStyle { get { return Get<string>("BaseStyle", null); } set { Set("BaseStyle", value); } }

        public Type CellValueType { get { return Get<Type>("CellValueType", null); } set { Set("CellValueType", value); } }

        public string Format { get { return Get("Format", ""); } set { Set("Format", value); } }

        public CultureInfo CultureInfo { get { return Get<CultureInfo>("CultureInfo", null); } set { Set("CultureInfo", value); } }

        public GridHorizontalAlignment HorizontalAlignment
        {
            get { return Get("HorizontalAlignment", GridHorizontalAlignment.Left); }
            set { Set("HorizontalAlignment", value); }
        }

        public GridVerticalAlignment VerticalAlignment
        {
            get { return Get("VerticalAlignment", GridVerticalAlignment.Top); }
            set { Set("VerticalAlignment", value); }
        }

        public GridTextAlign TextAlign { get { return Get("TextAlign", GridTextAlign.Default); } set { Set("TextAlign", value); } }

        public BrushInfo Interior { get { return Get("Interior", new BrushInfo()); } set { Set("Interior", value); } }

        public Color BackColor
        {
            get { return Interior?.BackColor ?? Color.Empty; }
            set { Interior = new BrushInfo(value); }
        }

        public Color TextColor { get { return Get("TextColor", Color.Empty); } set { Set("TextColor", value); } }

        public Image BackgroundImage { get { return Get<Image>("BackgroundImage", null); } set { Set("BackgroundImage", value); } }

        // Image ImageIndex of ImageList, drawn at the left of the cell.
        public ImageList ImageList { get { return Get<ImageList>("ImageList", null); } set { Set("ImageList", value); } }

        public int ImageIndex { get { return Get("ImageIndex", -1); } set { Set("ImageIndex", value); } }

        public int MaxLength { get { return Get("MaxLength", 0); } set { Set("MaxLength", value); } }

        public object Tag { get { return Get<object>("Tag", null); } set { Set("Tag", value); } }

        public string Description { get { return Get("Description", ""); } set { Set("Description", value); } }

        // Masked text: the mask and how its literals and digits are kept.
        public GridMaskEditInfo MaskEdit { get { return new GridMaskEditInfo(this); } }

        // The control a "Control" cell shows.
        public Control Control { get { return Get<Control>("Control", null); } set { Set("Control", value); } }

        // List cells: the items (DataSource with DisplayMember and ValueMember, or ChoiceList).
        public object DataSource { get { return Get<object>("DataSource", null); } set { Set("DataSource", value); } }

        public string DisplayMember { get { return Get("DisplayMember", ""); } set { Set("DisplayMember", value); } }

        public string ValueMember { get { return Get("ValueMember", ""); } set { Set("ValueMember", value); } }

        public GridDropDownStyle DropDownStyle { get { return Get("DropDownStyle", GridDropDownStyle.Editable); } set { Set("DropDownStyle", value); } }

        public bool ExclusiveChoiceList { get { return Get("ExclusiveChoiceList", false); } set { Set("ExclusiveChoiceList", value); } }

        public StringCollection ChoiceList
        {
            get
            {
                var list = Get<StringCollection>("ChoiceList", null);
                if (list == null)
                {
                    list = new StringCollection();
                    _values["ChoiceList"] = list;
                }
                return list;
            }
            set { Set("ChoiceList", value); }
        }

        public GridShowButtons ShowButtons { get { return Get("ShowButtons", GridShowButtons.ShowCurrentCell); } set { Set("ShowButtons", value); } }

        public GridFontInfo Font => new GridFontInfo(this);

        public Font GdipFont => Font.MakeFont(Control.DefaultFont) ?? Control.DefaultFont;

        public GridBordersInfo Borders => new GridBordersInfo(this);

        public GridCheckBoxOptions CheckBoxOptions => new GridCheckBoxOptions(this);

        public GridCurrencyTextBoxInfo CurrencyEdit => new GridCurrencyTextBoxInfo(this);

        public GridValidateValueInfo ValidateValue => new GridValidateValueInfo(this);

        public GridMarginsInfo TextMargins => new GridMarginsInfo(this, "TextMargins");

        public GridMarginsInfo ReadOnlyTextMargins => new GridMarginsInfo(this, "ReadOnlyTextMargins");

        // The value of the cell; set on a cell's style it is saved to the cell.
        public object CellValue
        {
            get { return Get<object>("CellValue", null); }
            set
            {
                if (Identity != null && Identity.IsCell)
                    Identity.Model.SetCellValue(Identity.RowIndex, Identity.ColIndex, value);
                _values["CellValue"] = value;
                OnChanged();
            }
        }

        // Sets the value without writing to the cell.
        internal object CellValueForCompose
        {
            set { _values["CellValue"] = value; }
        }

        public GridCellModelBase CellModel => GridCellModelBase.For(this);

        // The value as text, and typed text parsed into the value, by the cell model.
        public string Text
        {
            get { return CellModel.GetText(this, CellValue) ?? ""; }
            set
            {
                if (Identity != null && Identity.IsCell && Identity.Model.RaiseSaveCellText(this, value ?? "", false))
                    return;
                CellModel.ApplyText(this, value ?? "");
            }
        }

        // The value as the cell shows it (Format, CultureInfo), and shown text parsed back.
        public string FormattedText
        {
            get { return CellModel.GetFormattedText(this, CellValue, -1) ?? ""; }
            set
            {
                if (Identity != null && Identity.IsCell && Identity.Model.RaiseSaveCellText(this, value ?? "", true))
                    return;
                CellModel.ApplyFormattedText(this, value ?? "", -1);
            }
        }

        // The grid this style's cell belongs to.
        public GridControlBase GetActiveGridView()
        {
            return Identity?.Model.Grid;
        }

        public override string ToString()
        {
            return Text;
        }

        internal T Get<T>(string key, T defaultValue)
        {
            object value;
            return _values.TryGetValue(key, out value) && (value is T || value == null) ? (T)value : defaultValue;
        }

        internal void Set(string key, object value)
        {
            _values[key] = value;
            if (Identity != null && Identity.IsCell)
                Identity.Model.SetCellStyleValue(Identity.RowIndex, Identity.ColIndex, key, value);
            OnChanged();
        }

        internal bool Has(string key)
        {
            return _values.ContainsKey(key);
        }

        internal void OnChanged()
        {
            Changed?.Invoke(this, EventArgs.Empty);
        }

        // Puts the values set in the other style over these without writing to any cell.
        internal void Merge(GridStyleInfo style)
        {
            if (style == null)
                return;
            foreach (KeyValuePair<string, object> pair in style._values)
                _values[pair.Key] = pair.Value;
        }

        protected override IEnumerable<string> SetKeys()
        {
            return new List<string>(_values.Keys);
        }

        protected override bool IsValueSet(string key)
        {
            return _values.ContainsKey(key);
        }

        protected override object GetValue(string key)
        {
            object value;
            _values.TryGetValue(key, out value);
            return value;
        }

        protected override void SetValue(string key, object value)
        {
            if (key == "CellValue")
                CellValue = value;
            else
                Set(key, value);
        }

        protected override void ResetValue(string key)
        {
            if (_values.Remove(key))
                OnChanged();
        }

        internal void ApplyTo(DataGridViewCellStyle style, Font baseFont)
        {
            if (_values.ContainsKey("Interior") && Interior != null)
                style.BackColor = Interior.BackColor;
            if (_values.ContainsKey("TextColor") && !TextColor.IsEmpty)
                style.ForeColor = TextColor;
            if (_values.ContainsKey("Format"))
                style.Format = Format;
            if (CultureInfo != null)
                style.FormatProvider = CultureInfo;
            if (_values.ContainsKey("WrapText"))
                style.WrapMode = WrapText ? DataGridViewTriState.True : DataGridViewTriState.False;
            if (_values.ContainsKey("HorizontalAlignment") || _values.ContainsKey("VerticalAlignment"))
            {
                // DataGridViewContentAlignment is one bit: 1 << (row * 4 + column), rows
                // top/middle/bottom, columns left/center/right; unset reads as middle left.
                int bit = 4;
                if (style.Alignment != DataGridViewContentAlignment.NotSet)
                    for (bit = 0; (1 << bit) < (int)style.Alignment; bit++) { }
                int column = _values.ContainsKey("HorizontalAlignment") ? (int)HorizontalAlignment : bit % 4;
                int row = _values.ContainsKey("VerticalAlignment") ? (int)VerticalAlignment : bit / 4;
                style.Alignment = (DataGridViewContentAlignment)(1 << (row * 4 + column));
            }
            Font font = Font.MakeFont(style.Font ?? baseFont);
            if (font != null)
                style.Font = font;
        }
    }

    // Which cell a style was handed out for; a view style (as the grid shows a cell) keeps the
    // cell for GetActiveGridView but writes nothing back.
    internal sealed class GridStyleIdentity
    {
        public GridStyleIdentity(GridModel model, int rowIndex, int colIndex, bool isCell)
        {
            Model = model;
            RowIndex = rowIndex;
            ColIndex = colIndex;
            IsCell = isCell;
        }

        public GridModel Model { get; }

        public int RowIndex { get; }

        public int ColIndex { get; }

        public bool IsCell { get; }

        public GridStyleIdentity AsView()
        {
            return IsCell ? new GridStyleIdentity(Model, RowIndex, ColIndex, false) : this;
        }
    }

    // A sub-object of a style: its values live in the style under "<prefix>.<name>".
    public abstract class GridStyleInfoSubObject
    {
        private readonly GridStyleInfo _owner;
        private readonly string _prefix;

        internal GridStyleInfoSubObject(GridStyleInfo owner, string prefix)
        {
            _owner = owner;
            _prefix = prefix + ".";
        }

        internal T Get<T>(string name, T defaultValue)
        {
            return _owner.Get(_prefix + name, defaultValue);
        }

        internal void Set(string name, object value)
        {
            _owner.Set(_prefix + name, value);
        }

        internal bool Has(string name)
        {
            return _owner.Has(_prefix + name);
        }
    }

    public class GridFontInfo : GridStyleInfoSubObject
    {
        internal GridFontInfo(GridStyleInfo owner) : base(owner, "Font")
        {
        }

        public bool Bold { get { return Get("Bold", false); } set { Set("Bold", value); } }

        public bool Italic { get { return Get("Italic", false); } set { Set("Italic", value); } }

        public bool Underline { get { return Get("Underline", false); } set { Set("Underline", value); } }

        public bool Strikeout { get { return Get("Strikeout", false); } set { Set("Strikeout", value); } }

        public string Facename { get { return Get("Facename", Control.DefaultFont.FontFamily.Name); } set { Set("Facename", value); } }

        public float Size { get { return Get("Size", Control.DefaultFont.Size); } set { Set("Size", value); } }

        public Font GdipFont => MakeFont(Control.DefaultFont) ?? Control.DefaultFont;

        // The font beneath with the values set here put over it; null when nothing is set.
        internal Font MakeFont(Font beneath)
        {
            if (!Has("Bold") && !Has("Italic") && !Has("Underline") && !Has("Strikeout") && !Has("Facename") && !Has("Size"))
                return null;
            FontStyle style = beneath?.Style ?? FontStyle.Regular;
            style = Flag(style, FontStyle.Bold, "Bold");
            style = Flag(style, FontStyle.Italic, "Italic");
            style = Flag(style, FontStyle.Underline, "Underline");
            style = Flag(style, FontStyle.Strikeout, "Strikeout");
            string face = Has("Facename") ? Facename : beneath?.FontFamily.Name ?? Control.DefaultFont.FontFamily.Name;
            float size = Has("Size") ? Size : beneath?.Size ?? Control.DefaultFont.Size;
            return new Font(face, size, style);
        }

        private FontStyle Flag(FontStyle style, FontStyle flag, string name)
        {
            if (!Has(name))
                return style;
            return Get(name, false) ? style | flag : style & ~flag;
        }
    }

    public class GridBorder
    {
        public GridBorder()
            : this(GridBorderStyle.Standard, SystemColors.ControlDark, GridBorderWeight.Thin)
        {
        }

        public GridBorder(GridBorderStyle style)
            : this(style, SystemColors.ControlDark, GridBorderWeight.Thin)
        {
        }

        public GridBorder(GridBorderStyle style, Color color)
            : this(style, color, GridBorderWeight.Thin)
        {
        }

        public GridBorder(GridBorderStyle style, Color color, GridBorderWeight weight)
        {
            Style = style;
            Color = color;
            Weight = weight;
        }

        public GridBorderStyle Style { get; }

        public Color Color { get; }

        public GridBorderWeight Weight { get; }

        public bool IsEmpty => Style == GridBorderStyle.None || Style == GridBorderStyle.NotSet;

        // The pixels the border takes.
        internal int Width => IsEmpty ? 0 : Weight >= GridBorderWeight.Thick ? 3 : Weight == GridBorderWeight.Medium ? 2 : 1;
    }

    public class GridBordersInfo : GridStyleInfoSubObject
    {
        internal GridBordersInfo(GridStyleInfo owner) : base(owner, "Borders")
        {
        }

        public GridBorder Top { get { return Get<GridBorder>("Top", null); } set { Set("Top", value); } }

        public GridBorder Bottom { get { return Get<GridBorder>("Bottom", null); } set { Set("Bottom", value); } }

        public GridBorder Left { get { return Get<GridBorder>("Left", null); } set { Set("Left", value); } }

        public GridBorder Right { get { return Get<GridBorder>("Right", null); } set { Set("Right", value); } }

        public GridBorder All
        {
            set
            {
                Top = value;
                Bottom = value;
                Left = value;
                Right = value;
            }
        }
    }

    public class GridCheckBoxOptions : GridStyleInfoSubObject
    {
        internal GridCheckBoxOptions(GridStyleInfo owner) : base(owner, "CheckBoxOptions")
        {
        }

        public string CheckedValue { get { return Get("CheckedValue", "True"); } set { Set("CheckedValue", value); } }

        public string UncheckedValue { get { return Get("UncheckedValue", "False"); } set { Set("UncheckedValue", value); } }
    }

    // Settings of currency and numeric edit cells.
    public class GridCurrencyTextBoxInfo : GridStyleInfoSubObject
    {
        internal GridCurrencyTextBoxInfo(GridStyleInfo owner) : base(owner, "CurrencyEdit")
        {
        }

        public int CurrencyDecimalDigits { get { return Get("CurrencyDecimalDigits", 2); } set { Set("CurrencyDecimalDigits", value); } }

        public string CurrencyGroupSeparator
        {
            get { return Get("CurrencyGroupSeparator", CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator); }
            set { Set("CurrencyGroupSeparator", value); }
        }

        public int CurrencyNegativePattern { get { return Get("CurrencyNegativePattern", 1); } set { Set("CurrencyNegativePattern", value); } }

        // Digits before the decimal separator.
        public int CurrencyNumberDigits { get { return Get("CurrencyNumberDigits", 15); } set { Set("CurrencyNumberDigits", value); } }

        public string CurrencySymbol
        {
            get { return Get("CurrencySymbol", CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol); }
            set { Set("CurrencySymbol", value); }
        }

        public string NullString { get { return Get("NullString", ""); } set { Set("NullString", value); } }

        public Color NegativeColor { get { return Get("NegativeColor", Color.Red); } set { Set("NegativeColor", value); } }

        public Color PositiveColor { get { return Get("PositiveColor", SystemColors.WindowText); } set { Set("PositiveColor", value); } }
    }

    // Bounds of a number cell; unset they leave the number unbounded.
    public class GridValidateValueInfo : GridStyleInfoSubObject
    {
        internal GridValidateValueInfo(GridStyleInfo owner) : base(owner, "ValidateValue")
        {
        }

        public double Minimum { get { return Get("Minimum", double.NegativeInfinity); } set { Set("Minimum", value); } }

        public double Maximum { get { return Get("Maximum", double.PositiveInfinity); } set { Set("Maximum", value); } }

        public bool NumberRequired { get { return Get("NumberRequired", false); } set { Set("NumberRequired", value); } }

        public string ErrorMessage { get { return Get("ErrorMessage", ""); } set { Set("ErrorMessage", value); } }
    }

    public class GridMarginsInfo : GridStyleInfoSubObject
    {
        internal GridMarginsInfo(GridStyleInfo owner, string prefix) : base(owner, prefix)
        {
        }

        public int Left { get { return Get("Left", 0); } set { Set("Left", value); } }

        public int Right { get { return Get("Right", 0); } set { Set("Right", value); } }

        public int Top { get { return Get("Top", 0); } set { Set("Top", value); } }

        public int Bottom { get { return Get("Bottom", 0); } set { Set("Bottom", value); } }

        public GridMargins ToMargins()
        {
            return new GridMargins(Left, Top, Right, Bottom);
        }
    }

    public class GridMargins
    {
        public GridMargins(int left, int top, int right, int bottom)
        {
            Left = left;
            Top = top;
            Right = right;
            Bottom = bottom;
        }

        public int Left { get; }

        public int Top { get; }

        public int Right { get; }

        public int Bottom { get; }

        // The size left inside the margins (none below zero).
        public static Size RemoveMargins(Size size, GridMargins margins)
        {
            if (size.IsEmpty)
                return size;
            return new Size(Math.Max(0, size.Width - margins.Left - margins.Right), Math.Max(0, size.Height - margins.Top - margins.Bottom));
        }

        public static Rectangle RemoveMargins(Rectangle rectangle, GridMargins margins)
        {
            return new Rectangle(rectangle.Location + new Size(margins.Left, margins.Top), RemoveMargins(rectangle.Size, margins));
        }
    }

    public class GridBaseStyle
    {
        public GridBaseStyle()
        {
        }

        /// <summary>
        /// The systemStyle argument is dropped in this stub, which keeps only the name. In
        /// Syncfusion it is stored as the base style's system flag.
        /// </summary>
        public GridBaseStyle(string name, bool systemStyle)
        {
            Name = name;
        }

        public string Name { get; set; }

        public GridStyleInfo StyleInfo { get; } = new GridStyleInfo();
    }
}
