// Stand-in for Syncfusion.Windows.Forms.ScrollControl (Syncfusion.Shared), the base of the grids:
// here a DataGridView, so that every grid shows its rows in a Windows Forms control. It adds the
// update bracket the grids are driven with (BeginUpdate/EndUpdate repaint once at the end) and
// raises HorizontalScroll/VerticalScroll as the view scrolls.
using System;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms
{
    [Flags]
    public enum BeginUpdateOptions
    {
        None = 0,
        Invalidate = 1,
        Scroll = 2,
        SynchronizeScrollBars = 4,
        InvalidateAndScroll = Invalidate | Scroll
    }

    public enum PopupCloseType
    {
        None,
        Done,
        Canceled,
        Deactivated
    }

    public class ScrollControl : DataGridView
    {
        private int _updating;
        private BeginUpdateOptions _updateOptions;

        public event ScrollEventHandler HorizontalScroll;

        public event ScrollEventHandler VerticalScroll;

        // True between BeginUpdate and its EndUpdate.
        public bool Updating => _updating > 0;

        public virtual void BeginUpdate(BeginUpdateOptions options)
        {
            if (_updating++ == 0)
                _updateOptions = options;
            else
                _updateOptions |= options;
        }

        public virtual void EndUpdate()
        {
            if (_updating == 0)
                return;
            if (--_updating == 0 && (_updateOptions & BeginUpdateOptions.Invalidate) != 0)
                Invalidate();
        }

        // Leaves an update bracket that will not be closed, without repainting.
        public virtual void CancelUpdate()
        {
            _updating = 0;
        }

        protected override void OnScroll(ScrollEventArgs e)
        {
            base.OnScroll(e);
            if (e.ScrollOrientation == ScrollOrientation.HorizontalScroll)
                HorizontalScroll?.Invoke(this, e);
            else
                VerticalScroll?.Invoke(this, e);
        }
    }
}
