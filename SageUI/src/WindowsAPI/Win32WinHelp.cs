using System;
using System.Runtime.InteropServices;
#if !NATIVE_WINHELP
using static HelpViewers.WinHelpExports;
#endif

namespace Sage.UI.WindowsAPI
{
	/// <summary>
	/// WinHelp calls. A context number is made of two 16-bit IDs: the major (window) ID in the low
	/// word, the minor (control) ID in the high word.
	/// </summary>
	public sealed class Win32WinHelp
	{
		public const uint HELP_CONTEXT = 0x0001;
		public const uint HELP_CONTEXTPOPUP = 0x0008;
		public const uint HELP_SETPOPUP_POS = 0x000d;
		public const uint HELP_KEY = 0x0101;

#if NATIVE_WINHELP // with user32's WinHelp; otherwise the calls go to its stand-in, imported above
		[DllImport("user32.dll")]
		private static extern bool WinHelp(IntPtr hWndMain, string lpszHelp, uint uCommand, uint dwData);

		[DllImport("user32.dll")]
		private static extern bool WinHelp(IntPtr hWndMain, string lpszHelp, uint uCommand, string dwData);
#endif

		private Win32WinHelp() {}

		public static bool ShowHelp(IntPtr owner, string helpFile, uint command, ushort majorID, ushort minorID)
		{
			return WinHelp(owner, helpFile, command, Macros.MAKELONG(majorID, minorID));
		}

		public static bool ShowKeywordHelp(IntPtr owner, string helpFile, string keyword)
		{
			return WinHelp(owner, helpFile, HELP_KEY, keyword);
		}
	}
}
