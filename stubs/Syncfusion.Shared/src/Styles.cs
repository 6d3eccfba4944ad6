// Stand-in for Syncfusion.Styles.StyleInfoBase and StyleModifyType (Syncfusion.Shared): a style is
// a bag of the values set on it; ModifyStyle puts another style's set values over this one.
using System.Collections.Generic;

namespace Syncfusion.Styles
{
    public enum StyleModifyType
    {
        // The other style's set values replace these.
        Override,
        // Only values not yet set here are taken.
        ApplyNew,
        // As Override: the values set in the other style are the changes.
        Changes,
        // This style becomes a copy of the other.
        Copy,
        // The values set in the other style are reset here.
        Remove
    }

    public abstract class StyleInfoBase
    {
        public void ModifyStyle(StyleInfoBase style, StyleModifyType type)
        {
            if (style == null)
                return;
            if (type == StyleModifyType.Copy)
                foreach (string key in new List<string>(SetKeys()))
                    ResetValue(key);
            foreach (string key in style.SetKeys())
            {
                if (type == StyleModifyType.Remove)
                    ResetValue(key);
                else if (type != StyleModifyType.ApplyNew || !IsValueSet(key))
                    SetValue(key, style.GetValue(key));
            }
        }

        protected abstract IEnumerable<string> SetKeys();

        protected abstract bool IsValueSet(string key);

        protected abstract object GetValue(string key);

        protected abstract void SetValue(string key, object value);

        protected abstract void ResetValue(string key);
    }
}
