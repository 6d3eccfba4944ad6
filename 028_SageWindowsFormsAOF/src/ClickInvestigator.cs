using System;
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// The mouse message a ClickInvestigator is about to eat; Cancel lets it through.
	/// </summary>
	public class MouseEatenEventArgs : EventArgs
	{
		private Message _message;
		private bool _cancel = false;

		public MouseEatenEventArgs(Message message)
		{
			_message = message;
		}

		public Message Message
		{
			get { return _message; }
		}

		public bool Cancel
		{
			get { return _cancel; }
			set { _cancel = value; }
		}
	}

	/// <summary>
	/// Watches the application's messages for a validation agent. While StopMouseClicks holds a
	/// window, mouse clicks on any other window are eaten (MouseClickEaten may let one through);
	/// every click or key press is told through ClickOrPunch. The messages the agent posts to
	/// its window (WindowFilter) come back as ResumeOnError (WM_USER + 32) and
	/// ResumeNormalKeyProcessing (WM_USER + 33), once the messages before them are done.
	/// IsCancelableMessage tells whether the message being handled is a click outside the window.
	/// </summary>
	public class ClickInvestigator : IMessageFilter
	{
		public const int WM_KEYDOWN = 0x0100;
		public const int WM_LBUTTONDOWN = 0x0201;
		public const int WM_LBUTTONUP = 0x0202;
		public const int WM_LBUTTONDBLCLK = 0x0203;
		public const int WM_RBUTTONDOWN = 0x0204;
		public const int WM_RBUTTONUP = 0x0205;
		public const int WM_RBUTTONDBLCLK = 0x0206;
		public const int WM_MBUTTONDOWN = 0x0207;
		public const int WM_MBUTTONUP = 0x0208;
		public const int WM_MBUTTONDBLCLK = 0x0209;
		public const int WM_USER_RESUME_ON_ERROR = 0x0400 + 32;
		public const int WM_USER_RESUME_KEYS = 0x0400 + 33;

		public delegate void ResumeOnErrorEventHandler(object sender, EventArgs e);
		public delegate void ClickOrPunchEventHandler(object sender, EventArgs e);
		public delegate void MouseEatenEventHandler(object sender, MouseEatenEventArgs e);

		public event ResumeOnErrorEventHandler ResumeOnError;
		public event ResumeOnErrorEventHandler ResumeNormalKeyProcessing;
		public event ClickOrPunchEventHandler ClickOrPunch;
		public event MouseEatenEventHandler MouseClickEaten;

		private IntPtr _windowFilter = IntPtr.Zero;
		private IntPtr _stopWindow = IntPtr.Zero;
		private bool _cancelableMessage = false;

		/// <summary>
		/// The window whose posted messages are watched.
		/// </summary>
		public IntPtr WindowFilter
		{
			get { return _windowFilter; }
			set { _windowFilter = value; }
		}

		/// <summary>
		/// True while the message being handled is a click on a window outside WindowFilter.
		/// </summary>
		public bool IsCancelableMessage
		{
			get { return _cancelableMessage; }
		}

		/// <summary>
		/// From now on, clicks on windows other than this one (and its children) are eaten;
		/// IntPtr.Zero lets all clicks through again.
		/// </summary>
		public void StopMouseClicks(IntPtr window)
		{
			_stopWindow = window;
		}

		public bool IsButtonUp(Message m)
		{
			return m.Msg == WM_LBUTTONUP || m.Msg == WM_RBUTTONUP || m.Msg == WM_MBUTTONUP;
		}

		public bool PreFilterMessage(ref Message m)
		{
			if (m.HWnd == _windowFilter && _windowFilter != IntPtr.Zero)
			{
				if (m.Msg == WM_USER_RESUME_ON_ERROR)
				{
					if (ResumeOnError != null)
						ResumeOnError(this, EventArgs.Empty);
					return true;
				}
				if (m.Msg == WM_USER_RESUME_KEYS)
				{
					if (ResumeNormalKeyProcessing != null)
						ResumeNormalKeyProcessing(this, EventArgs.Empty);
					return true;
				}
			}

			bool mouse = IsMouseButton(m.Msg);
			_cancelableMessage = mouse && !IsButtonUp(m) && !Within(m.HWnd, _windowFilter);
			if (!mouse && m.Msg != WM_KEYDOWN)
				return false;

			if (ClickOrPunch != null && (m.Msg == WM_KEYDOWN || !IsButtonUp(m)))
				ClickOrPunch(this, EventArgs.Empty);

			if (!mouse || _stopWindow == IntPtr.Zero || Within(m.HWnd, _stopWindow))
				return false;

			MouseEatenEventArgs e = new MouseEatenEventArgs(m);
			if (MouseClickEaten != null)
				MouseClickEaten(this, e);
			return !e.Cancel;
		}

		private static bool IsMouseButton(int msg)
		{
			return msg >= WM_LBUTTONDOWN && msg <= WM_MBUTTONDBLCLK;
		}

		/// <summary>
		/// Whether the window is the given one or one of its children.
		/// </summary>
		private static bool Within(IntPtr window, IntPtr parent)
		{
			if (parent == IntPtr.Zero)
				return false;
			Control control = Control.FromHandle(window);
			Control container = Control.FromHandle(parent);
			if (control == null || container == null)
				return window == parent;
			return control == container || container.Contains(control);
		}
	}
}
