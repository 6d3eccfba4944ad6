/*
 * Extends ComboBoxAdv to change keyboard handling and popup text syncing when the text box is
 * editable. ProcessCmdKey offers each key to ProcessKey first. ProcessKey closes an open popup on
 * Return, hands a listed set of navigation, editing and Alt keys back to the base, and swallows
 * text keys once MaxLength is reached. It forwards every other key to a non-public ProcessKey
 * found by reflection two levels up the type chain. While the popup shows, typed text is copied
 * into it, and the list selection is cleared when the popup text no longer matches.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using System.ComponentModel;
using Syncfusion.Windows.Forms.Tools;
using Syncfusion.Windows.Forms;  

namespace Sage.Windows.Forms.Shared
{
    public class ComboBoxAdv1
        : Syncfusion.Windows.Forms.Tools.ComboBoxAdv
    {
        /// <summary>
        /// Cache for the reflected method, filled on first use by ProcessKeyEncapViolator.
        /// </summary>
        MethodInfo _refViolator = null;
        private bool _bExecuteDefaultFindItem = false;

        public ComboBoxAdv1()
            : base()
        {
            // This field is only ever set to false, so FindItem always passes -1 in place of the
            // caller's start.
            this._bExecuteDefaultFindItem = false;
        }

        private MethodInfo ProcessKeyEncapViolator
        {
            get
            {
                // A failed lookup leaves the cache null, so the lookup is tried again on each
                // access and callers must check for null.
                if (_refViolator == null)
                {
                    // The lookup starts from the runtime type, walks up two base types, and
                    // matches only non-public instance methods named ProcessKey.
                    _refViolator =
                        this.GetType().BaseType.BaseType.GetMethod(
                        "ProcessKey",
                        BindingFlags.NonPublic | BindingFlags.Instance
                        );

                }
                return _refViolator;
            }
        }

        protected override bool ProcessCmdKey(
            ref Message msg, Keys keyData)
        {
            if (!this.TextBox.ReadOnly)
            {
                // True means ProcessKey consumed the key, and the base never sees it.
                if (this.ProcessKey(keyData))
                    return true;
                return base.ProcessCmdKey(ref msg, keyData);
            }
            // A read-only text box skips ProcessKey entirely.
            return base.ProcessCmdKey(ref msg, keyData);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (this.PopupControl != null)
            {
                // The text is pushed into the popup only while the popup is open.
                if (this.PopupContainer.IsShowing())
                    this.SetPopupText(this.Text);
            }
        }

        protected override void SetPopupText(string value)
        {
            // For empty text: if the combo still shows text, the popup is left alone. Otherwise
            // the list selection is cleared before the popup text is emptied.
            if (value == null || value == string.Empty)
            {
                if (this.Text.Length > 0)
                    return;
                this.ListControl.SelectedIndex = -1;
            }
            if (this.PopupControl != null)
            {
                this.PopupControl.Text = value;
            }
            // After the copy, a popup text that differs from value clears the list selection.
            if (this.GetPopupText().CompareTo(value) != 0)
            {
                this.ListControl.SelectedIndex = -1;
            }
        }

        protected override int FindItem(string prefix, bool select, int start, bool ignoreCase)
        {
            if (_bExecuteDefaultFindItem)
                return base.FindItem(prefix, select, start, ignoreCase);
            else
                return base.FindItem(prefix, select, -1, ignoreCase);
        }

        private bool ProcessKey(Keys key)
        {
            if (this.TextBox.ReadOnly)
                return false;
            switch (key)
            {
                case Keys.Return:
                    // Return is consumed only to close an open popup as Canceled. With the popup
                    // closed, it falls out to false and goes to the base.
                    if (!this.PopupContainer.IsShowing())
                        break;
                    this.PopupContainer.HidePopup(PopupCloseType.Canceled);
                    return true;
                case Keys.Back:
                case Keys.Tab:
                case Keys.CapsLock:
                case Keys.Up:
				case Keys.Down:
                case Keys.Escape:
                case Keys.Home:
                case Keys.End:
                case Keys.Left:
                case Keys.Right:
                case Keys.Delete:
                case Keys.Shift:
                case (Keys.Shift | Keys.Tab):
                case (Keys.Shift | Keys.End):
                case (Keys.Shift | Keys.Home):
                case (Keys.Shift | Keys.Left):
                case (Keys.Shift | Keys.Right):
                case (Keys.Shift | Keys.Insert):
                case (Keys.Control | Keys.C):
                case (Keys.Control | Keys.V):
                case (Keys.Control | Keys.X):
                case (Keys.Alt | Keys.Down):
                case (Keys.Alt | Keys.A):
                case (Keys.Alt | Keys.C):
                case (Keys.Alt | Keys.E):
                case (Keys.Alt | Keys.L):
                case (Keys.Alt | Keys.N):
                case (Keys.Alt | Keys.S):
                case (Keys.Alt | Keys.U):
                    // Returning false sends these keys on to the base ProcessCmdKey.
                    return false;
                default:
                    // At MaxLength with nothing selected, a key that could add text is swallowed so
                    // the text cannot grow. With a selection, typing replaces it instead. For example, MaxLength
                    // 10 with 10 characters and no selection swallows the key.
                    if (this.Text.Length >= this.MaxLength && this.TextBox.SelectionLength <= 0
                        && (key & (Keys.Control | Keys.Alt)) == 0
                        && !((key & Keys.KeyCode) >= Keys.F1 && (key & Keys.KeyCode) <= Keys.F24)
                        && (key & Keys.KeyCode) != Keys.PageUp && (key & Keys.KeyCode) != Keys.PageDown)
                        return true;
                    else if (ProcessKeyEncapViolator != null)
                        return (bool)ProcessKeyEncapViolator.Invoke(this, new object[] { key });
                    // Reached when the reflected method is missing, so the key is left to the
                    // base.
                    break;
            }
            return false;
        }
    }
}
