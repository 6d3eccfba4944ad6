using System;
using System.Runtime.InteropServices;
using Sage.UI.WindowsAPI;
#if !NATIVE_HHCTRL
using static HelpViewers.HtmlHelpExports;
#endif

namespace Sage.UI.Help
{
	/// <summary>
	/// HTML help Wrapper class to call HTML help functions in the API.
	/// </summary>
	[ComVisible(false)]
    public class HtmlHelpWrapper
    {
		#region private variables
		private const int HH_CLOSE_ALL = 0x12;
		private const int HH_INITIALIZE = 0x1C;
		private const int HH_UNINITIALIZE = 0x1D;
		/// <summary>
		/// Holds the cookie returned by HH_INITIALIZE; the same value must be handed back to
		/// HH_UNINITIALIZE.
		/// </summary>
		private static long Cookie = 0;
        #endregion

        private HtmlHelpWrapper()
        {
        }

        #region public functions

		/// <summary>
		/// Call MICROSOFT PINVOKE API function HtmlHelp to close all open Html help windows.
		/// </summary>
        /// <param name="owningWindowHandle">Window which needs to be closed.</param>
		public static void CloseAllOpenHtmlHelpFiles(IntPtr owningWindowHandle)
		{
			HtmlHelp(owningWindowHandle, null, HH_CLOSE_ALL, null);
        }

		/// <summary>
		/// Call MICROSOFT PINVOKE API function HtmlHelp to initialize to be called before using any other HTML help API.
		/// </summary>
		public static void Initialize()
		{
            // Must be called before any other HTML Help call and paired with a later Uninitialize.
            HtmlHelp(IntPtr.Zero, null, HH_INITIALIZE, ref Cookie);
        }

		/// <summary>
		/// Call MICROSOFT PINVOKE API function HtmlHelp to uninitialize to be called at the end of HTML help API usage.
		/// </summary>
		public static void Uninitialize()
		{
            HtmlHelp(IntPtr.Zero, null, HH_UNINITIALIZE, new IntPtr(Cookie));
        }
		#endregion


		#region MICROSOFT PINVOKE declarations
#if NATIVE_HHCTRL // with hhctrl.ocx; otherwise the calls go to its stand-in, imported above

		[DllImport("hhctrl.ocx", CharSet = CharSet.Auto)]
		private static extern int HtmlHelp(
			IntPtr hwndCaller,
			[MarshalAs(UnmanagedType.LPTStr)] string pszFile,
			int uCommand,
			HH_FTS_QUERY dwData);

		[DllImport("hhctrl.ocx", CharSet = CharSet.Auto)]
		private static extern int HtmlHelp(
			IntPtr hwndCaller,
			[MarshalAs(UnmanagedType.LPTStr)] string pszFile,
			int uCommand,
			ref long dwData);

		[DllImport("hhctrl.ocx", CharSet = CharSet.Auto)]
		private static extern int HtmlHelp(
			IntPtr hwndCaller,
			[MarshalAs(UnmanagedType.LPTStr)] string pszFile,
			int uCommand,
			IntPtr dwData);
#endif

        #endregion
        #region MICROSOFT COM structures
        /// <summary>
        /// Field order and sizes have to match the native query structure, because it is marshalled
        /// sequentially.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet=CharSet.Auto)]
        class HH_FTS_QUERY
        {
            internal int cbStruct = 0;
            [MarshalAs(UnmanagedType.Bool)]
            internal bool fUniCodeStrings = false;
            [MarshalAs(UnmanagedType.LPStr)]
            internal string pszSearchQuery = null;
            internal int iProximity = 0;
            [MarshalAs(UnmanagedType.Bool)]
            internal bool fStemmedSearch = false;
            [MarshalAs(UnmanagedType.Bool)]
            internal bool fTitleOnly = false;
            [MarshalAs(UnmanagedType.Bool)]
            internal bool fExecute = false;
            [MarshalAs(UnmanagedType.LPStr)]
            internal string pszWindow = null;
        }
 		#endregion
    }
}
