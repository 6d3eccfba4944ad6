using System.ComponentModel;
using System.Windows.Forms;
using Sage.AOF;
using Sage.Diagnostics;
using Sage.Data.CRE;
using Sage.Business.CRE;
using Sage.Windows.Forms.Shared;

namespace Sage.Windows.Forms.CRE.Shared
{
    public class CustomDescriptionReplacer : System.ComponentModel.Component
    {
        #region Data Members
        private Control _parentControl;
        private bool _bInitialized = false;
        private FormattingService _formattingService;
        private System.ComponentModel.Container components;
        #endregion Data Members

        public CustomDescriptionReplacer(System.ComponentModel.IContainer container)
        {
            //
            // Required for Windows.Forms Class Composition Designer support
            //
            container.Add(this);
            InitializeComponent();
        }

        public CustomDescriptionReplacer()
        {
            InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            try
            {
                if( disposing && ( components != null ) )
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }
        #endregion

        public Control Parent
        {
            get
            {
                return _parentControl;
            }
            set
            {
                _parentControl = value;

                if( _parentControl != null )
                {
                    // Each assignment adds another handler; setting the same control twice
                    // subscribes twice. The _bInitialized flag still keeps the replacement to a
                    // single run.
                    _parentControl.Layout += new LayoutEventHandler(_parentControl_Layout);
                }
            }
        }

        private void _parentControl_Layout(object sender, LayoutEventArgs e)
        {
            if (DesignMode)
            {
                return;
            }

            // Layout can fire several times and before the handle exists. Replacement waits for a
            // created, live control and then runs only once per component.
            if( _parentControl != null && _parentControl.Created 
                && !_parentControl.IsDisposed && !_bInitialized )
            {
                _bInitialized = true;
                ReplaceDescriptions( _parentControl );
            }
        }

        private void ReplaceDescriptions( Control c )
        {
            // this handles the root or lone control case
            c.Text = Formatter.ReplaceDescriptions( c.Text );

            // Children of every container, including plain containers such as a Panel or
            // GroupBox, are searched.
            Control cc = c;
            if( cc != null )
            {
                foreach( Control childControl in cc.Controls )
                {
                    if( CanProcessControl( childControl ) )
                    {
                        ReplaceDescriptions( childControl );
                    }
                }
            }
        }

        private static bool CanProcessControl( Control c )
        {
            // if this is a user control we don't want to
            // recurse and check it because it should be responsible
            // for itself. Check C/GL for an example.
            return !(c is UserControl);
        }

        private FormattingService Formatter
        {
            get
            {
                if( _formattingService == null )
                {
                    _formattingService = new FormattingService();
                }
                return _formattingService;
            }
        }
}
}
