using System;

using System.Runtime.InteropServices;

namespace Sage.UI.Help
{
	/// <summary>
	/// Basic 'what's this' help provider interface.
	/// </summary>
	[GuidAttribute("51aada8d-5de0-43f9-8f12-ceb69ca70824")]	
	[InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
	[ComVisible(true)]
	public interface IWhatsThisHelpProvider
	{
        /// <summary>
        /// Displays a 'what's this' popup window for the supplied x, y coordinates, help file and topic page.
        /// </summary>
        /// <param name="xPos">Horizontal position of the popup window in screen coordinates.</param>
        /// <param name="yPos">Vertical position of the popup window in screen coordinates.</param>
        /// <param name="helpFile">Help file to display</param>
        /// <param name="helpPage">Topic page to display</param>
		void ShowWhatsThisHelp(int xPos, int yPos, String helpFile, String helpPage);
	}
}
