// Stand-in for Syncfusion.Windows.Forms.Grid.GridStyleInfo, GridBaseStyle, GridBorder and their
// sub-objects (Syncfusion.Grid), as 008_HMDARAW's designer code and 041_weldeVik's view styles
// set them. A style holds only the values set on it; ApplyTo writes those onto a
// DataGridViewCellStyle (back colour from Interior, text colour, font, alignment, format), leaving
// the rest as the style beneath gives it; the grid shows a view style's CellValue and image and
// takes no edit into a read-only or "Static" one. Other values that a DataGridView has no place
// for (borders, cell type, check box values, Enabled, Clickable, AllowEnter, AutoSize, TextAlign)
// are kept only.
using System;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Drawing;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridStyleInfo
    {
        private GridHorizontalAlignment? _horizontalAlignment;
        private GridVerticalAlignment? _verticalAlignment;
        private BrushInfo _interior;
        private string _format;
        private string _baseStyle;
        private Type _cellValueType;
        private bool? _readOnly;
        private Color? _textColor;
        private object _cellValue;

        public GridStyleInfo()
        {
            Font = new GridFontInfo(this);
        }

        internal event EventHandler Changed;

        public bool AutoSize { get; set; }

        public bool AllowEnter { get; set; }

        public bool Clickable { get; set; } = true;

        public bool Enabled { get; set; } = true;

        public string CellType { get; set; }

        public GridTextAlign TextAlign { get; set; }

        public GridBordersInfo Borders { get; } = new GridBordersInfo();

        public GridCheckBoxOptions CheckBoxOptions { get; } = new GridCheckBoxOptions();

        public GridFontInfo Font { get; }

        // Name of the GridBaseStyle in the grid's BaseStylesMap whose values lie beneath this one.
        public string BaseStyle
        {
            get { return _baseStyle; }
            set { _baseStyle = value; OnChanged(); }
        }

        public Type CellValueType
        {
            get { return _cellValueType; }
            set { _cellValueType = value; OnChanged(); }
        }

        public string Format
        {
            get { return _format; }
            set { _format = value; OnChanged(); }
        }

        public GridHorizontalAlignment HorizontalAlignment
        {
            get { return _horizontalAlignment ?? GridHorizontalAlignment.Left; }
            set { _horizontalAlignment = value; OnChanged(); }
        }

        public GridVerticalAlignment VerticalAlignment
        {
            get { return _verticalAlignment ?? GridVerticalAlignment.Top; }
            set { _verticalAlignment = value; OnChanged(); }
        }

        public BrushInfo Interior
        {
            get { return _interior; }
            set { _interior = value; OnChanged(); }
        }

        public bool ReadOnly
        {
            get { return _readOnly ?? false; }
            set { _readOnly = value; OnChanged(); }
        }

        public Color BackColor
        {
            get { return _interior?.BackColor ?? Color.Empty; }
            set { Interior = new BrushInfo(value); }
        }

        public Color TextColor
        {
            get { return _textColor ?? Color.Empty; }
            set { _textColor = value; OnChanged(); }
        }

        // The value shown in the cell in place of the bound one.
        public object CellValue
        {
            get { return _cellValue; }
            set { _cellValue = value; HasCellValue = true; OnChanged(); }
        }

        // Image ImageIndex of ImageList, drawn at the left of the cell.
        public ImageList ImageList { get; set; }

        public int ImageIndex { get; set; } = -1;

        internal bool HasReadOnly => _readOnly.HasValue;

        internal bool HasCellValue { get; private set; }

        internal void OnChanged()
        {
            Changed?.Invoke(this, EventArgs.Empty);
        }

        internal void ApplyTo(DataGridViewCellStyle style, Font baseFont)
        {
            if (_interior != null)
                style.BackColor = _interior.BackColor;
            if (_textColor.HasValue)
                style.ForeColor = _textColor.Value;
            if (_format != null)
                style.Format = _format;
            if (_horizontalAlignment.HasValue || _verticalAlignment.HasValue)
            {
                // DataGridViewContentAlignment is one bit: 1 << (row * 4 + column), rows
                // top/middle/bottom, columns left/center/right; unset reads as middle left.
                int bit = 4;
                if (style.Alignment != DataGridViewContentAlignment.NotSet)
                    for (bit = 0; (1 << bit) < (int)style.Alignment; bit++) { }
                int column = _horizontalAlignment.HasValue ? (int)_horizontalAlignment.Value : bit % 4;
                int row = _verticalAlignment.HasValue ? (int)_verticalAlignment.Value : bit / 4;
                style.Alignment = (DataGridViewContentAlignment)(1 << (row * 4 + column));
            }
            Font font = Font.MakeFont(style.Font ?? baseFont);
            if (font != null)
                style.Font = font;
        }
    }

    public class GridFontInfo
    {
        private readonly GridStyleInfo _owner;
        private bool? _bold, _italic, _underline, _strikeout;
        private string _facename;
        private float? _size;

        internal GridFontInfo(GridStyleInfo owner)
        {
            _owner = owner;
        }

        public bool Bold
        {
            get { return _bold ?? false; }
            set { _bold = value; _owner.OnChanged(); }
        }

        public bool Italic
        {
            get { return _italic ?? false; }
            set { _italic = value; _owner.OnChanged(); }
        }

        public bool Underline
        {
            get { return _underline ?? false; }
            set { _underline = value; _owner.OnChanged(); }
        }

        public bool Strikeout
        {
            get { return _strikeout ?? false; }
            set { _strikeout = value; _owner.OnChanged(); }
        }

        public string Facename
        {
            get { return _facename; }
            set { _facename = value; _owner.OnChanged(); }
        }

        public float Size
        {
            get { return _size ?? 0f; }
            set { _size = value; _owner.OnChanged(); }
        }

        // The font beneath with the values set here put over it; null when nothing is set.
        internal Font MakeFont(Font beneath)
        {
            if (_bold == null && _italic == null && _underline == null && _strikeout == null && _facename == null && _size == null)
                return null;
            FontStyle style = beneath?.Style ?? FontStyle.Regular;
            style = Flag(style, FontStyle.Bold, _bold);
            style = Flag(style, FontStyle.Italic, _italic);
            style = Flag(style, FontStyle.Underline, _underline);
            style = Flag(style, FontStyle.Strikeout, _strikeout);
            return new Font(_facename ?? beneath?.FontFamily.Name ?? Control.DefaultFont.FontFamily.Name,
                _size ?? beneath?.Size ?? Control.DefaultFont.Size, style);
        }

        private static FontStyle Flag(FontStyle style, FontStyle flag, bool? on)
        {
            if (on == null)
                return style;
            return on.Value ? style | flag : style & ~flag;
        }
    }

    public class GridBorder
    {
        public GridBorder(GridBorderStyle style)
        {
            Style = style;
        }

        public GridBorderStyle Style { get; }
    }

    public class GridBordersInfo
    {
        public GridBorder Top { get; set; }

        public GridBorder Bottom { get; set; }

        public GridBorder Left { get; set; }

        public GridBorder Right { get; set; }
    }

    public class GridCheckBoxOptions
    {
        public string CheckedValue { get; set; }

        public string UncheckedValue { get; set; }
    }

    public class GridBaseStyle
    {
        public string Name { get; set; }

        public GridStyleInfo StyleInfo { get; } = new GridStyleInfo();
    }
}
