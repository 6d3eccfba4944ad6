using System;

using System.Runtime.InteropServices;

using Sage.UI.WindowsAPI;
#if !NATIVE_WINHELP
using static HelpViewers.WinHelpExports;
#endif

namespace Sage.UI.Help
{
	/// <summary>
	/// Wraps WinHelp COM and API functionality - Used to call WinHelp API and COM functions.
	/// </summary>
	[ComVisible(false)]
    public class WinHelpWrapper
    {
#if NATIVE_WINHELP // with user32's WinHelp; otherwise the call goes to its stand-in, imported above
        [DllImport("user32.dll", EntryPoint = "WinHelp")]
        private static extern bool WinHelp(IntPtr hWndMain, string lpszHelp, uint uCommand, uint dwData);
#endif

		/// <summary>
		/// Call PINVOKE API function by MICROSOFT, Take OwnerWindowHandle,path name to help file, command ID and data as params.
		/// </summary>
        public static bool CallWinHelp(IntPtr OwnerWindowHandle, string path, uint command, uint data)
        {
            // Returns false when the WinHelp call fails.
            return WinHelp(OwnerWindowHandle, path, command, data);
        }
    }
}
