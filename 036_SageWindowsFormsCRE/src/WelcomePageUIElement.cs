/*
 * Builds the welcome step of the wizard. The constructor lays out five labels that are docked to
 * the top, and it creates a resource manager for the assembly's string table. It then takes the
 * page description from the ArchiveMetaData stored in the working set, or uses a resource default
 * when that description is empty. When the element is activated, it reads the same metadata again
 * and hides the bullet about choosing a data type if only one data type is defined.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;
using Sage.AOF;
using Sage.Business.CRE;

namespace Sage.Windows.Forms.CRE
{
    /// <summary>
    /// Summary description for WelcomePageUIElement.
    /// </summary>
    public class WelcomePageUIElement : UIElementsBase
    {
        private System.Windows.Forms.Label useLbl;
        private System.Windows.Forms.Label selectLbl;
        private System.Windows.Forms.Label specifyLbl;
        private System.Windows.Forms.Label reviewLbl;
        private System.Windows.Forms.Label startLbl;
        private System.ComponentModel.Container components = null;
        private ResourceManager _resourceManager = null;

        public WelcomePageUIElement(object workingSet) : base(workingSet)
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
            // The resource manager must exist before SetDescription runs, because the fallback
            // path reads WELCOME_SUBTITLE through it.
            _resourceManager = new ResourceManager("Sage.Windows.Forms.CRE.StringTable",Assembly.GetExecutingAssembly());

            WorkingSet workingSetObj = workingSet as WorkingSet;
            SetDescription(workingSetObj);
        }
        private void SetDescription(WorkingSet workingSet)
        {
            ArchiveMetaData archiveMetaData = (ArchiveMetaData)workingSet.GetValue("ArchiveMetaData");

            System.Text.StringBuilder description = archiveMetaData.WelcomePageDescription;
            // A metadata builder of length zero counts as no description, so the resource string
            // is shown instead.
            if (description.Length > 0)
            {
                this.Description = description.ToString();
            }
            else // No Description found in meta data, use default
            {
                this.Description = _resourceManager.GetString("WELCOME_SUBTITLE");
            }
        }

        /// <summary>
        /// Dispose of all references held by this class.
        /// </summary>
        /// <param name="disposing"></param>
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

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.useLbl = new System.Windows.Forms.Label();
            this.selectLbl = new System.Windows.Forms.Label();
            this.specifyLbl = new System.Windows.Forms.Label();
            this.reviewLbl = new System.Windows.Forms.Label();
            this.startLbl = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // useLbl
            // 
            this.useLbl.Dock = System.Windows.Forms.DockStyle.Top;
            this.useLbl.Location = new System.Drawing.Point(0, 0);
            this.useLbl.Name = "useLbl";
            this.useLbl.Size = new System.Drawing.Size(392, 23);
            this.useLbl.TabIndex = 0;
            this.useLbl.Text = "Use this wizard to:";
            // 
            // selectLbl
            // 
            this.selectLbl.Dock = System.Windows.Forms.DockStyle.Top;
            this.selectLbl.Location = new System.Drawing.Point(0, 23);
            this.selectLbl.Name = "selectLbl";
            this.selectLbl.Size = new System.Drawing.Size(392, 23);
            this.selectLbl.TabIndex = 1;
            this.selectLbl.Text = "     •   Select the type of data you want to move.";
            // 
            // specifyLbl
            // 
            this.specifyLbl.Dock = System.Windows.Forms.DockStyle.Top;
            this.specifyLbl.Location = new System.Drawing.Point(0, 46);
            this.specifyLbl.Name = "specifyLbl";
            this.specifyLbl.Size = new System.Drawing.Size(392, 23);
            this.specifyLbl.TabIndex = 2;
            this.specifyLbl.Text = "     •   Use criteria to choose what you want to move.";
            // 
            // reviewLbl
            // 
            this.reviewLbl.Dock = System.Windows.Forms.DockStyle.Top;
            this.reviewLbl.Location = new System.Drawing.Point(0, 69);
            this.reviewLbl.Name = "reviewLbl";
            this.reviewLbl.Size = new System.Drawing.Size(392, 23);
            this.reviewLbl.TabIndex = 3;
            this.reviewLbl.Text = "     •   Review the data.";
            // 
            // startLbl
            // 
            this.startLbl.Dock = System.Windows.Forms.DockStyle.Top;
            this.startLbl.Location = new System.Drawing.Point(0, 92);
            this.startLbl.Name = "startLbl";
            this.startLbl.Size = new System.Drawing.Size(392, 23);
            this.startLbl.TabIndex = 4;
            this.startLbl.Text = "     •   Start the move.";
            // 
            // WelcomePageUIElement
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                this.startLbl,
                this.reviewLbl,
                this.specifyLbl,
                this.selectLbl,
                this.useLbl});
            this.Name = "WelcomePageUIElement";
            this.Size = new System.Drawing.Size(392, 264);
            this.ResumeLayout(false);
        }

        //hides the "Select the type of data you want to move." bullet
        //if there is only one data type defined in the ArchiveMetaData XML file
        public override bool OnElementActivate()
        {
            ArchiveMetaData archiveMetaData = (ArchiveMetaData)WorkingSetReference().GetValue("ArchiveMetaData");

            if (archiveMetaData.OnlyOneDataType())
            {
                // Nothing here sets the label visible again, so once it is hidden it stays hidden
                // for the rest of this control's life.
                selectLbl.Visible = false;
            }

            return base.OnElementActivate ();
        }
    }
}
