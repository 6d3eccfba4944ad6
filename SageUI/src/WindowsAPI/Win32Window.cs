using System;
using System.Reflection;
using System.Windows.Forms;

namespace Sage.UI.WindowsAPI
{
	/// <summary>
	/// A window of this program, by its handle. PostMessage queues the message on the window's
	/// thread and hands it to the window's procedure (WndProc) when the queue reaches it, after
	/// the current message is done, as user32's PostMessage does.
	/// </summary>
	public class Win32Window
	{
		private static readonly MethodInfo WindowProcedure = typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic);

		private readonly IntPtr _handle;

		public Win32Window(IntPtr handle)
		{
			_handle = handle;
		}

		/// <summary>
		/// False when the handle is no window of this program.
		/// </summary>
		public bool PostMessage(int msg, int wParam, int lParam)
		{
			Control window = Control.FromHandle(_handle);
			if (window == null)
			{
				return false;
			}
			Message message = Message.Create(_handle, msg, (IntPtr)wParam, (IntPtr)lParam);
			window.BeginInvoke(new MethodInvoker(delegate
			{
				// The message loop's filters see a posted message first and may take it.
				if (!window.IsDisposed && !Application.FilterMessage(ref message))
				{
					WindowProcedure.Invoke(window, new object[] { message });
				}
			}));
			return true;
		}

		/// <summary>
		/// Hands the message to the window's procedure now and returns its result, as user32's
		/// SendMessage does; zero when the handle is no window of this program.
		/// </summary>
		public IntPtr SendMessage(int msg, IntPtr wParam, IntPtr lParam)
		{
			Control window = Control.FromHandle(_handle);
			if (window == null || window.IsDisposed)
			{
				return IntPtr.Zero;
			}
			object[] args = new object[] { Message.Create(_handle, msg, wParam, lParam) };
			WindowProcedure.Invoke(window, args);
			return ((Message)args[0]).Result;
		}
	}
}
