using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;

using Sage.Configuration;
using Sage.Diagnostics;

namespace Sage.UI.Help
{
#if NATIVE_HHCTRL // Windows Forms' Help (HTML Help, hhctrl.ocx); otherwise its stand-in
    using Help = System.Windows.Forms.Help;
#else
    using Help = HelpViewers.Help;
#endif
    /// <summary>
    /// Implements an IWhatsThisHelpProvider capable of displaying standard help pages and 'what's this' help pages.
    /// </summary>
    [Guid("e1dfb642-858e-4781-8554-52960dd13b20")]
    [ToolboxBitmap(typeof(HelpProvider), "Res.Help.ico")]
    [ProvideProperty("HelpFile", typeof(Control))]
    [ProvideProperty("HelpPage", typeof(Control))]
    [ProgId("Sage.UI.Help.HelpProvider")]
    [ClassInterface(ClassInterfaceType.None)]
    public class HelpProvider : Component, IExtenderProvider, IWhatsThisHelpProvider
    {
        #region Public members

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="container">An IContainer used to track and dispose this component</param>
        public HelpProvider(IContainer container)
        {
            // Registering with the container lets it dispose this component along with the form's
            // other components.
            container.Add(this);
            
            InitializeComponent();
        }

        public HelpProvider()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Indicates whether this HelpProvider can extend a control.
        /// </summary>
        /// <param name="extendee">Control to test against</param>
        /// <returns>True if the HelpProvider can extend the supplied control type, False otherwise.</returns>
        public bool CanExtend(object extendee)
        {
            bool result = false;
            // Forms are excluded because form-level help is configured through FormHelpFile,
            // FormHelpTopicPage and Parent instead of per-control extender properties.
            if ((extendee is Control) && !(extendee is Form))
            {
                result = true;
            }
            return result;
        }

        /// <summary>
        /// Gets or sets the name of the form's associated help file.
        /// </summary>
        [CategoryAttribute("Help"), DescriptionAttribute("The name of the form's associated help file.")]
        public string FormHelpFile
        {
            get
            {
                return _formHelpFile;
            }
            set
            {
                // Null clears both the help file and its context variant, so a later what's-this
                // lookup on a control without its own file gets a null file.
                if (value == null)
                {
                    _formHelpFile = null;
                    _formContextHelpFile = null;
                    return;
                }

                _formHelpFile = Sage.Configuration.Paths.ResolveUrl( value );
                // Builds the sibling context file name by inserting "Context" before the
                // extension, e.g. "C:\Help\Ledger.chm" becomes "C:\Help\LedgerContext.chm".
                string transformedFile = string.Format( "{0}\\{1}Context{2}", Path.GetDirectoryName( _formHelpFile ), Path.GetFileNameWithoutExtension( _formHelpFile ), Path.GetExtension( _formHelpFile ) );
                // The context file is used only when it exists on disk at the time the property is
                // set; otherwise popups fall back to the main form help file.
                if ( File.Exists( transformedFile ) )
                {
                	_formContextHelpFile = transformedFile;
                }
                else
                {
                	_formContextHelpFile = _formHelpFile;
                }
            }
        }

        /// <summary>
        /// Gets or sets the name of the default help topic page.
        /// </summary>
        [CategoryAttribute("Help"), DescriptionAttribute("The name of the help topic page for the form.")]
        public string FormHelpTopicPage
        {
            get
            {
                return _formHelpTopicPage;
            }
            set
            {
                _formHelpTopicPage = value;
            }
        }

        /// <summary>
        /// Gets or sets the parent Form for this HelpProvider.
        /// </summary>
        /// <remarks>This property is required in order to properly apply form level help settings</remarks>
        [Browsable(false)]
        public Form Parent
        {
            get
            {
                return _parent;
            }
            set
            {
                // Unhooks the old form first so a form that is replaced never keeps raising help
                // into this provider.
                if ( _parent != null )
                {
                    _parent.HelpRequested -= new HelpEventHandler(OnHelpRequested);
                }
                if (value != null)
                {
                    value.HelpRequested += new HelpEventHandler(OnHelpRequested);
                }
                // Assigning the same form twice is harmless because the handler is removed before
                // it is added again.
                _parent = value;
            }
        }

        #endregion Public members

        #region Extended properties
        [ExtenderProvidedProperty()]
        [CategoryAttribute("Help"), DescriptionAttribute("The name of this control's associated help file")]
        public string GetHelpFile(Control extendee)
        {
            return (string)_helpFiles[extendee];
        }

        [CategoryAttribute("Help"), DescriptionAttribute("The name of this control's associated help file")]
        public void SetHelpFile(Control extendee, object value)
        {
            // A null value removes the entry, so GetHelpFile returns null and the form's context
            // help file is used instead.
            if (value == null)
            {
                _helpFiles.Remove(extendee);
            }
            else
            {
                _helpFiles[extendee] = (string)value;
            }
        }

        [CategoryAttribute("Help"), DescriptionAttribute("The name 'What's this' help page for a control")]
        public string GetHelpPage(Control extendee)
        {
            return (string)_whatsThisHelpTopicPages[extendee];
        }

