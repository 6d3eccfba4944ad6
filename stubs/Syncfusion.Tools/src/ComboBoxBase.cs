// Stand-in for Syncfusion.Windows.Forms.Tools.ComboBoxBase, ComboDropDown, ComboBoxAdv and
// ComboBoxBaseDataBound (Syncfusion.Tools): combo boxes. ComboBoxBase is a Windows Forms ComboBox
// (it is its own ListControl) that may show another control (PopupControl, such as a
// GridListControl) as its drop-down, may be read-only, and cuts its selected text; ComboDropDown has the text box's MaxLength and TextAlign;
// ComboBoxBaseDataBound lists a data source's items; ComboBoxAdv finds items by typed text and
// takes up to 32767 typed characters.
// PopupControlContainer is the drop-down window.
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Tools
{
    public class ComboBoxBase : ComboBox
    {
        private ListControl _listControl;
        private readonly PopupControlContainer _popupContainer = new PopupControlContainer();
        private Control _popupControl;

        // The list of the items: the combo itself, or a list control set in its place.
        public ListControl ListControl
        {
            get { return _listControl ?? this; }
            set { _listControl = value; }
        }

        // A click in the shown drop-down (MouseClickPoint in screen coordinates); cancelled, the
        // drop-down stays open, else it closes as Done.
        public event MouseClickCancelEventHandler DropDownCloseOnClick;

        // The drop-down window showing PopupControl.
        public PopupControlContainer PopupContainer => _popupContainer;

        // The edit part. Mono's ComboBox keeps it in a private TextBox field (none in the
        // DropDownList style: then a detached text box stands for it).
        public TextBox TextBox
        {
            get
            {
                foreach (var f in typeof(ComboBox).GetFields(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic))
                    if (typeof(TextBox).IsAssignableFrom(f.FieldType) && f.GetValue(this) is TextBox t)
                        return t;
                return _detachedTextBox ?? (_detachedTextBox = new TextBox { Text = Text });
            }
        }
        private TextBox _detachedTextBox;

        // Kept only: the combo is drawn in its own colours.
        public bool UseColors { get; set; } = true;

        // A read-only combo takes no typed text and does not drop down.
        public bool ReadOnly { get; set; }

        public bool IsCutEnabled()
        {
            return !ReadOnly && DropDownStyle != ComboBoxStyle.DropDownList && SelectionLength > 0;
        }

        public bool IsPasteEnabled()
        {
            return !ReadOnly && DropDownStyle != ComboBoxStyle.DropDownList && Clipboard.ContainsText();
        }

        // Moves the selected text to the clipboard.
        public void Cut()
        {
            if (!IsCutEnabled())
                return;
            Clipboard.SetText(SelectedText);
            SelectedText = "";
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (ReadOnly)
                e.Handled = true;
        }

        // The control shown as the drop-down instead of the list (hidden until it drops down).
        public Control PopupControl
        {
            get { return _popupControl; }
            set
            {
                _popupControl = value;
                if (value != null)
                {
                    value.Visible = false;
                    WatchClicks(value);
                }
            }
        }

        protected override void OnDropDown(System.EventArgs e)
        {
            // The list shown in the drop-down keeps its selected item (Mono's grid resets it).
            int selected = ListControl.SelectedIndex;
            base.OnDropDown(e);
            if (ReadOnly)
                DroppedDown = false;
            if (PopupControl == null || ReadOnly)
                return;
            DroppedDown = false;
            _popupContainer.Width = System.Math.Max(_popupContainer.Width, Width);
            _popupContainer.ShowPopup(this, PopupControl, PopupControl.Height > 0 ? PopupControl.Height : 150);
            if (ListControl != this && ListControl.SelectedIndex != selected)
                ListControl.SelectedIndex = selected;
        }

        private void WatchClicks(Control control)
        {
            control.MouseClick += PopupControl_MouseClick;
            foreach (Control child in control.Controls)
                WatchClicks(child);
        }

        private void PopupControl_MouseClick(object sender, MouseEventArgs e)
        {
            if (!_popupContainer.IsShowing())
                return;
            var args = new MouseClickCancelEventArgs(((Control)sender).PointToScreen(e.Location));
            DropDownCloseOnClick?.Invoke(this, args);
            if (!args.Cancel)
                _popupContainer.HidePopup(PopupCloseType.Done);
        }
    }

    public class PopupClosedEventArgs : System.EventArgs
    {
        public PopupClosedEventArgs(PopupCloseType popupCloseType)
        {
            PopupCloseType = popupCloseType;
        }

        public PopupCloseType PopupCloseType { get; }
    }

    public delegate void PopupClosedEventHandler(object sender, PopupClosedEventArgs e);

    public class MouseClickCancelEventArgs : System.ComponentModel.CancelEventArgs
    {
        public MouseClickCancelEventArgs(System.Drawing.Point mouseClickPoint)
        {
            MouseClickPoint = mouseClickPoint;
        }

        public System.Drawing.Point MouseClickPoint { get; }
    }

    public delegate void MouseClickCancelEventHandler(object sender, MouseClickCancelEventArgs e);

    // The drop-down window of a combo: shows a control under its owner and tells how it closed
    // (CloseUp): Done by a chosen item, Canceled, or Deactivated when focus went elsewhere.
    public class PopupControlContainer : ToolStripDropDown
    {
        private PopupCloseType _closeType = PopupCloseType.Deactivated;
        private ToolStripControlHost _host;

        public PopupControlContainer()
        {
            AutoSize = false;
        }

        public event PopupClosedEventHandler CloseUp;

        public bool IsShowing()
        {
            return Visible;
        }

        public void ShowPopup(Control owner, Control content, int height)
        {
            if (_host == null || _host.Control != content)
            {
                Items.Clear();
                _host = new ToolStripControlHost(content) { AutoSize = false };
                Items.Add(_host);
            }
            Height = height;
            _host.Size = new System.Drawing.Size(Width, height);
            _closeType = PopupCloseType.Deactivated;
            content.Visible = true;
            Show(owner, 0, owner.Height);
        }

        public void HidePopup(PopupCloseType closeType)
        {
            _closeType = closeType;
            Close();
        }

        // Mono gives a shown drop-down all the keys until it is dismissed, not only closed: closed,
        // it lets them go.
        private static readonly System.Reflection.PropertyInfo KeyboardActive = typeof(ToolStrip).GetProperty("KeyboardActive", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);

        protected override void OnClosed(ToolStripDropDownClosedEventArgs e)
        {
            base.OnClosed(e);
            KeyboardActive?.SetValue(this, false, null);
            CloseUp?.Invoke(this, new PopupClosedEventArgs(_closeType));
        }
    }

    public class ComboDropDown : ComboBoxBase
    {
        private HorizontalAlignment _textAlign = HorizontalAlignment.Left;

        // Kept only: a Windows Forms ComboBox aligns its text to the left.
        public HorizontalAlignment TextAlign
        {
            get { return _textAlign; }
            set { _textAlign = value; }
        }
    }

    public class ComboBoxBaseDataBound : ComboDropDown
    {
    }

    // A combo of its own items whose typed text selects the first item starting with it.
    public class ComboBoxAdv : ComboBoxBase
    {
        // Typed text may be as long as its edit box takes by default.
        public ComboBoxAdv()
        {
            MaxLength = 32767;
        }

        protected override void OnTextChanged(System.EventArgs e)
        {
            base.OnTextChanged(e);
            if (DroppedDown)
                SetPopupText(Text);
        }

        // Selects the item the text starts (none for no text).
        protected virtual void SetPopupText(string value)
        {
            ListControl.SelectedIndex = string.IsNullOrEmpty(value) ? -1 : FindItem(value, false, -1, true);
        }

        // The text of the selected item.
        protected string GetPopupText()
        {
            return SelectedIndex >= 0 ? GetItemText(Items[SelectedIndex]) : "";
        }

        // The index of the first item after start whose text starts with prefix, selected if asked;
        // -1 if none.
        protected virtual int FindItem(string prefix, bool select, int start, bool ignoreCase)
        {
            var comparison = ignoreCase ? System.StringComparison.CurrentCultureIgnoreCase : System.StringComparison.CurrentCulture;
            for (int i = start + 1; i < Items.Count; i++)
            {
                if (GetItemText(Items[i]).StartsWith(prefix ?? "", comparison))
                {
                    if (select)
                        SelectedIndex = i;
                    return i;
                }
            }
            return -1;
        }
    }
}
