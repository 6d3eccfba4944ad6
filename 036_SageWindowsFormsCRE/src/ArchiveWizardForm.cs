using System;
using System.Drawing;
using System.Resources;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;

using Sage.Data.AOF;

namespace Sage.Windows.Forms.CRE
{
    /// <summary>
    /// This form allows you to archive company data.
    /// </summary>
    public class ArchiveWizardForm : System.Windows.Forms.Form
    {
        #region Private fields

        private ArchiveWizardControl archiveWizardControl;

        private System.ComponentModel.Container components = null;
    
        private System.Resources.ResourceManager _resourceManager = null;
            
        #endregion
        #region Constructor

        public ArchiveWizardForm()
        {
            InitializeComponent();
            // These must follow InitializeComponent, which creates the wizard control whose
            // buttons are borrowed here so Escape and Enter act on them.
            this.CancelButton = archiveWizardControl.CancelButton;
            this.AcceptButton = archiveWizardControl.AcceptButton;
            // The Closing handler reads its error text from this table.
            _resourceManager = new ResourceManager("Sage.Windows.Forms.CRE.StringTable",
                System.Reflection.Assembly.GetExecutingAssembly());
        }

        #endregion
        #region Dispose Method

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #endregion
        #region Public Methods

        /// <summary>
        /// This needs to be called to initialize the control before it can be used.
        /// </summary>
        public void Initialize(XmlDocument document, Icon icon)
        {
            this.Icon = icon;
            archiveWizardControl.Initialize(document);
        }

        /// <summary>
        /// Sets the current connection.
        /// </summary>
        public IConnectionInfo CurrentConnection
        {
            set
            {
                archiveWizardControl.CurrentConnection = value;
            }
        }

        #endregion
        #region Private Methods

        private void InitializeComponent()
        {
            this.archiveWizardControl = new ArchiveWizardControl();
            this.SuspendLayout();
            // 
            // archiveWizardControl
            // 
            this.archiveWizardControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.archiveWizardControl.Location = new System.Drawing.Point(0, 0);
            this.archiveWizardControl.Name = "archiveWizardControl";
            this.archiveWizardControl.Size = new System.Drawing.Size(535, 400);
            this.archiveWizardControl.TabIndex = 0;
            this.archiveWizardControl.CancelClicked += new Sage.Windows.Forms.Controls.WizardComponent.FrameControlsCancelEventHandler(this.OnCancelClicked);
            this.archiveWizardControl.FinishClicked += new Sage.Windows.Forms.Controls.WizardComponent.FrameControlsCancelEventHandler(this.OnFinishClicked);
            this.archiveWizardControl.DefaultButtonChanged += new System.EventHandler(this.OnDefaultButtonChanged);
            // 
            // ArchiveWizardForm
            // 

            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(535, 400);
            this.Controls.Add(this.archiveWizardControl);
            this.MinimumSize = new System.Drawing.Size(535, 400);
            this.Name = "ArchiveWizardForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Archive Wizard";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.MainForm_Closing);
            this.ResumeLayout(false);
        }

        #endregion
        #region Event Handlers

        /// <summary>
        /// Called when the user clicks the cancel button.
        /// </summary>
        private void OnCancelClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Close raises Closing, so cancelling can still be refused while data is moving.
            Close();
        }
        
        /// <summary>
        /// Called when the use clicks the finish button.
        /// </summary>
        private void OnFinishClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // ArchiveWizard.ShowDialog counts only OK as finished.
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Called when the form is closing.
        /// </summary>
        private void MainForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Check to see if data is being moved.
            // If data is being moved then 
            // stop the form from being closed.
            if (archiveWizardControl.MovingData())
            {
                MessageBox.Show(this, _resourceManager.GetString("CANNOT_CLOSE"), Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                // Setting Cancel keeps the form open. Because Closing runs for Cancel, Finish and
                // the window's own close box alike, every way out is refused while data is moving.
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Called when the DefaultButton changed in the control.
        /// </summary>
        private void OnDefaultButtonChanged(object sender, System.EventArgs e)
        {
            // The wizard can change its default button from page to page, so AcceptButton is
            // re-read here to keep Enter pointing at the current one.
            this.AcceptButton = archiveWizardControl.AcceptButton;
        }

        #endregion
    }
}
