// Stand-in for the cell models and renderers of Syncfusion.Windows.Forms.Grid (Syncfusion.Grid):
// a cell model (one per CellType, in the model's CellModels) turns a cell's value into its text
// and formatted text and parses typed text back; a renderer (one per cell model and grid) edits
// and draws the current cell. Here the DataGridView draws and edits: a renderer prepares the
// style a cell is drawn with (OnDraw; given a Graphics, it draws over a column header), takes the keys and text changes of the editing text box
// (OnKeyPress, TextBoxChanged) and checks the typed text (OnValidate); GridCellValueConvert parses
// text into typed values. A renderer may host its own control instead (SetControl): it then draws
// its cells (OnDraw, the button at the right taking the model's ButtonBarSize), shows the control
// over the current cell while it is edited, takes the control's characters and the cell's clicks, and
// is initialized, activated, begins, saves and is deactivated by the current cell.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Runtime.Serialization;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridCellModelCollection : IEnumerable
    {
        private readonly GridModel _model;
        private readonly Dictionary<string, GridCellModelBase> _models = new Dictionary<string, GridCellModelBase>(StringComparer.OrdinalIgnoreCase);

        internal GridCellModelCollection(GridModel model)
        {
            _model = model;
            var textBox = new GridTextBoxCellModel(model);
            _models["TextBox"] = textBox;
            _models["OriginalTextBox"] = textBox;
            _models["Static"] = new GridStaticCellModel(model);
            _models["Header"] = new GridHeaderCellModel(model);
            _models["ColumnHeaderCell"] = _models["Header"];
            _models["RowHeaderCell"] = _models["Header"];
            _models["ComboBox"] = new GridComboBoxCellModel(model);
            _models["CheckBox"] = new GridCheckBoxCellModel(model);
            _models["Currency"] = new GridCurrencyTextBoxCellModel(model);
            _models["MonthCalendar"] = new GridDropDownMonthCalendarCellModel(model);
            _models["MaskEdit"] = new GridMaskEditCellModel(model);
        }

        internal event CollectionChangeEventHandler Changed;

        public GridCellModelBase this[string cellType] => Find(cellType);

        public int Count => _models.Count;

        public void Add(string cellType, GridCellModelBase cellModel)
        {
            _models[cellType] = cellModel;
            Changed?.Invoke(this, new CollectionChangeEventArgs(CollectionChangeAction.Add, cellModel));
        }

        public bool ContainsCellModel(string cellType)
        {
            return cellType != null && _models.ContainsKey(cellType);
        }

        internal GridCellModelBase Find(string cellType)
        {
            GridCellModelBase cellModel;
            return cellType != null && _models.TryGetValue(cellType, out cellModel) ? cellModel : null;
        }

        public IEnumerator GetEnumerator()
        {
            return _models.Values.GetEnumerator();
        }
    }

    public abstract class GridCellModelBase
    {
        private static readonly GridCellModelCollection FreeModels = new GridCellModelCollection(null);

        protected GridCellModelBase(GridModel grid)
        {
            Model = grid;
        }

        protected GridCellModelBase(SerializationInfo info, StreamingContext context)
        {
        }

        public GridModel Model { get; }

        public Size ButtonBarSize { get; set; }

        public abstract GridCellRendererBase CreateRenderer(GridControlBase control);

        // The value as text.
        public virtual string GetText(GridStyleInfo style, object value)
        {
            return GridCellValueConvert.GetText(value, style);
        }

        // Takes typed text as the value (typed, when the style names a value type).
        public virtual bool ApplyText(GridStyleInfo style, string text)
        {
            style.CellValue = GridCellValueConvert.ParseLenient(text, style);
            return true;
        }

        // The value as the cell shows it.
        public virtual string GetFormattedText(GridStyleInfo style, object value, int textInfo)
        {
            return GridCellValueConvert.FormatValue(value, style);
        }

        // Takes shown text (with separators and symbols) as the value.
        public virtual bool ApplyFormattedText(GridStyleInfo style, string text, int textInfo)
        {
            return ApplyText(style, text);
        }

        // The cell's size inside its borders; empty for a hidden row or column.
        public virtual Size GetCellClientSize(int rowIndex, int colIndex, GridStyleInfo style)
        {
            if (Model == null || Model.Cols.Hidden[colIndex] || Model.Rows.Hidden[rowIndex])
                return Size.Empty;
            return new Size(Math.Max(0, Model.ColWidths[colIndex] - 1), Math.Max(0, Model.RowHeights[rowIndex] - 1));
        }

        public virtual void SetActiveText(int rowIndex, int colIndex, string text)
        {
            Model?.Grid.CurrentCell.Renderer?.SetControlText(text);
        }

        // The cell model of a style's CellType, from its grid or the free ones.
        internal static GridCellModelBase For(GridStyleInfo style)
        {
            GridCellModelCollection models = style.Identity?.Model.CellModels ?? FreeModels;
            return models.Find(style.CellType) ?? models.Find("TextBox");
        }
    }

    public class GridTextBoxCellModel : GridCellModelBase
    {
        public GridTextBoxCellModel(GridModel grid) : base(grid)
        {
        }

        protected GridTextBoxCellModel(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public override GridCellRendererBase CreateRenderer(GridControlBase control)
        {
            return new GridTextBoxCellRenderer(control, this);
        }

        public override bool ApplyFormattedText(GridStyleInfo style, string text, int textInfo)
        {
            if (style.CellValueType == null || style.CellValueType == typeof(string))
                return ApplyText(style, text);
            style.CellValue = text.Trim().Length == 0 ? (object)DBNull.Value
                : GridCellValueConvert.Parse(text, style.CellValueType, style.CultureInfo?.NumberFormat, style.Format);
            return true;
        }
    }

    public class GridStaticCellModel : GridCellModelBase
    {
        public GridStaticCellModel(GridModel grid) : base(grid)
        {
        }

        public override GridCellRendererBase CreateRenderer(GridControlBase control)
        {
            return new GridStaticCellRenderer(control, this);
        }
    }

    public class GridHeaderCellModel : GridStaticCellModel
    {
        public GridHeaderCellModel(GridModel grid) : base(grid)
        {
        }
    }

    // A list cell: the value is a ValueMember of DataSource (or an item of ChoiceList), shown as
    // its DisplayMember.
    public class GridComboBoxCellModel : GridTextBoxCellModel
    {
        public GridComboBoxCellModel(GridModel grid) : base(grid)
        {
        }

        public override string GetFormattedText(GridStyleInfo style, object value, int textInfo)
        {
            object shown = GridCellValueConvert.LookUp(style, value, style.ValueMember, style.DisplayMember);
            return shown != null ? Convert.ToString(shown) : base.GetFormattedText(style, value, textInfo);
        }

        public override bool ApplyFormattedText(GridStyleInfo style, string text, int textInfo)
        {
            object value = GridCellValueConvert.LookUp(style, text, style.DisplayMember, style.ValueMember);
            if (value != null)
            {
                style.CellValue = value;
                return true;
            }
            return base.ApplyFormattedText(style, text, textInfo);
        }
    }

    // A check box: the value is CheckBoxOptions.CheckedValue or UncheckedValue.
    public class GridCheckBoxCellModel : GridCellModelBase
    {
        public GridCheckBoxCellModel(GridModel grid) : base(grid)
        {
        }

        public override GridCellRendererBase CreateRenderer(GridControlBase control)
        {
            return new GridCheckBoxCellRenderer(control, this);
        }
    }

    // A currency cell: shown with the currency symbol, group separator and decimals of
    // CurrencyEdit.
    public class GridCurrencyTextBoxCellModel : GridTextBoxCellModel
    {
        public GridCurrencyTextBoxCellModel(GridModel grid) : base(grid)
        {
        }

        public override string GetFormattedText(GridStyleInfo style, object value, int textInfo)
        {
            if (value == null || value is DBNull || Convert.ToString(value).Length == 0)
                return style.CurrencyEdit.NullString;
            decimal number;
            if (!decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, out number))
                return Convert.ToString(value);
            var format = (NumberFormatInfo)(style.CultureInfo ?? CultureInfo.CurrentCulture).NumberFormat.Clone();
            format.CurrencyDecimalDigits = style.CurrencyEdit.CurrencyDecimalDigits;
            format.CurrencyGroupSeparator = style.CurrencyEdit.CurrencyGroupSeparator;
            format.CurrencySymbol = style.CurrencyEdit.CurrencySymbol;
            format.CurrencyNegativePattern = style.CurrencyEdit.CurrencyNegativePattern;
            return number.ToString("C", format);
        }
    }

    public class GridDropDownMonthCalendarCellModel : GridTextBoxCellModel
    {
        public GridDropDownMonthCalendarCellModel(GridModel grid) : base(grid)
        {
        }
    }

    public class GridMaskEditCellModel : GridTextBoxCellModel
    {
        public GridMaskEditCellModel(GridModel grid) : base(grid)
        {
        }
    }

    // Turns text into values of a type and values into shown text.
    public static class GridCellValueConvert
    {
        // The text parsed into a value of valueType (with the number format and format given);
        // throws FormatException when it is no such value.
        public static object Parse(string text, Type valueType, IFormatProvider provider, string format)
        {
            if (valueType == null || valueType == typeof(string) || valueType == typeof(object))
                return text;
            if (text == null || text.Trim().Length == 0)
                return DBNull.Value;
            Type type = Nullable.GetUnderlyingType(valueType) ?? valueType;
            provider = provider ?? CultureInfo.CurrentCulture;
            string trimmed = text.Trim();
            if (type == typeof(DateTime))
                return DateTime.Parse(trimmed, provider);
            if (type == typeof(bool))
            {
                if (trimmed == "1")
                    return true;
                if (trimmed == "0")
                    return false;
                return bool.Parse(trimmed);
            }
            if (type.IsEnum)
                return Enum.Parse(type, trimmed, true);
            if (type == typeof(decimal) || type == typeof(double) || type == typeof(float))
            {
                bool percent = format != null && format.ToUpperInvariant() == "P";
                string number = trimmed.Replace("%", "").Trim();
                decimal value = decimal.Parse(number, NumberStyles.Any, provider);
                if (percent)
                    value /= 100m;
                return Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
            }
            if (type.IsPrimitive)
                return Convert.ChangeType(decimal.Parse(trimmed, NumberStyles.Any, provider), type, CultureInfo.InvariantCulture);
            return Convert.ChangeType(trimmed, type, provider);
        }

        public static string GetText(object value, GridStyleInfo style)
        {
            if (value == null || value is DBNull)
                return "";
            IFormatProvider provider = style?.CultureInfo ?? (IFormatProvider)CultureInfo.CurrentCulture;
            return Convert.ToString(value, provider);
        }

        public static string FormatValue(object value, GridStyleInfo style)
        {
            if (value == null || value is DBNull)
                return "";
            var formattable = value as IFormattable;
            string format = style?.Format ?? "";
            IFormatProvider provider = style?.CultureInfo ?? (IFormatProvider)CultureInfo.CurrentCulture;
            if (formattable != null && format.Length > 0)
            {
                try
                {
                    return formattable.ToString(format, provider);
                }
                catch (FormatException)
                {
                }
            }
            return GetText(value, style);
        }

        // Parsed into the style's value type when it is one; else kept as typed (strict styles
        // throw).
        internal static object ParseLenient(string text, GridStyleInfo style)
        {
            Type type = style.CellValueType;
            if (type == null || type == typeof(string) || type == typeof(object))
                return text;
            try
            {
                return Parse(text, type, style.CultureInfo, null);
            }
            catch (Exception) when (!style.StrictValueType)
            {
                return text;
            }
        }

        // The item of a list cell whose `from` member equals the value, read at its `to` member.
        internal static object LookUp(GridStyleInfo style, object value, string from, string to)
        {
            IList list = ListOf(style.DataSource);
            if (list == null || value == null || value is DBNull)
                return null;
            PropertyDescriptorCollection properties = list.Count > 0 ? TypeDescriptor.GetProperties(list[0]) : null;
            foreach (object item in list)
            {
                object key = Member(item, from, properties);
                if (key != null && string.Equals(Convert.ToString(key), Convert.ToString(value), StringComparison.OrdinalIgnoreCase))
                    return Member(item, to, properties);
            }
            return null;
        }

        private static object Member(object item, string name, PropertyDescriptorCollection properties)
        {
            if (string.IsNullOrEmpty(name))
                return item;
            PropertyDescriptor property = properties?.Find(name, true);
            return property != null ? property.GetValue(item) : item;
        }

        private static IList ListOf(object dataSource)
        {
            if (dataSource is IListSource)
                return ((IListSource)dataSource).GetList();
            return dataSource as IList;
        }
    }

    public static class GridUtil
    {
        public static bool IsSet(int value, int flag)
        {
            return (value & flag) == flag;
        }
    }

    public abstract class GridCellRendererBase : IDisposable
    {
        private Control _control;
        private string _controlText = "";
        private GridStyleInfo _styleInfo;
        private int _styleRow = -1;
        private int _styleCol = -1;

        protected GridCellRendererBase(GridControlBase grid, GridCellModelBase cellModel)
        {
            Grid = grid;
            Model = cellModel;
        }

        public GridControlBase Grid { get; }

        public GridCellModelBase Model { get; }

        public int RowIndex { get; set; } = -1;

        public int ColIndex { get; set; } = -1;

        public GridCurrentCell CurrentCell => Grid.CurrentCell;

        // The control editing the current cell; null while it is not edited.
        public Control Control => _control;

        public bool SupportsFocusControl { get; set; } = true;

        public virtual bool HasFocusControl => _control != null && _control.Focused;

        // The renderer edits its cell with its own control (SetControl).
        internal bool HostsControl { get; private set; }

        // Set up for the current cell (Initialize) until deactivated.
        public bool Initalized { get; private set; }

        // The value the control holds.
        public object ControlValue { get; set; }

        protected virtual bool IsDroppedDown => (_control as ComboBox)?.DroppedDown ?? false;

        internal bool DroppedDown => IsDroppedDown;

        // The style of the cell this renderer is at (kept while it stays there).
        public GridStyleInfo StyleInfo
        {
            get
            {
                if (_styleInfo == null || _styleRow != RowIndex || _styleCol != ColIndex)
                {
                    _styleInfo = Grid.GetViewStyle(RowIndex, ColIndex);
                    _styleRow = RowIndex;
                    _styleCol = ColIndex;
                }
                return _styleInfo;
            }
        }

        // The text being edited.
        public string ControlText
        {
            get { return _control != null ? _control.Text : _controlText; }
            set { SetControlText(value); }
        }

        public virtual bool CanCopy()
        {
            return true;
        }

        public virtual bool CanCut()
        {
            return _control is TextBoxBase;
        }

        public virtual bool CanPaste()
        {
            return _control is TextBoxBase && Clipboard.ContainsText();
        }

        public virtual bool Paste()
        {
            var textBox = _control as TextBoxBase;
            if (textBox == null)
                return false;
            textBox.Paste();
            return true;
        }

        public virtual bool Cut()
        {
            var textBox = _control as TextBoxBase;
            if (textBox == null)
                return false;
            textBox.Cut();
            return true;
        }

        // The cell's area inside its grid lines, in the grid's client coordinates.
        public GridCellLayout GetCellLayout(int rowIndex, int colIndex, GridStyleInfo style)
        {
            return new GridCellLayout(GridCellLayout.ClientOf(Grid.CellRectangle(rowIndex, colIndex)));
        }

        public virtual bool IsReadOnly()
        {
            return Grid.ReadOnly || Grid.GetViewStyle(RowIndex, ColIndex).ReadOnly;
        }

        // Whether the text can be the value of the cell (of its CellValueType).
        public virtual bool ValidateString(string text)
        {
            GridStyleInfo style = StyleInfo;
            try
            {
                GridCellValueConvert.Parse(text, style.CellValueType, style.CultureInfo?.NumberFormat, style.Format);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        // Whether a control belongs to the edit of the cell (the hosted control or one inside it).
        public virtual bool IsRelatedControl(Control control, bool askPopupParent)
        {
            return control != null && _control != null && (control == _control || _control.Contains(control));
        }

        // Sets the renderer up for the current cell.
        public void Initialize(int rowIndex, int colIndex)
        {
            SetCell(rowIndex, colIndex);
            OnInitialize(rowIndex, colIndex);
            Initalized = true;
        }

        // The control the renderer edits its cells with; its typed characters go to OnKeyPress.
        protected void SetControl(Control control)
        {
            _control = control;
            HostsControl = true;
            control.KeyPress += (sender, e) => { if (CurrentCell.IsEditing) OnKeyPress(e); };
        }

        // Shows a value as the control's text.
        protected void InitializeControlText(object value)
        {
            ControlText = Model.GetFormattedText(StyleInfo, value, -1);
        }

        protected virtual void OnInitialize(int rowIndex, int colIndex)
        {
        }

        protected virtual void OnActivated()
        {
        }

        protected virtual void OnDeactived(int rowIndex, int colIndex)
        {
        }

        protected virtual void OnBeginEdit()
        {
        }

        protected virtual void OnCloseDropDown(PopupCloseType reason)
        {
        }

        protected virtual void OnClick(int rowIndex, int colIndex, MouseEventArgs e)
        {
        }

        protected virtual void OnDoubleClick(int rowIndex, int colIndex, MouseEventArgs e)
        {
        }

        // False cancels the clearing of the cell by Delete or Backspace.
        protected virtual bool OnDeleting()
        {
            return true;
        }

        // Raises the grid's CurrentCellChanging; false when a handler refuses the change.
        protected bool NotifyCurrentCellChanging()
        {
            return Grid.RaiseCurrentCellChanging();
        }

        // Raises the grid's CurrentCellChanged.
        protected virtual void NotifyCurrentCellChanged()
        {
            Grid.RaiseCurrentCellChanged();
        }

        // The cell's rectangle in the grid's client coordinates.
        public Rectangle GetCellClientRectangle(int rowIndex, int colIndex, GridStyleInfo style, bool clipped)
        {
            return Grid.CellRectangle(rowIndex, colIndex);
        }

        public Rectangle GetCellBoundsCore(int rowIndex, int colIndex, bool clipped)
        {
            return Grid.CellRectangle(rowIndex, colIndex);
        }

        public void Dispose()
        {
            Dispose(true);
        }

        protected virtual void Dispose(bool disposing)
        {
        }

        // Changes the style the cell is drawn with (the grid draws it afterwards).
        protected virtual void OnDraw(Graphics g, Rectangle clientRectangle, int rowIndex, int colIndex, GridStyleInfo style)
        {
        }

        protected virtual bool OnValidate()
        {
            return true;
        }

        protected virtual bool OnSaveChanges()
        {
            return true;
        }

        protected virtual void OnKeyPress(KeyPressEventArgs e)
        {
        }

        protected virtual void OnKeyDown(KeyEventArgs e)
        {
        }

        internal void Activate(int rowIndex, int colIndex)
        {
            Initialize(rowIndex, colIndex);
            OnActivated();
        }

        internal void Deactivate()
        {
            if (!Initalized)
                return;
            Initalized = false;
            OnDeactived(RowIndex, ColIndex);
        }

        internal void BeginEdit()
        {
            OnBeginEdit();
        }

        internal void SaveChanges()
        {
            OnSaveChanges();
        }

        internal void CloseDropDown(PopupCloseType reason)
        {
            OnCloseDropDown(reason);
        }

        internal void RaiseClick(int rowIndex, int colIndex, MouseEventArgs e, bool twice)
        {
            if (twice)
                OnDoubleClick(rowIndex, colIndex, e);
            else
                OnClick(rowIndex, colIndex, e);
        }

        internal void SetCell(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        internal void SetControlText(string text)
        {
            _controlText = text ?? "";
            if (_control != null && _control.Text != _controlText)
                _control.Text = _controlText;
        }

        internal void Draw(Graphics g, Rectangle clientRectangle, int rowIndex, int colIndex, GridStyleInfo style)
        {
            OnDraw(g, clientRectangle, rowIndex, colIndex, style);
        }

        internal void PrepareDraw(GridStyleInfo style, int rowIndex, int colIndex)
        {
            OnDraw(null, Rectangle.Empty, rowIndex, colIndex, style);
        }

        // Runs the renderer's validation of the edited text; a failure raises ValidateFailed.
        internal bool RaiseValidate()
        {
            if (OnValidate())
                return true;
            Grid.RaiseValidateFailed(RowIndex, ColIndex);
            return false;
        }

        internal void RaiseKeyPress(KeyPressEventArgs e)
        {
            OnKeyPress(e);
        }

        internal void RaiseKeyDown(KeyEventArgs e)
        {
            OnKeyDown(e);
        }

        internal virtual void OnTextChanged(object sender, EventArgs e)
        {
        }

        internal virtual void Attach(Control control)
        {
            _control = control;
            _styleInfo = null;
        }

        internal virtual void Detach()
        {
            if (_control != null)
                _controlText = _control.Text;
            _control = null;
            _styleInfo = null;
        }
    }

    // Where a cell lies: its client area, inside the grid lines.
    public class GridCellLayout
    {
        internal GridCellLayout(Rectangle clientRectangle)
        {
            ClientRectangle = clientRectangle;
        }

        public Rectangle ClientRectangle { get; }

        // A cell's bounds less the grid lines at its right and bottom.
        internal static Rectangle ClientOf(Rectangle cell)
        {
            return new Rectangle(cell.X, cell.Y, Math.Max(0, cell.Width - 1), Math.Max(0, cell.Height - 1));
        }
    }

    public class GridTextBoxCellRenderer : GridCellRendererBase
    {
        public GridTextBoxCellRenderer(GridControlBase grid, GridTextBoxCellModel cellModel) : base(grid, cellModel)
        {
        }

        protected GridTextBoxCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel)
        {
        }

        // The text box editing the current cell.
        public TextBox TextBox => Control as TextBox;

        public TextBox TextBoxControl => TextBox;

        public string TextBoxText
        {
            get { return ControlText; }
            set { ControlText = value; }
        }

        // The edited text changed.
        protected virtual void TextBoxChanged(object sender, EventArgs e)
        {
        }

        internal override void OnTextChanged(object sender, EventArgs e)
        {
            TextBoxChanged(sender, e);
        }
    }

    public class GridStaticCellRenderer : GridCellRendererBase
    {
        public GridStaticCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel)
        {
        }
    }

    public class GridCheckBoxCellRenderer : GridCellRendererBase
    {
        public GridCheckBoxCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel)
        {
        }
    }

    // A text box for a grid cell (used to read the clipboard the way the cell would).
    public class GridTextBoxControl : TextBox
    {
        public GridTextBoxControl(GridTextBoxCellRenderer renderer)
        {
            Renderer = renderer;
            Multiline = true;
        }

        public GridTextBoxCellRenderer Renderer { get; }

        public new void Paste()
        {
            if (Clipboard.ContainsText())
                SelectedText = Clipboard.GetText();
        }
    }

    // The editing controls of currency and masked cells.
    public class GridCurrencyTextBox : TextBox
    {
    }

    public class GridMaskedEditBox : TextBox
    {
    }
}
