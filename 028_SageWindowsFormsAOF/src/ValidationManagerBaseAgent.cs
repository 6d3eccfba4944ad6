using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

using Sage.AOF;
using Sage.UI.WindowsAPI;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// The base of the validation agents: a balloon tip to show a validation message at the
	/// offending cell or control, a ClickInvestigator to hold the mouse while an error is locked
	/// down, and the application's thread exceptions (through ThreadExceptionHandlerChain), where
	/// a validation error thrown from an event lands.
	/// </summary>
	public abstract class ValidationManagerBaseAgent : Agent
	{
		public const int WM_KEYDOWN = 0x0100;
		public const int WM_KEYUP = 0x0101;

		protected Interop.HoverTool.ToolTipClass hoverTip = new Interop.HoverTool.ToolTipClass();
		protected ClickInvestigator clickInvestigator = new ClickInvestigator();

		private bool _stickMessages = false;
		private int _tipDuration = 5000;
		private bool _filtersInitialized = false;

		[Category("Agent Properties"), Description("Keeps a validation message shown until the user types or clicks, instead of hiding it after TipDuration")]
		public bool StickMessages
		{
			get { return _stickMessages; }
			set { _stickMessages = value; }
		}

		[Category("Agent Properties"), Description("Milliseconds a validation message stays shown")]
		public int TipDuration
		{
			get { return _tipDuration; }
			set { _tipDuration = value; }
		}

		/// <summary>
		/// Shows a message in the balloon tip under the rectangle (screen coordinates) of the
		/// offending cell or control.
		/// </summary>
		protected void DisplayTip(Rectangle screenRectangle, Interop.HoverTool.ICON_TYPE iconType, string message, int hwnd)
		{
			hoverTip.IconType = iconType;
			hoverTip.BalloonType = Interop.HoverTool.BALLOON_TYPE.BALLOON_TYPE_WINDOWS;
			hoverTip.SetTip(message);
			hoverTip.Show(screenRectangle.Left, screenRectangle.Bottom, _stickMessages ? 0 : _tipDuration, 0, hwnd);
		}

		protected void HideHoverTip()
		{
			hoverTip.Hide();
		}

		/// <summary>
		/// Starts watching the application's messages and thread exceptions.
		/// </summary>
		protected void InitApplicationFilters()
		{
			if (_filtersInitialized)
				return;
			Application.AddMessageFilter(clickInvestigator);
			ThreadExceptionHandlerChain.ThreadException += new ThreadExceptionEventHandler(Application_ThreadException);
			_filtersInitialized = true;
		}

		protected void UninitializeApplicationFilters()
		{
			if (!_filtersInitialized)
				return;
			Application.RemoveMessageFilter(clickInvestigator);
			ThreadExceptionHandlerChain.ThreadException -= new ThreadExceptionEventHandler(Application_ThreadException);
			hoverTip.Hide();
			_filtersInitialized = false;
		}

		/// <summary>
		/// An exception no event handler caught reached the application.
		/// </summary>
		protected virtual void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
		{
		}

		/// <summary>
		/// Hands a message to a window of this program now (user32's SendMessage).
		/// </summary>
		protected static IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam)
		{
			return new Win32Window(hWnd).SendMessage(msg, wParam, lParam);
		}
	}
}
