using System;
using System.Windows.Forms;
using System.Drawing;

using Sage.UI.WindowsAPI;
using Sage.Configuration;

namespace Sage.UI.Help
{
    /// <summary>
    /// Context IDs are read from control Tag strings, so every control involved must carry a Tag
    /// that parses as a 16-bit unsigned number.
    /// </summary>
    public class WinHelpProvider // used to provided for help for most windows in the product that are not complacent with the html help
    {
        //string used to hold the current file.
        private string m_helpFile;
        //Representing the id in the file.
        private ushort m_majorID;
        // control where to attach the help handler.
        private Control m_parentControl;

        public WinHelpProvider(Control parentControl, string helpFile)
        {
            m_parentControl = parentControl;
            // attach help requested handler
            SetPopupHelpHandler(parentControl);
            // Set the help file
            m_helpFile = helpFile;
            // Set the context id for this control /window
            string strTag = (string)m_parentControl.Tag;
            // Throws if Tag is not a string, or if it is numeric text outside 0 to 65535; a null
            // Tag converts to 0.
            m_majorID = Convert.ToUInt16(strTag);
        }
        public WinHelpProvider(Control parentControl, string helpFile, bool provideHelpForParent)
        {
            m_parentControl = parentControl;
            // When false, the parent itself receives no popup handler, so callers attach handlers
            // to chosen child controls through SetPopupPopupHandler.
            if (provideHelpForParent)
            {
                // attach help requested handler
                SetPopupHelpHandler(parentControl);
            }
            // Set the help file
            m_helpFile = helpFile;
            // Set the context id for this control /window
            string strTag = (string)m_parentControl.Tag;
            m_majorID = Convert.ToUInt16(strTag);
        }

        // Key property defining the control ID for the window.
        public ushort MajorID
        {
            get { return m_majorID; }
            set { m_majorID = value; }
        }
        // Full path for the Help file. This is in property in order to delay file resolution until needed.

        string m_helpFileFullPath = String.Empty;

        private string FullHelpFile
        {
            get
            {
                
                // Resolution happens once, on first use; an empty help file name leaves the path
                // empty and it is retried on every access.
                if ((m_helpFileFullPath == String.Empty) && (m_helpFile != String.Empty))
                {
                    m_helpFileFullPath = Sage.Configuration.Paths.ResolveUrl("tsPath://Accounting.Help/" + m_helpFile);
                }
                return m_helpFileFullPath;
            }
        }
        // This sets the initial handler for the help requested. it will activate the popup help.
        public void SetPopupHelpHandler(Control ctl)
        {
           ctl.HelpRequested += new HelpEventHandler(helpForControl);
        }
        // Only called when the user right clickes and hits what's this.
        private void helpForControl(Object sender, HelpEventArgs hlpevent)
        {
            // Form requests are still marked handled, but they show no popup.
            if (!((sender) is Form))
            {
                // Find out who is the one sending a help request.
                Control clickedControl = (Control)sender;
                // What is the parent for that control.
                Control controlParent = clickedControl.Parent;
                // A control without a parent cannot be mapped to screen coordinates, so the
                // request is left unhandled.
                if(controlParent == null)return;
                // Calculate For this parent what the middle point is for the control is on the screem.
                System.Drawing.Point clientLoc = new Point((clickedControl.Left + clickedControl.Right) / 2, (clickedControl.Top + clickedControl.Bottom) / 2);
                System.Drawing.Point screenLoc = controlParent.PointToScreen(clientLoc);
                // User the Work Point to center the Popup help.
                SetPopupPos((ushort)screenLoc.X, (ushort)screenLoc.Y);
                // Show the Popup help.
                ShowPopupHelp(Convert.ToUInt16((string)(clickedControl.Tag)));
            }

            hlpevent.Handled = true;
        }
        // Thin wrapper for winHelp function.
        public void ShowHelp()
        {
            // The ">(w95sec)" suffix selects a named secondary window in the help file.
            string strFilePath = FullHelpFile + ">(w95sec)";
            Win32WinHelp.ShowHelp( m_parentControl.Handle, strFilePath, Win32WinHelp.HELP_CONTEXT, m_majorID, 0);    // minorID = 0
        }
        // Thin wrapper for winHelp function.
        public void ShowPopupHelp(ushort minorID)
        {

 	    Win32WinHelp.ShowHelp(m_parentControl.Handle,FullHelpFile, Win32WinHelp.HELP_CONTEXTPOPUP,m_majorID, minorID);
        }
        // Set the position for POpup help.
        // stuff the two 16 Uints in one float for x and y position. The WinHelp API supports only one param.
        public void SetPopupPos(ushort x, ushort y)
        {
            // x goes in the low word and y in the high word of the single data parameter.
            uint data = Macros.MAKELONG(x, y);
            WinHelpWrapper.CallWinHelp(m_parentControl.Handle, FullHelpFile, Win32WinHelp.HELP_SETPOPUP_POS, data);
        }
        // Keyword Help
        public void ShowKeywordHelp(string keyword)
        {
            Win32WinHelp.ShowKeywordHelp( m_parentControl.Handle, FullHelpFile, keyword );
        }
    }
}
