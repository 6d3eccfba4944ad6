using System;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;
using System.Drawing;
using System.Collections;
using Sage.AOF;
using Sage.Business.CRE;


namespace Sage.Windows.Forms.CRE
{
    /// <summary>
    /// Summary description for SelectDataPageUIElement.
    /// </summary>
    internal class SelectDataPageUIElement : UIElementsBase
    {
        private System.ComponentModel.Container components = null;
        private ArrayList _dataTypes = new ArrayList();
        private ResourceManager _resourceManager = null;

        public SelectDataPageUIElement(object workingSet) : base(workingSet)
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
            _resourceManager = new ResourceManager("Sage.Windows.Forms.CRE.StringTable",Assembly.GetExecutingAssembly());

            WorkingSet workingSetObj = workingSet as WorkingSet;
            SetDescription(workingSetObj);
        }


        private void SetDescription(WorkingSet workingSet)
        {
            ArchiveMetaData archiveMetaData = (ArchiveMetaData)workingSet.GetValue("ArchiveMetaData");

            System.Text.StringBuilder description = archiveMetaData.SelectDataPageDescription;
            if (description.Length > 0)
            {
                this.Description = description.ToString();
            }
            else // No Description found in meta data, use default
            {
                this.Description = _resourceManager.GetString("SELECT_DATA_SUBTITLE");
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
            this.Name = "SelectDataPageUIElement";
        }

        public override bool OnOneTimePreActivate()
        {
            ArchiveMetaData archiveMetaData = (ArchiveMetaData)WorkingSetReference().GetValue("ArchiveMetaData");

            string[] dataTypes = archiveMetaData.TopLevelDataTypes;
            // Controls docked to Top stack in reverse order of adding, so walking the list
            // backwards puts the first data type at the top and gives it tab index 0.
            for (int i=dataTypes.Length-1; i>=0; i--)
            {
                // Only display the data types as radio buttons if more than one data type
                // is found in the xml.
                if (dataTypes.Length > 1)
                {
                    RadioButton rdo = AddRadioButton(dataTypes[i], i, this.Controls);
                    // The first data type starts checked so that GetSelection finds a selection
                    // before the user has clicked anything.
                    if (i==0)
                    {
                        rdo.Checked = true;
                    }
                    _dataTypes.Add(new DataType(rdo));
                }
                else
                {
                    Label lbl = AddLabel(dataTypes[i], this.Controls);
                    _dataTypes.Add(new DataType(lbl));
                }
            }

            // Inset data type specific elements in the wizard
            ActivateCustomElements();

            return true;
        }


        public override bool OnElementDeactivate(ElementDeactivationDirection eDirection)
        {
            IJournal journal = (IJournal)WorkingSetReference().GetValue("IJournal");

            // Only one entry ever holds a label, and only when it is the sole entry, so stopping
            // at the first label or checked button is enough.
            for (int i=0; i<_dataTypes.Count; i++)
            {
                DataType dataType = (DataType)_dataTypes[i];
                if (dataType.TxtLabel != null)
                {
                    journal.DataType = dataType.TxtLabel.Text;
                    break;
                }
                else if (dataType.Button != null && dataType.Button.Checked)
                {
                    journal.DataType = dataType.Button.Text;
                    break;
                }
            }

            // The journal title is built from the chosen data type formatted with "P", so DataType
            // has to be set before this line.
            journal.Title = string.Format(_resourceManager.GetString("JOURNAL_TITLE"), FormattingService.ModifyString(journal.DataType, "P"));

            return base.OnElementDeactivate(eDirection);
        }


        private RadioButton AddRadioButton(string name, int tabIndex, Control.ControlCollection controls)
        {
            RadioButton rdo = new RadioButton();
            rdo.Dock = DockStyle.Top;
            rdo.Location = new Point(0,0);
            rdo.Name = name;
            rdo.Size = new Size(150,24);
            // This value is overwritten a few lines down by the data type's index.
            rdo.TabIndex = 0;
            rdo.Text = name;
            rdo.TabIndex = tabIndex;
            rdo.FlatStyle = FlatStyle.System;
            rdo.CheckedChanged += new EventHandler(OnCheckedChanged);
            controls.Add(rdo);
				return rdo;
        }
        private Label AddLabel(string name, Control.ControlCollection controls)
        {
            Label lbl = new Label();
            lbl.Dock = DockStyle.Top;
            lbl.Location = new Point(0,0);
            lbl.Name = name;
            lbl.Size = new Size(150,23);
            lbl.TabIndex = 0;
            lbl.Text = name;
            controls.Add(lbl);
            return lbl;
        }


        private void ActivateCustomElements()
        {
            // Throws when no button is checked and no label exists, which includes the case where
            // the metadata lists no data types.
            string selectedDataType = GetSelection();

            ActivateElements("CriteriaElements", selectedDataType);
            ActivateElements("PreprocessingElements", selectedDataType);
        }
        private string GetSelection()
        {
            string selectedDataType = null;
            for (int i=0; i<_dataTypes.Count; i++)
            {
                DataType dataType = (DataType)_dataTypes[i];
                if (dataType.Button != null)
                {
                    if (dataType.Button.Checked)
                    {
                        // A radio button's Name and Text both hold the data type name, since
                        // AddRadioButton sets them to the same value.
                        selectedDataType = dataType.Button.Name;
                    }
                }
                else // label option
                {
                    selectedDataType = dataType.TxtLabel.Text;
                }
            }

            if (selectedDataType == null)
            {
                throw new ApplicationException("No data type was selected.");
            }

            return selectedDataType;
        }
        private void ActivateElements(string elementType, string dataType)
        {
            // Every element of this kind is switched off first, so only those listed for the new
            // data type stay active after a change of selection.
            ArrayList wizardElements = (ArrayList)WorkingSetReference().GetValue(elementType);
            foreach (CustomWizardElement element in wizardElements)
                element.DeactivateElement();

            ArchiveMetaData archiveMetaData = (ArchiveMetaData)WorkingSetReference().GetValue("ArchiveMetaData");

            string[] criteriaElementIDs = null;

            if (elementType == "CriteriaElements")
            {
                // A null list of IDs leaves every element of this kind switched off.
                criteriaElementIDs = archiveMetaData.CriteriaElementIDs(dataType);
            }
            else if (elementType == "PreprocessingElements")
            {
                criteriaElementIDs = archiveMetaData.PreprocessingElementIDs(dataType);
            }
            else
            {
                throw new ArgumentException("elementType argument is invalid, valid values are 'CriteriaElements' or 'PreprocessingElements'");
            }

            if (criteriaElementIDs != null)
            {
                foreach (string id in criteriaElementIDs)
                {
                    // An ID with no matching element is skipped without error, and only the first
                    // element with a given ID is switched on.
                    foreach (CustomWizardElement element in wizardElements)
                    {
                        if (element.ID == id)
                        {
                            element.ActivateElement();
                            break;
                        }
                    }
                }
            }
        }
        private void OnCheckedChanged(object sender, EventArgs e)
        {
            // CheckedChanged fires while the buttons are first being built and checked, so nothing
            // is switched until the one-time set-up has finished.
            if (WasActivatedOnce)
            {
                ActivateCustomElements();
            }
        }
    }
    /// <summary>
    /// A movement may have one or more data types.
    /// When there is more than one data type, each one is shown as a radio button for
    /// the user to select a data type.
    /// When there is only one data type no radio button choice is required since there
    /// is no choice to make.  In that case, a label is provided to display the data type
    /// for the user's benefit.
    /// 
    /// This class is used to contain and access the appropriate control type for the 
    /// data type.
    /// </summary>
    internal class DataType
    {
        private Control _control = null;

        public DataType(Control control)
        {
            _control = control;
        }

        /// <summary>
        /// If the DataType was initialize with a RadioButton control, this property
        /// will be a non-null reference.
        /// </summary>
        public RadioButton Button
        {
            get
            {
                return _control as RadioButton;
            }
        }

        /// <summary>
        /// If the DataType was initialize with a Lable control, this property
        /// will be a non-null reference.
        /// </summary>
        public Label TxtLabel
        {
            get
            {
                return _control as Label;
            }
        }
    }//DataType
}//Sage.Windows.Forms.CRE
