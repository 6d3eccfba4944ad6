// Stand-in for the HoverTool balloon tooltip COM class (Interop.HoverTool.ToolTipClass): the text
// set with SetTip is shown in a tip window (Solvinor.Presentation.HoverTip) at a screen point and,
// given a time, hidden after it. The balloon shape and icon are kept only. Like a tooltip, the tip
// takes no pointer: under X its window's input shape is empty, so the window under it keeps the
// pointer (a tip shown over the icon it is for does not make the icon's MouseLeave hide it).
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Solvinor.Presentation;

namespace Interop.HoverTool
{
    public enum BALLOON_TYPE
    {
        BALLOON_TYPE_0 = 0,
        BALLOON_TYPE_WINDOWS = 1
    }

    public enum ICON_TYPE
    {
        STANDARD = 0,
        HOME_ROOM = 1,
        PRINCIPALS_OFFICE = 2,
        ICON_TYPE_INFO = 3
    }

    public class ToolTipClass
    {
        private readonly HoverTip _tip = new HoverTip();
        private readonly Timer _hideTimer = new Timer();

        public ToolTipClass()
        {
            _hideTimer.Tick += delegate { Hide(); };
        }

        [DllImport("libX11")]
        private static extern int XQueryTree(IntPtr display, IntPtr window, out IntPtr root, out IntPtr parent, out IntPtr children, out int count);

        [DllImport("libX11")]
        private static extern int XFree(IntPtr data);

        [DllImport("libXext")]
        private static extern void XShapeCombineRectangles(IntPtr display, IntPtr window, int kind, int x, int y, IntPtr rectangles, int count, int op, int ordering);

        // Mono's X11 driver keeps its display in XplatUIX11.DisplayHandle; a top-level control's
        // handle is a client window inside its own top-level window. ShapeInput = 2, ShapeSet = 0.
        private static void PassPointerThrough(IntPtr window)
        {
            FieldInfo field = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11")?.GetField("DisplayHandle", BindingFlags.NonPublic | BindingFlags.Static);
            IntPtr display = field == null ? IntPtr.Zero : (IntPtr)field.GetValue(null);
            if (display == IntPtr.Zero)
                return;
            IntPtr root, parent, children;
            int count;
            XQueryTree(display, window, out root, out parent, out children, out count);
            if (children != IntPtr.Zero)
                XFree(children);
            XShapeCombineRectangles(display, parent != root ? parent : window, 2, 0, 0, IntPtr.Zero, 0, 0, 0);
        }

        public BALLOON_TYPE BalloonType { get; set; }

        public ICON_TYPE IconType { get; set; }

        // 1 shows a close box on the tip.
        public int ShowX { get; set; }

        public string Tip => _tip.Text;

        public void SetTip(string text)
        {
            _tip.Text = text ?? "";
        }

        // Shows the tip at screen point x, y; a positive time (milliseconds) hides it after.
        public void Show(int x, int y, int time, int flags, int hwnd)
        {
            _hideTimer.Stop();
            PassPointerThrough(_tip.TipForm.Handle);
            _tip.ShowTip(x, y);
            if (time > 0)
            {
                _hideTimer.Interval = time;
                _hideTimer.Start();
            }
        }

        public void Hide()
        {
            _hideTimer.Stop();
            _tip.HideTip();
        }

        // 1 while the tip is shown, else 0.
        public int IsVisible()
        {
            return _tip.TipForm.Visible ? 1 : 0;
        }
    }
}
