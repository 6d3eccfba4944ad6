/*
 * Drives the Xvfb display through Xlib on one connection, opened when the class is first used.
 * Activate gives a form's window the input focus. Type and Press turn characters and Windows Forms
 * key codes into X keysyms and send key press and release events to the form's window. Click warps
 * the pointer and sends button events to the innermost window under it. The key and click senders
 * end with XSync, so the server has taken the events before the caller runs Pump, which spins a
 * message loop until a condition holds or time runs out.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF.Tests
{
    /// <summary>
    /// What a window manager and a user do on the Xvfb display: give a form the input focus
    /// (which makes it Form.ActiveForm), press keys, move the pointer and click; and the message
    /// loop that lets the program take them in.
    /// </summary>
    public static class X11
    {
        /// <summary>
        /// X event type codes; Key also chooses its event mask from which of the two it is sending.
        /// </summary>
        private const int KeyPressEvent = 2, KeyReleaseEvent = 3;
        private const int XK_Return = 0xff0d, XK_Tab = 0xff09, XK_Shift_L = 0xffe1, XK_Control_L = 0xffe3, XK_Alt_L = 0xffe9;

        /// <summary>
        /// Timestamp shared by every key and button event: Key adds 10 before each event, and Click
        /// adds 1000 before a press, so the times only rise.
        /// </summary>
        private static int _time = 1;

        /// <summary>
        /// Xlib's key event, with its long-sized fields (serial, window ids, time) as IntPtr so
        /// they match on a 64-bit system. Click sends its button events in the same layout.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct XKeyEvent
        {
            public int type;
            public IntPtr serial;
            public int send_event;
            public IntPtr display, window, root, subwindow, time;
            public int x, y, x_root, y_root;
            public uint state, keycode;
            public int same_screen;
            /// <summary>
            /// Padding so that XSendEvent, which reads a whole XEvent through the reference, stays
            /// inside the struct.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 100)]
            public byte[] pad;
        }

        [DllImport("libX11")]
        private static extern IntPtr XOpenDisplay(IntPtr name);

        [DllImport("libX11")]
        private static extern int XSetInputFocus(IntPtr display, IntPtr window, int revertTo, IntPtr time);

        [DllImport("libX11")]
        private static extern IntPtr XDefaultRootWindow(IntPtr display);

        [DllImport("libX11")]
        private static extern int XWarpPointer(IntPtr display, IntPtr source, IntPtr destination, int sourceX, int sourceY, uint sourceWidth, uint sourceHeight, int x, int y);

        [DllImport("libX11")]
        private static extern byte XKeysymToKeycode(IntPtr display, IntPtr keysym);

        [DllImport("libX11")]
        private static extern bool XTranslateCoordinates(IntPtr display, IntPtr source, IntPtr destination, int x, int y, out int destinationX, out int destinationY, out IntPtr child);

        [DllImport("libX11")]
        private static extern int XSendEvent(IntPtr display, IntPtr window, bool propagate, IntPtr eventMask, ref XKeyEvent e);

        [DllImport("libX11")]
        private static extern int XSync(IntPtr display, bool discard);

        private static readonly IntPtr Display = XOpenDisplay(IntPtr.Zero);

        public static void Activate(Form form)
        {
            // Reading form.Handle creates the window if it does not exist yet; XSync makes sure
            // the focus change is done before Pump runs.
            XSetInputFocus(Display, form.Handle, 2, IntPtr.Zero);
            XSync(Display, false);
        }

        // Runs the program's message loop (Application.Run: keys reach the dialog-key handling
        // there, not in Mono's DoEvents) until done, or for the given seconds at most.
        public static bool Pump(Func<bool> done, double seconds = 5)
        {
            // Deadline for the loop; the timer checks done every 20 ms and ends the loop sooner
            // once done is true. For example, Pump(() => false, 0.3) just runs the loop for about
            // 0.3 s and returns false.
            DateTime end = DateTime.Now.AddSeconds(seconds);
            using (ApplicationContext loop = new ApplicationContext())
            using (Timer check = new Timer { Interval = 20 })
            {
                check.Tick += delegate
                {
                    if (done() || DateTime.Now > end)
                        loop.ExitThread();
                };
                check.Start();
                Application.Run(loop);
            }
            // Checked again after the loop, so the result reports the condition as it stands,
            // whether the loop ended on it or on the deadline.
            return done();
        }

        public static void MovePointer(Point screen)
        {
            XWarpPointer(Display, IntPtr.Zero, XDefaultRootWindow(Display), 0, 0, 0, 0, screen.X, screen.Y);
            XSync(Display, false);
        }

        // Moves the pointer to a point on the screen and clicks the left button on the window
        // there, a second apart from the last click (a button event has the key event's layout,
        // the button in place of the keycode).
        public static void Click(Point screen)
        {
            MovePointer(screen);
            // Walks down from the root to the deepest child that contains the point; x and y end
            // up relative to that window.
            IntPtr root = XDefaultRootWindow(Display), window = root, child;
            int x, y;
            while (XTranslateCoordinates(Display, root, window, screen.X, screen.Y, out x, out y, out child) && child != IntPtr.Zero)
                window = child;
            // A press (type 4) and then a release (type 5). With _time at 11, the press is stamped
            // 1011 and the release 1021. Only the release carries the button in state, as a real
            // release does.
            for (int type = 4; type <= 5; type++)
            {
                XKeyEvent e = new XKeyEvent { type = type, display = Display, window = window, root = root, time = (IntPtr)(_time += type == 4 ? 1000 : 10), x = x, y = y, x_root = screen.X, y_root = screen.Y, state = type == 5 ? 256u : 0u, keycode = 1, same_screen = 1, pad = new byte[100] };
                XSendEvent(Display, window, true, (IntPtr)(type == 4 ? 4 : 8), ref e);
            }
            XSync(Display, false);
        }

        // Presses and lets go each key of the text, with Shift for capitals.
        public static void Type(Form form, string text)
        {
            // A capital is sent as its lowercase keysym with Shift held, so "Ab" is Shift+a and
            // then b. '\r' and '\t' become Return and Tab, and every other character is sent as
            // its own code.
            foreach (char c in text)
                Press(form, char.IsUpper(c) ? Keys.Shift : Keys.None, c == '\r' ? XK_Return : c == '\t' ? XK_Tab : char.ToLowerInvariant(c));
            XSync(Display, false);
        }

        // Presses and lets go a key with its modifiers (Control, Shift, Alt).
        public static void Press(Form form, Keys keys)
        {
            // Splits the value into modifier flags and key code, so Keys.Control | Keys.C becomes
            // Control held around keysym 'c'.
            Press(form, keys & Keys.Modifiers, KeySym(keys & Keys.KeyCode));
            XSync(Display, false);
        }

        /// <summary>
        /// Presses the modifiers in the order Control, Shift, Alt, with each event's state listing
        /// only the modifiers already down. It then presses and releases the key, and releases the
        /// modifiers in reverse order, clearing each one's bit before its release.
        /// </summary>
        private static void Press(Form form, Keys modifiers, int keysym)
        {
            int[] held = { (modifiers & Keys.Control) != 0 ? XK_Control_L : 0, (modifiers & Keys.Shift) != 0 ? XK_Shift_L : 0, (modifiers & Keys.Alt) != 0 ? XK_Alt_L : 0 };
            uint state = 0;
            for (int i = 0; i < held.Length; i++)
            {
                if (held[i] == 0)
                    continue;
                Key(form, KeyPressEvent, held[i], state);
                state |= i == 0 ? 4u : i == 1 ? 1u : 8u;
            }
            Key(form, KeyPressEvent, keysym, state);
            Key(form, KeyReleaseEvent, keysym, state);
            for (int i = held.Length - 1; i >= 0; i--)
            {
                if (held[i] == 0)
                    continue;
                state &= ~(i == 0 ? 4u : i == 1 ? 1u : 8u);
                Key(form, KeyReleaseEvent, held[i], state);
            }
        }

        // The X keysym of a Windows Forms key code.
        private static int KeySym(Keys key)
        {
            // Letters and digits map by offset: Keys.C gives 'a' + 2 = 'c' and Keys.D7 gives '7'.
            // F1 to F12 are consecutive, so F3 gives 0xffbe + 2.
            if (key >= Keys.A && key <= Keys.Z)
                return 'a' + (key - Keys.A);
            if (key >= Keys.D0 && key <= Keys.D9)
                return '0' + (key - Keys.D0);
            if (key >= Keys.F1 && key <= Keys.F12)
                return 0xffbe + (key - Keys.F1);
            switch (key)
            {
                case Keys.Return: return XK_Return;
                case Keys.Tab: return XK_Tab;
                case Keys.Escape: return 0xff1b;
                case Keys.Back: return 0xff08;
                case Keys.Delete: return 0xffff;
                case Keys.Space: return ' ';
                case Keys.Home: return 0xff50;
                case Keys.End: return 0xff57;
                case Keys.Left: return 0xff51;
                case Keys.Up: return 0xff52;
                case Keys.Right: return 0xff53;
                case Keys.Down: return 0xff54;
                default: throw new ArgumentException("no keysym for " + key);
            }
        }

        private static void Key(Form form, int type, int keysym, uint state)
        {
            XKeyEvent e = new XKeyEvent
            {
                type = type,
                display = Display,
                window = form.Handle,
                root = XDefaultRootWindow(Display),
                time = (IntPtr)(_time += 10),
                same_screen = 1,
                state = state,
                keycode = XKeysymToKeycode(Display, (IntPtr)keysym),
                pad = new byte[100]
            };
            // Sent straight to the form's window with propagation on; the mask follows the event
            // type, 1 for a press and 2 for a release.
            XSendEvent(Display, form.Handle, true, (IntPtr)(type == KeyPressEvent ? 1 : 2), ref e);
        }
    }
}
