using System;
using System.Runtime.InteropServices;

namespace Sage.Windows.Forms.Shared
{
	public enum DataEntryTipType
	{
		CutCopyPasteTip,
		DidYouKnow,
		ImportantInfo,
		ShowMeHow
	}

	#region IDocHostUIHandler
	/// <summary>
	/// Sequential layout matches the native struct that cbSize describes; the field order must not
	/// change.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	internal struct DOCHOSTUIINFO 
	{
		/// <summary>
		/// Must hold the size of the struct in bytes before it is passed to native code.
		/// </summary>
		public UInt32 cbSize;
		public UInt32 dwFlags;
		public UInt32 dwDoubleClick;
		/// <summary>
		/// BStr marshaling makes the string fields native BSTRs, as the native struct expects.
		/// </summary>
		[ MarshalAs(UnmanagedType.BStr) ]
		public String pchHostCss;
		[ MarshalAs(UnmanagedType.BStr) ]
		public String pchHostNS;
	}

	/// <summary>
	/// Flag values combine bitwise into the dwFlags field of DOCHOSTUIINFO.
	/// </summary>
	[Flags]
		internal enum DOCHOSTUIFLAG
	{
		/// <summary>
		/// Values are bit positions set by the native browser interface and must keep these exact
		/// numbers.
		/// </summary>
		DOCHOSTUIFLAG_DIALOG					= 0x00000001, 
		// Display the page as a dialog box, modal to its owner window.
		DOCHOSTUIFLAG_DISABLE_HELP_MENU			= 0x00000002,	
		// Do not display the standard Help menu.
		DOCHOSTUIFLAG_NO3DBORDER				= 0x00000004,	
		// This flag has no effect on Microsoft Internet Explorer.
		DOCHOSTUIFLAG_SCROLL_NO					= 0x00000008,	
		// Do not display scroll bars, even if the browser control is large enough to contain the whole document.
		DOCHOSTUIFLAG_DISABLE_SCRIPT_INACTIVE	= 0x00000010,	
		// Disable active scripting. If this flag is set, IActiveScriptSite::GetWindow returns E_FAIL.
		DOCHOSTUIFLAG_OPENNEWWIN				= 0x00000020,	
		// Open a clicked link in a new window in Microsoft Internet Explorer. If this flag is not set, the hosting object gets the notification when a click occurs in a link and (possibly) performs different actions.
		// Windows XP SP1: Specifies whether to disable the IDocHostShowUI::ShowMessage method.
		DOCHOSTUIFLAG_DISABLE_OFFSCREEN			= 0x00000040,	// Disable offscreen optimization surface, always use direct drawing.
		/// <summary>
		/// The value 0x8000 is skipped; each remaining flag takes the next bit.
		/// </summary>
		DOCHOSTUIFLAG_FLAT_SCROLLBAR			= 0x00000080,	
		// Internet Explorer 6 for Windows XP. Scroll bars are built using flat HTML tags and tag functionality. On Microsoft Windows 2000 or earlier, and in Microsoft Internet Explorer 6 for Windows NT 4.0, the scroll bars are flat by default. See Scroll Bars for more information on flat scroll bars.
		DOCHOSTUIFLAG_DIV_BLOCKDEFAULT			= 0x00000100,	
		// Use DIV tags for block defaults, rather than using P tags.
		DOCHOSTUIFLAG_ACTIVATE_CLIENTHIT_ONLY	= 0x00000200,
		// Activates a document (which can include giving it the focus, or making it a top-level window, or both) only if part of that document is hit (that is, when IHitTestOM::HitTest returns HITRESULT_HIT).
		DOCHOSTUIFLAG_OVERRIDEBEHAVIORFACTORY	= 0x00000400,	
		// Determines whether the browser uses its own mechanism (using CoM QueryService) to find behaviors and behavior factories.
		DOCHOSTUIFLAG_CODEPAGELINKEDFONTS		= 0x00000800,	
		// Indicates that the content language identification code page should be used to create font linking, rather than using the system code page.
		DOCHOSTUIFLAG_URL_ENCODING_DISABLE_UTF8	= 0x00001000,
		// Disables the ability to view a URL as UCS Transformation Format 8 (UTF-8).
		DOCHOSTUIFLAG_URL_ENCODING_ENABLE_UTF8	= 0x00002000,	
		// Forces the URL to be displayed only in UTF-8.
		DOCHOSTUIFLAG_ENABLE_FORMS_AUTOCOMPLETE	= 0x00004000,	
		// Specifies whether to enable AutoComplete
		DOCHOSTUIFLAG_ENABLE_INPLACE_NAVIGATION	= 0x00010000,	
		// Specifies whether to enable in-place navigation
		DOCHOSTUIFLAG_IME_ENABLE_RECONVERSION	= 0x00020000,	
		// Specifies whether to enable IME reconversion of Unicode strings; the ANSI version performs the reconversion. This flag is not set by default. Note that windowless controls are always sent a Windows message (WM_IME_REQUEST) by the message loop, and the Microsoft Windows IME is expected to handle the reconversion message.
		DOCHOSTUIFLAG_THEME						= 0x00040000,	
		// Specifies whether to use the theme attribute in the element. An element can be marked to tell the browser to ignore the theme.
		DOCHOSTUIFLAG_NOTHEME					= 0x00080000,	
		// Specifies whether to disable the use of a theme.
		DOCHOSTUIFLAG_NOPICS					= 0x00100000,	
		// Specifies whether to disable the loading of images.
		DOCHOSTUIFLAG_NO3DOUTERBORDER			= 0x00200000,	
		// Specifies whether to disable the 3-D border around the frameset.
		DOCHOSTUIFLAG_DELEGATESIDOFDISPATCH      = 0x00400000
		// Internet Explorer 6 for Windows XP Service Pack 2. Checked by MSHTML on QueryService calls for SID_ExternalUI, if available. If CLSID_CDocHostUIHandler supports SID_ExternalUIHandler and this flag is specified, QueryService calls are delegated to ExternalUI.
	}
	#endregion

	/// <summary>
	/// Delegate for the collapsible container notification, fired to tell the
	/// containing form that the expand/collapse button was clicked.
	/// 
	/// Expecing integer param to be positive height (in pixels) to grow to if the data entry
	/// tip is currently collapsed, and negative height (in pixels) if to collapse to if 
	/// it's currently expanded.
	/// </summary>
	public delegate void CollapsibleContainerControlEventHandler(int nHeight);
}
