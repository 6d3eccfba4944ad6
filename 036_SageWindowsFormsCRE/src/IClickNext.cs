using System;

namespace Sage.Windows.Forms.CRE
{
    /// <summary>
    /// This interface is used to provide an event that the hosting application subscribes to
    /// so that the hosting the ArchiveWizard's control can mimick the click of the next button.
    /// </summary>
    public interface IClickNext
    {
        /// <summary>
        /// Event that MOCKs a mouse click for the Next button in the ArchiveWizard.
        /// The hosting application subscribes to this event so that it can mimic
        /// a click on the ArchiveWizard's next button.
        /// </summary>
        event EventHandler ClickNext;
    }
	}
