using System;
using System.Windows.Forms;

namespace Sage.UI.WindowsAPI
{
	public delegate void KeyboardHookEventHandler(object sender, KeyboardHookEventArgs arguments);

	public class KeyboardHookEventArgs : EventArgs
	{
		private readonly Keys _virtualKey;

		public KeyboardHookEventArgs(Keys virtualKey)
		{
			_virtualKey = virtualKey;
		}

		/// <summary>
		/// The key pressed, without modifiers.
		/// </summary>
		public Keys VirtualKey
		{
			get { return _virtualKey; }
		}
	}

	/// <summary>
	/// A keyboard hook on the program's message loop, from construction to Dispose: KeyboardInvoked
	/// is raised for each key pressed (key-down message) before the window with the focus gets
	/// the key, which it still gets.
	/// </summary>
	public class WindowsHooks : IMessageFilter, IDisposable
	{
		public event KeyboardHookEventHandler KeyboardInvoked;

		public WindowsHooks()
		{
			Application.AddMessageFilter(this);
		}

		public bool PreFilterMessage(ref Message m)
		{
			if ((m.Msg == Win32Const.WM_KEYDOWN || m.Msg == Win32Const.WM_SYSKEYDOWN) && KeyboardInvoked != null)
			{
				KeyboardInvoked(this, new KeyboardHookEventArgs((Keys)(int)m.WParam & Keys.KeyCode));
			}
			return false;
		}

		public void Dispose()
		{
			Application.RemoveMessageFilter(this);
		}
	}
}