        [CategoryAttribute("Help"), DescriptionAttribute("The name 'What's this' help page for a control")]
        public void SetHelpPage(Control extendee, object value)
        {
            // Clearing the page also unhooks the control, because the handler is only wanted on
            // controls that carry a page.
            if (value == null)
            {
                _whatsThisHelpTopicPages.Remove(extendee);

                if (!DesignMode)
                {
                    extendee.HelpRequested -= new HelpEventHandler(OnHelpRequested);
                }
            }
            else
            {
                // Checked before the assignment so that changing an existing page does not attach
                // a second HelpRequested handler.
                bool hasRelation = _whatsThisHelpTopicPages.Contains(extendee);

                _whatsThisHelpTopicPages[extendee] = (string)value;

                // Handlers are not attached in design mode, so F1 in the designer does not open
                // popups.
                if (!DesignMode && !hasRelation)
                {
                    extendee.HelpRequested += new HelpEventHandler(OnHelpRequested);
                }
            }
        }
        #endregion

        #region IWhatsThisHelpProvider Members
        /// <summary>
        /// Displays help from the form's help file.
        /// </summary>
        public void ShowFormHelp()
        {
            // Uses the main help file and not the context variant; with no Parent set the help is
            // shown without an owning control.
            ShowHelpPage(_parent, _formHelpFile, _formHelpTopicPage);
        }

        /// <summary>
        /// Displays help for a control from the supplied help file and topic page.
        /// </summary>
        /// <param name="parent">Control requesting help</param>
        /// <param name="helpFile">Help file to display</param>
        /// <param name="helpPage">Topic page to display</param>
        public void ShowHelpPage(Control parent, string helpFile, string helpPage)
        {
            Help.ShowHelp( parent, Sage.Configuration.Paths.ResolveUrl( helpFile ), HelpNavigator.Topic, helpPage );
        }

        /// <summary>
        /// Displays a 'what's this' popup window for the supplied point, help file and topic page.
        /// </summary>
        /// <param name="position">Location of the popup window in screen coordinates.</param>
        /// <param name="helpFile">Help file to display</param>
        /// <param name="helpPage">Topic page to display</param>
        public void ShowWhatsThisHelp(Point position, string helpFile, string helpPage)
        {
            // Only one popup is kept open; any previous one is closed before the new one is shown.
            if (_popup != null)
            {
                _popup.CloseWindow();
            }
            // A null help file is passed through unresolved so the popup receives null rather than
            // a resolved path.
            _popup = new PopupHelpWindow(position, helpFile != null ? Sage.Configuration.Paths.ResolveUrl( helpFile ) : null, helpPage);
            _popup.Show();
        }

        /// <summary>
        /// Displays a 'what's this' popup window for the supplied x, y coordinates, help file and topic page.
        /// </summary>
        /// <param name="xPos">Horizontal position of the popup window in screen coordinates.</param>
        /// <param name="yPos">Vertical position of the popup window in screen coordinates.</param>
        /// <param name="helpFile">Help file to display</param>
        /// <param name="helpPage">Topic page to display</param>
        public void ShowWhatsThisHelp(int xPos, int yPos, string helpFile, string helpPage)
        {
            Point pos = new Point(xPos, yPos);
            ShowWhatsThisHelp(pos, helpFile, helpPage);
        }
        #endregion

        #region Private Members
        private void OnHelpRequested(object sender, HelpEventArgs arguments)
        {
            string helpPage = null;
            string helpFile = null;
            Control control = sender as Control;

            //trace up the visibility chain until a matching topic associated page is found
            while (control != null)
            {
                if ( _whatsThisHelpTopicPages.ContainsKey(control))
                {
                    helpPage = (string)_whatsThisHelpTopicPages[control];
                    // A control's own help file takes priority; otherwise the form's context help
                    // file is used.
                    if (_helpFiles.Contains(control))
                    {
                        helpFile = (string)_helpFiles[control];
                    }
                    else
                    {
                        helpFile = _formContextHelpFile;
                    }
                }
                // The screen mouse position is converted into each control's client coordinates;
                // the walk ends when no child lies under the point.
                control = control.GetChildAtPoint(control.PointToClient(arguments.MousePos));
            }

            //show the 'what's this' help page
            if (helpPage != null)
            {
                ShowWhatsThisHelp(arguments.MousePos, helpFile, helpPage);
                arguments.Handled = true;
            }
        }

        #endregion Private Members
        #region Instance Variables
        Hashtable _helpFiles = new Hashtable();
        Hashtable _whatsThisHelpTopicPages = new Hashtable();
        
        string _formHelpFile = null;
        string _formContextHelpFile = null;
        string _formHelpTopicPage = null;

        Form _parent = null;

        PopupHelpWindow _popup = null;
        #endregion

        #region Component Designer generated code
        private System.ComponentModel.Container components = null;
		
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
		private void InitializeComponent()
		{
            components = new System.ComponentModel.Container();
		}
        #endregion
    }
}
