/*
 * Holds the numeric command codes of the WinHelp API as uint constants, with no behaviour of its
 * own.
 */
#region Using directives

using System.Runtime.InteropServices;
#endregion

namespace Sage.UI.Help
{
	/// <summary>
	/// Constants equivalent to help commands - Provides constants that can be used for Win Help system.
	/// </summary>
	[ComVisible(false)]
    public class HelpCommands
    {
		#region help command constants
		public const uint HELP_CONTEXT = 0x0001;
		public const uint HELP_QUIT = 0x0002;
		public const uint HELP_INDEX = 0x0003;
		/// <summary>
		/// Shares 0x0003 with HELP_INDEX, so both names send the same command.
		/// </summary>
		public const uint HELP_CONTENTS = 0x0003;
		public const uint HELP_HELPONHELP = 0x0004;
		public const uint HELP_SETINDEX = 0x0005;
		/// <summary>
		/// Shares 0x0005 with HELP_SETINDEX, so the two cannot be told apart by value.
		/// </summary>
		public const uint HELP_SETCONTENTS = 0x0005;
		public const uint HELP_CONTEXTPOPUP = 0x0008;
		public const uint HELP_FORCEFILE = 0x0009;   
		public const uint HELP_KEY = 0x0101;
		public const uint HELP_COMMAND = 0x0102;
		public const uint HELP_PARTIALKEY = 0x0105;
		public const uint HELP_MULTIKEY = 0x0201;
		public const uint HELP_SETWINPOS = 0x0203;
		/// <summary>
		/// Its value 0x000b falls between HELP_FORCEFILE and HELP_KEY; the order of declarations
		/// has no effect.
		/// </summary>
		public const uint HELP_FINDER = 0x000b;
		#endregion
    }
}
