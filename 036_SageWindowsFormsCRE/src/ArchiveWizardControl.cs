using System.Reflection;
using System.Resources;
using System;
using System.Collections;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using System.Diagnostics;
using Sage.Business.CRE;
using Sage.Data.AOF;
using Sage.Threading;
using Sage.Windows.Forms.Controls.WizardComponent;
using Sage.Windows.Forms.CommonLayoutControls;
using Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums;
using Sage.AOF;

using Sage.Diagnostics;




namespace Sage.Windows.Forms.CRE
{
	#region ArchiveWizardControl class declaration
	/// <summary>
	/// The ArchiveWizardControl class creates an archive wizard.
	/// </summary>
	public sealed class ArchiveWizardControl : UserControl
	{
		/// <summary>
		/// Control for managing the flow of the wizard.
		/// </summary>
		private WizardConfigurationComponent archiveWizardConfig;

		/// <summary>
		/// The page for the welcome wizard element, one of the elements managed by archiveWizardConfig.
		/// </summary>
		private WizardElementProperties WelcomePageUIElement;

		/// <summary>
		/// The page for the select data wizard element, one of the elements managed by archiveWizardConfig.
		/// </summary>
		private WizardElementProperties SelectDataPageUIElement;

		/// <summary>
		/// Container control that hosts the wizard.
		/// </summary>
		private Sage.Windows.Forms.CommonLayoutControls.FrameLayoutControl archiveWizardFrameLayout;

		/// <summary>
		/// The page for the review wizard element, one of the elements managed by archiveWizardConfig.
		/// </summary>
		private WizardElementProperties ReviewPageUIElement;

		/// <summary>
		/// Container for required designer objects.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// A wizard element that represents the log page.
		/// </summary>
		private WizardElementProperties JournalPageUIElement;

		/// <summary>
		/// The page for the move pages wizard element, one of the elements managed by archiveWizardConfig.
		/// </summary>
		private WizardElementProperties MovePageUIElement;

		/// <summary>
		/// The page for the finished wizard element, one of the elements managed by archiveWizardConfig.
		/// </summary>
		private WizardElementProperties FinishPageUIElement;
        private WizardElementProperties JournalPageNonUIElement;

		/// <summary>
		/// Storage for master elements.  (Master elements are added to the individual pages -- one for each entity.)
		/// A number of checks have to be made quite frequently on master elements, so we keep a list of them.
		/// </summary>
		private ArrayList _warningElements = new ArrayList();

		/// <summary>
		/// Storage for selection criteria elements.
		/// </summary>
		private ArrayList _criteriaElements = new ArrayList();

		/// <summary>
		/// Storage for preprocessing elements.
		/// </summary>
		private ArrayList _preprocessingElements = new ArrayList();

		/// <summary>
		/// Remember whether or not we've disabled the Back button.
		/// </summary>
		private bool _disableBack = false;

		/// <summary>
		/// Remember whether or not we've disabled the Next button.
		/// </summary>
		private bool _disableNext = false;

		/// <summary>
		/// Remember whether or not we've disabled the Cancel button.
		/// </summary>
		private bool _disableCancel = false;

		/// <summary>
		/// A String Manager for the wizard.
		/// </summary>
		private ResourceManager _resourceManager = null;

		/// <summary>
		/// Keep track of the help topics.
		/// </summary>
		private ArrayList _HelpTopics = new ArrayList();

		/// <summary>
		/// Catches the cancel clicked event so the back page control can handle unchecking 
		/// any checked radio button before the archive wizard control handles the event.
		/// </summary>
		public event FrameControlsCancelEventHandler CancelClicked;

		/// <summary>
		/// Catches the finish button event so the back page control can undo key modifications before the ArchiveWizardControl handles the event.
		/// </summary>
		public event FrameControlsCancelEventHandler FinishClicked;

		/// <summary>
		/// Fires the DefaultButtonChanged event.
		/// </summary>
		public event System.EventHandler DefaultButtonChanged;

		#region public ArchiveWizardControl constructor
		/// <summary>
		/// This constructor initializes the commponents.
		/// </summary>
		public ArchiveWizardControl()
		{
			try
			{
				// InitializeComponent must run first, since the lines below use
				// archiveWizardConfig and its frame controls.
				InitializeComponent();

				// Holds the format strings and default titles read during Initialize and
				// AddCustomWizardElements.
				this._resourceManager = new ResourceManager(
					"Sage.Windows.Forms.CRE.StringTable",
					Assembly.GetExecutingAssembly());

				// Make help button visible.
				this.archiveWizardConfig.FrameControls.HelpButtonContainer.Visible = true;
	
				// Use the system button style.
				archiveWizardConfig.FrameControls.SetButtonFlatStyle(FlatStyle.System);
		    }
			catch (Exception ex)
			{
				// Log the exception.
				ErrorTrace.WriteLine(this, ex.Message);

				// Rethrow the exception.
				throw;
			}
		}
		#endregion


		#region public void Initialize(XmlDocument document)
		/// <summary>
		/// This method is called when a move is starting.
		/// </summary>
		/// <param name="document">An XML meta document that tells the wizard what to do.</param>
		public void Initialize(XmlDocument document)
		{
			try
			{
				// Set things up based on the meta data.
				ArchiveMetaData archiveData = new ArchiveMetaData(document);

				// Put metadata in a working set object that we can pass to all the pages.
				WorkingSet workingSet = new WorkingSet();
				// These keys are shared with the pages through the working set and must match the
				// names the pages look up.
				workingSet.AddValue("ArchiveMetaData", archiveData);

				// Journal.
				IJournal journal = new Journal();
				workingSet.AddValue("IJournal", journal);
			
				// Create wizard elements for each of the modifications.
				AddCustomWizardElements(archiveData);
				
				// Store what we've created.
				workingSet.AddValue("WarningElements", this._warningElements);
				// The element lists themselves are stored, not copies, so activation changes made
				// later are visible to the pages.
				workingSet.AddValue("CriteriaElements", this._criteriaElements);
				workingSet.AddValue("PreprocessingElements", this._preprocessingElements);

				// See if we're only archiving one entity.  If so, skip select data page.
                if (archiveData.OnlyOneDataType())
                {
                	// Skip select data page.
                	SelectDataPageUIElement.ActiveElement = ActiveElementEnum.Inactive;

					// Get the singe type of data we're going to move.
					string singleType = archiveData.SingleDataType;
					
					// Activate the criteria element and the preprocessing element.
					string [] criteriaElementIDs = archiveData.CriteriaElementIDs(singleType);
					// Criteria and preprocessing elements are created inactive. With the select
					// data page skipped, only the elements listed for the single data type are
					// switched on here; otherwise that page is left to choose them.
					ActivateElements(criteriaElementIDs, this._criteriaElements);
					string [] preprocessingElementIDs = archiveData.PreprocessingElementIDs(singleType);
					ActivateElements(preprocessingElementIDs, this._preprocessingElements);
					
					// Set the JournalPage title.
					journal.DataType = singleType;
					// The data type is formatted with "P" and passed into the localized title
					// format string.
					journal.Title = String.Format(this._resourceManager.GetString("JOURNAL_TITLE"), FormattingService.ModifyString(journal.DataType, "P"));
                }

				// Check whether we're going to log.
				if (archiveData.DisplayJournalPage())
				{
					// Exactly one of the two journal elements stays active, either the visible log
					// page or its non-UI counterpart.
					JournalPageNonUIElement.ActiveElement = ActiveElementEnum.Inactive;
				}
				else
				{
					JournalPageUIElement.ActiveElement = ActiveElementEnum.Inactive;
				}

				// Only initialize the wizard when not running inside the designer.
				if (System.Reflection.Assembly.GetEntryAssembly() != null || !(Process.GetCurrentProcess().ProcessName == "devenv"))
				{
					// WorkingSetAsObjectReference is only assigned on this path. CurrentConnection
					// casts the working set and calls Contains on it, so that setter relies on
					// Initialize having run outside the designer.
					this.archiveWizardConfig.WorkingSetAsObjectReference = workingSet;

					// Initialize the wizard.
					this.archiveWizardConfig.InitializeElements();
				}
				
				// Subscribe to events.
				this.RegisterForPageEvents();
            }
			catch (Exception ex)
			{
				// Log the exception.
				ErrorTrace.WriteLine(this, ex.Message);

				// Rethrow the exception.
				throw;
			}
		}
		#endregion
		
		
		#region public Sage.Data.AOF.IConnectionInfo CurrentConnection
		/// <summary>
		/// Stores the current connection in the wizard's working set.
		/// </summary>
		public IConnectionInfo CurrentConnection
		{
			set
			{
				if (this.archiveWizardConfig != null)
				{
					// Contains followed by RemoveValue is used because AddValue is used for every
					// key; the existing value is dropped before the new connection is stored.
					WorkingSet workingSet = (WorkingSet)this.archiveWizardConfig.WorkingSetAsObjectReference;
					if (workingSet.Contains("CurrentConnection"))
					{
						workingSet.RemoveValue("CurrentConnection");
					}
					// A null value is stored as given.
					workingSet.AddValue("CurrentConnection", value);
				}
			}
		}
		#endregion


		#region public bool MovingData()
		/// <summary>
		/// Returns true/false as to whether the move page has actually been asked to perform a move.
		/// </summary>
		/// <returns>True if asked to move data.</returns>
		public bool MovingData()
		{
	            // Get the archive data from this.MovePage and return it.
            MovePageUIElement movePage = (MovePageUIElement)this.MovePageUIElement.ElementObject();
	            // Valid only after Initialize, since the move page object comes from the wizard's
	            // element instances.
	            return movePage.MovingData();
		}
		#endregion
		
		
		#region public Button CancelButton
		/// <summary>
		/// Return the cancel button.
		/// </summary>
		public Button CancelButton
		{
			get
			{
				return this.archiveWizardConfig.FrameControls.CancelButton;
			}
		}
		#endregion


		#region public Button AcceptButton
		/// <summary>
		/// Keep track of the accept button created by the wizard.
		/// </summary>
		private Button _acceptButton;
		
		/// <summary>
		/// Return the accept button created by the wizard.
		/// </summary>
		public Button AcceptButton
		{
			get
			{
				// Until a page changes it, the default button is the frame's Next button.
				if (this._acceptButton == null)
				{
					// Must be sitting on the next button.
					this._acceptButton = this.archiveWizardConfig.FrameControls.NextButton;
				}
				return this._acceptButton;
			}
			set 
			{
				this._acceptButton = value;
				// Raised on every assignment, even when the same button is set again.
				if (this.DefaultButtonChanged != null)
				{
					this.DefaultButtonChanged(this, new EventArgs());
				}
			}
		}
		#endregion
		



		#region protected override void Dispose(bool disposing)
		/// <summary>
		/// Dispose of resources that have been allocated for the UI elements.
		/// </summary>
		/// <param name="disposing">A flag that tells us if it is safe to dispose managed resources.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (this.components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		#endregion




		#region private void InitializeComponent()
		/// <summary>
		/// This method initializes the information that determines the flow of the pages
		/// in the wizard.  This method is called by the constructor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ArchiveWizardControl));
			this.archiveWizardConfig = new Sage.Windows.Forms.Controls.WizardComponent.WizardConfigurationComponent(this.components);
			this.WelcomePageUIElement = new Sage.Windows.Forms.Controls.WizardComponent.WizardElementProperties();
			this.SelectDataPageUIElement = new Sage.Windows.Forms.Controls.WizardComponent.WizardElementProperties();
			this.JournalPageUIElement = new Sage.Windows.Forms.Controls.WizardComponent.WizardElementProperties();
			this.ReviewPageUIElement = new Sage.Windows.Forms.Controls.WizardComponent.WizardElementProperties();
			this.MovePageUIElement = new Sage.Windows.Forms.Controls.WizardComponent.WizardElementProperties();
			this.FinishPageUIElement = new Sage.Windows.Forms.Controls.WizardComponent.WizardElementProperties();
			this.archiveWizardFrameLayout = new Sage.Windows.Forms.CommonLayoutControls.FrameLayoutControl();
            this.JournalPageNonUIElement = new Sage.Windows.Forms.Controls.WizardComponent.WizardElementProperties();
			((System.ComponentModel.ISupportInitialize)(this.archiveWizardConfig)).BeginInit();
			this.SuspendLayout();
			// 
			// archiveWizardConfig
			// 
			this.archiveWizardConfig.AlwaysShowFirstPage = true;
			this.archiveWizardConfig.ApplicationTitle = "";
			this.archiveWizardConfig.CurrentElementIndex = 0;
			this.archiveWizardConfig.DelayInitialization = true;
			this.archiveWizardConfig.ElementPropertyCollection.AddRange(new Sage.Windows.Forms.Controls.WizardComponent.WizardElementProperties[] {
																																				 this.WelcomePageUIElement,
																																				 this.SelectDataPageUIElement,
																																				 this.JournalPageUIElement,
                                                                                                                                                                                 this.JournalPageNonUIElement,
																																				 this.ReviewPageUIElement,
																																				 this.MovePageUIElement,
																																				 this.FinishPageUIElement});
			this.archiveWizardConfig.ImageforLayoutImage = ((System.Drawing.Image)(resources.GetObject("archiveWizardConfig.ImageforLayoutImage")));
			this.archiveWizardConfig.PreviewMode = false;
			this.archiveWizardConfig.WizardCompleted = false;
			this.archiveWizardConfig.WizardHost = this.archiveWizardFrameLayout;
			this.archiveWizardConfig.WorkingSetAsObjectReference = null;
			this.archiveWizardConfig.UpdateFrameControlsStatus +=new Sage.Windows.Forms.Controls.WizardComponent.FrameControlsUpdateEventHandler(archiveWizardConfig_UpdateFrameControlsStatus);
			this.archiveWizardConfig.NextClicked += new Sage.Windows.Forms.Controls.WizardComponent.FrameControlsCancelEventHandler(this.OnNextClicked);
			this.archiveWizardConfig.FinishClicked += new Sage.Windows.Forms.Controls.WizardComponent.FrameControlsCancelEventHandler(this.OnFinishClicked);
			this.archiveWizardConfig.BackClicked += new Sage.Windows.Forms.Controls.WizardComponent.FrameControlsCancelEventHandler(this.OnBackClicked);
			this.archiveWizardConfig.CancelClicked += new Sage.Windows.Forms.Controls.WizardComponent.FrameControlsCancelEventHandler(this.OnCancelClicked);
            this.archiveWizardConfig.HelpClicked += new Sage.Windows.Forms.Controls.WizardComponent.FrameControlsEventHandler(this.OnHelpClicked);
			// 
			// WelcomePageUIElement
			// 
			this.WelcomePageUIElement.ActiveElement = Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums.ActiveElementEnum.Active;
			this.WelcomePageUIElement.AssemblyName = "Sage.Windows.Forms.CRE.ArchiveWizard.dll";
			this.WelcomePageUIElement.ElementDescription = "";
			this.WelcomePageUIElement.ElementFullClassName = "Sage.Windows.Forms.CRE.WelcomePageUIElement";
			this.WelcomePageUIElement.ElementTitle = "Welcome";
			this.WelcomePageUIElement.LinkText = "Welcome";
			this.WelcomePageUIElement.ParentLinkText = "Welcome";
			this.WelcomePageUIElement.SubLevelElement = false;
			// 
			// SelectDataPageUIElement
			// 
			this.SelectDataPageUIElement.ActiveElement = Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums.ActiveElementEnum.Active;
			this.SelectDataPageUIElement.AssemblyName = "Sage.Windows.Forms.CRE.ArchiveWizard.dll";
			this.SelectDataPageUIElement.ElementDescription = "";
			this.SelectDataPageUIElement.ElementFullClassName = "Sage.Windows.Forms.CRE.SelectDataPageUIElement";
			this.SelectDataPageUIElement.ElementTitle = "Select Data";
			this.SelectDataPageUIElement.LinkText = "Select Data";
			this.SelectDataPageUIElement.ParentLinkText = "Select Data";
			this.SelectDataPageUIElement.SubLevelElement = false;
			// 
			// JournalPageUIElement
			// 
			this.JournalPageUIElement.ActiveElement = Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums.ActiveElementEnum.Active;
			this.JournalPageUIElement.AssemblyName = "Sage.Windows.Forms.CRE.ArchiveWizard.dll";
			this.JournalPageUIElement.ElementDescription = "";
			this.JournalPageUIElement.ElementFullClassName = "Sage.Windows.Forms.CRE.JournalPageUIElement";
			this.JournalPageUIElement.ElementTitle = "Log";
			this.JournalPageUIElement.LinkText = "Log";
			this.JournalPageUIElement.ParentLinkText = "Log";
			this.JournalPageUIElement.SubLevelElement = false;
			// 
			// ReviewPageUIElement
			// 
			this.ReviewPageUIElement.ActiveElement = Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums.ActiveElementEnum.Active;
			this.ReviewPageUIElement.AssemblyName = "Sage.Windows.Forms.CRE.ArchiveWizard.dll";
			this.ReviewPageUIElement.ElementDescription = "";
			this.ReviewPageUIElement.ElementFullClassName = "Sage.Windows.Forms.CRE.ReviewPageUIElement";
			this.ReviewPageUIElement.ElementTitle = "Review";
			this.ReviewPageUIElement.LinkText = "Review";
			this.ReviewPageUIElement.ParentLinkText = "Review";
			this.ReviewPageUIElement.SubLevelElement = false;
			// 
			// MovePageUIElement
			// 
			this.MovePageUIElement.ActiveElement = Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums.ActiveElementEnum.Active;
			this.MovePageUIElement.AssemblyName = "Sage.Windows.Forms.CRE.ArchiveWizard.dll";
			this.MovePageUIElement.ElementDescription = "";
			this.MovePageUIElement.ElementFullClassName = "Sage.Windows.Forms.CRE.MovePageUIElement";
			this.MovePageUIElement.ElementTitle = "Moving";
			this.MovePageUIElement.LinkText = "Move";
			this.MovePageUIElement.ParentLinkText = "Move";
			this.MovePageUIElement.SubLevelElement = false;
			// 
			// FinishPageUIElement
			// 
			this.FinishPageUIElement.ActiveElement = Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums.ActiveElementEnum.Active;
			this.FinishPageUIElement.AssemblyName = "Sage.Windows.Forms.CRE.ArchiveWizard.dll";
			this.FinishPageUIElement.ElementDescription = "";
			this.FinishPageUIElement.ElementFullClassName = "Sage.Windows.Forms.CRE.FinishPageUIElement";
			this.FinishPageUIElement.ElementTitle = "Finished";
			this.FinishPageUIElement.LinkText = "Finished";
			this.FinishPageUIElement.ParentLinkText = "Finished";
			this.FinishPageUIElement.SubLevelElement = false;
			// 
			// archiveWizardFrameLayout
			// 
			this.archiveWizardFrameLayout.AutoScroll = true;
			this.archiveWizardFrameLayout.AutoScrollMinSize = new System.Drawing.Size(440, 312);
			this.archiveWizardFrameLayout.Dock = System.Windows.Forms.DockStyle.Fill;
			this.archiveWizardFrameLayout.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.archiveWizardFrameLayout.Location = new System.Drawing.Point(0, 0);
			this.archiveWizardFrameLayout.Name = "archiveWizardFrameLayout";
			this.archiveWizardFrameLayout.ShowApplicationHeaderBar = false;
			this.archiveWizardFrameLayout.ShowContentDescriptionArea = true;
			this.archiveWizardFrameLayout.ShowFrameControlArea = true;
			this.archiveWizardFrameLayout.ShowImageArea = false;
			this.archiveWizardFrameLayout.ShowNavigationBar = false;
			this.archiveWizardFrameLayout.ShowNavigationImageArea = false;
			this.archiveWizardFrameLayout.ShowStatusBarArea = false;
			this.archiveWizardFrameLayout.Size = new System.Drawing.Size(568, 392);
			this.archiveWizardFrameLayout.StatusBarAreaControl = null;
			this.archiveWizardFrameLayout.TabIndex = 0;
			// 
			// JournalPageNonUIElement
			// 
			this.JournalPageNonUIElement.ActiveElement = Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums.ActiveElementEnum.Active;
			this.JournalPageNonUIElement.AssemblyName = "Sage.Windows.Forms.CRE.ArchiveWizard.dll";
			this.JournalPageNonUIElement.ElementDescription = "";
			this.JournalPageNonUIElement.ElementFullClassName = "Sage.Windows.Forms.CRE.JournalPageNonUIElement";
			this.JournalPageNonUIElement.ElementTitle = "";
			this.JournalPageNonUIElement.LinkText = "";
			this.JournalPageNonUIElement.ParentLinkText = "";
			this.JournalPageNonUIElement.SubLevelElement = false;
			// 
			// ArchiveWizardControl
			// 
			this.Controls.Add(this.archiveWizardFrameLayout);
			this.Name = "ArchiveWizardControl";
			this.Size = new System.Drawing.Size(568, 392);
			((System.ComponentModel.ISupportInitialize)(this.archiveWizardConfig)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		
		

		#region private void archiveWizardConfig_UpdateFrameControlsStatus()
		/// <summary>
		/// This method handles a situation where the wizard miss-sets the Finish Later button
		/// to visible... it's never useful for this wizard.  Therefore we make sure it's invisible.
		/// It might be tempting to call this method other places and possibly remove the issues with
		/// the Back/Next/Cancel buttons being enabled from time to time... but don't try this because
		/// you won't have a host present and a nullreferenceexception will be thrown.
		/// </summary>
		private void archiveWizardConfig_UpdateFrameControlsStatus()
		{
			// Hide Finish Later.
			archiveWizardConfig.FrameControls.FinishLaterButtonContainer.Visible = false;

			// Handle situation where this control sets buttons enabled while performing its work.
			if (this._disableNext)
			{
				// The frame re-enables buttons when it refreshes its status. The _disable flags
				// record what a page asked for, so it is reapplied after every refresh.
				archiveWizardConfig.FrameControls.NextButtonContainer.Enabled = false;
			}

			if (this._disableBack)
			{
				archiveWizardConfig.FrameControls.BackButtonContainer.Enabled = false;
			}

			if (this._disableCancel)
			{
				archiveWizardConfig.FrameControls.CancelButtonContainer.Enabled = false;
			}
			
			// Check for a new default button.
			this.SetDefaultButton();
		}
		#endregion


		#region private void OnCancelClicked(object sender, CancelEventArgs e)
		/// <summary>
		/// This method catches the cancel button click event so we can uncheck any check boxes on the
		/// back page before the framework control handles the event and processes the parents cancel button
		/// functionality.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnCancelClicked(object sender, CancelEventArgs e)
		{
			// The sender and arguments are passed through, so a subscriber can set Cancel on the
			// same CancelEventArgs the frame reads back.
			if (this.CancelClicked != null)
			{
				this.CancelClicked(sender, e);
			}
		}
		#endregion


		#region private void OnFinishClicked(object sender, CancelEventArgs e)
		/// <summary>
		/// This method catches the finish button event so the back page control can undo key modifications 
		/// before the ArchiveWizardControl handles the event.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnFinishClicked(object sender, CancelEventArgs e)
		{
			if (this.FinishClicked != null)
			{
				this.FinishClicked(sender, e);
			}
		}
		#endregion




		#region private void OnHelpClicked(object sender, EventArgs e)
		/// <summary>
		/// Handles the help button.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnHelpClicked(object sender, EventArgs e)
		{
			// Resolved on every click rather than cached, so the existence check below reflects
			// the file as it is now.
			string helpFilePath = Sage.Configuration.Paths.ResolveUrl("tsPath://Accounting.Help/MoveDataWizard.chm");

			// Help system crashes if we link to a file that doesn't exist.
			if (File.Exists(helpFilePath))
			{
                // CurrentElementIndex is used directly as an index into _HelpTopics, so that list
                // must hold exactly one topic per element, in the same order as
                // ElementPropertyCollection. AddCustomWizardElements and
                // CreateCustomWizardElements build it in step with the element inserts. If an
                // element is added without a matching topic, every later page opens the wrong
                // topic, or the indexer throws past the end.
                int helpIndex = this.archiveWizardConfig.CurrentElementIndex;
                
                // Look up the topic for the current element.
                string helpTopic = this._HelpTopics[helpIndex].ToString();

                // Specify .chm file, navigator to topic, topic to view.
                if (helpTopic != String.Empty)
                {
                    // Skipped when a custom element supplied an empty help topic, so such pages
                    // have no help.
                    Help.ShowHelp(this, helpFilePath, HelpNavigator.Topic, helpTopic);
                }
            }
		}
		#endregion

		
		#region private void OnNextClicked(object sender, CancelEventArgs e)
		/// <summary>
		/// This is the handler for the Next button.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnNextClicked(object sender, CancelEventArgs e)
		{
			// The flags belong to the page being left. They are cleared so that the next page
			// starts with no buttons forced off.
			this.InitializeButtonStateFlags();
		}
		#endregion
		
		
		#region private void OnBackClicked(object sender, CancelEventArgs e)
		/// <summary>
		/// This is the handler for the Back button.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnBackClicked(object sender, CancelEventArgs e)
		{
			this.InitializeButtonStateFlags();
		}
		#endregion
		
		
		#region private void InitializeButtonStateFlags()
		/// <summary>
		/// When the wizard is moving, initialize all the button state flags so we know these aren't set.
		/// </summary>
		private void InitializeButtonStateFlags()
		{
			// All three are cleared together; no page keeps a disabled button across navigation.
			this._disableBack = false;
			this._disableNext = false;
			this._disableCancel = false;
		}
		#endregion




		#region private void wizardPage_DisableNavBarButtons(object sender, EventArgs e)
		/// <summary>
		/// Disables the navigation buttons while the move is in progress.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void wizardPage_DisableNavBarButtons(object sender, System.EventArgs e)
		{
			// Disable the back and next buttons and cancel button as we're doing critical db stuff.
			// Finish button... if move page, doesn't visually appear until we're actually done.
			this.archiveWizardConfig.FrameControls.FinishButtonContainer.Enabled = false;
			// Each Enabled change is paired with its flag so that
			// archiveWizardConfig_UpdateFrameControlsStatus can reassert it.
			this.archiveWizardConfig.FrameControls.BackButtonContainer.Enabled = false;
			this._disableBack = true;
			this.archiveWizardConfig.FrameControls.NextButtonContainer.Enabled = false;
			this._disableNext = true;
			this.archiveWizardConfig.FrameControls.CancelButtonContainer.Enabled = false;
			this._disableCancel = true;

			// Set new default button.
			this.SetDefaultButton();
		}
		#endregion
		
		#region private void wizardPage_ClickNext(object sender, EventArgs e)
		/// <summary>
		/// This event handler enables and clicks the Next button on behalf of a page.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void wizardPage_ClickNext(object sender, System.EventArgs e)
		{
			// Next may have been disabled by a page earlier, and PerformClick does nothing on a
			// disabled button, so it is enabled first.
			this.archiveWizardConfig.FrameControls.NextButtonContainer.Enabled = true;
			this.archiveWizardConfig.FrameControls.NextButton.PerformClick();
		}
		#endregion

		#region private void wizardPage_DisableNext(object sender, EventArgs e)
		/// <summary>
		/// This event handler handles the situation where the previous page is trying to disable the
		/// Next button while we're working.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void wizardPage_DisableNext(object sender, System.EventArgs e)
		{
			this.archiveWizardConfig.FrameControls.NextButtonContainer.Enabled = false;
			// Setting the flag keeps Next disabled if the frame refreshes button states later.
			this._disableNext = true;
			this.SetDefaultButton();
		}
		#endregion
		
		#region private void wizardPage_DisableBack(object sender, EventArgs e)
		/// <summary>
		/// This event handler handles the situation where the previous page is trying to disable the
		/// Back button while we're working.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void wizardPage_DisableBack(object sender, System.EventArgs e)
		{
			this.archiveWizardConfig.FrameControls.BackButtonContainer.Enabled = false;
			this._disableBack = true;
			this.SetDefaultButton();
		}
		#endregion
		
		#region private void wizardPage_EnableNext(object sender, EventArgs e)
		/// <summary>
		/// This event handler handles the situation where there's a need to enable the Next button.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void wizardPage_EnableNext(object sender, System.EventArgs e)
		{
			this.archiveWizardConfig.FrameControls.NextButtonContainer.Enabled = true;
			// The flag is cleared as well as the button being enabled; otherwise the next status
			// refresh would disable Next again.
			this._disableNext = false;
			this.SetDefaultButton();
		}
		#endregion
		
		#region private void wizardPage_EnableBack(object sender, EventArgs e)
		/// <summary>
		/// This event handler handles the situation where there's a need to enable the back button.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void wizardPage_EnableBack(object sender, System.EventArgs e)
		{
			this.archiveWizardConfig.FrameControls.BackButtonContainer.Enabled = true;
			this._disableBack = false;
			this.SetDefaultButton();
		}
		#endregion

		#region private void wizardPage_ChangeNextButtonText(object sender, ChangeTextEventArgs e)
		/// <summary>
		/// This event handler handles the situation where we need to change the text in the next button.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void wizardPage_ChangeNextButtonText(object sender, ChangeTextEventArgs e)
		{
			// The text is passed to the frame unchanged; restoring the normal text is left to the
			// page that raised the event.
			this.archiveWizardConfig.FrameControls.AlternateTextForNextButton = e.Text;
		}
		#endregion




		#region private void AddCustomWizardElements(ArchiveMetaData archiveData)
		/// <summary>
		/// Adds the wizard elements that are specified in the meta data.
		/// This is where the insertion of wizard elements to the collection begins.
		/// Insertion stops when an Exception occurs.
		/// </summary>
		/// <param name="archiveData">Meta data specifying the elements to display.</param>
		private void AddCustomWizardElements(ArchiveMetaData archiveData)
		{
			try
			{
			    // Add help topics.
			    
			    // Add Welcome.htm
			    this._HelpTopics.Add("Welcome.htm");
			    
				// Add master/warning screens.
				ElementMetaData [] warningMetaData = archiveData.WarningElements();
				// Warning elements go straight after Welcome (index 1) and before Select Data, and
				// are the only custom elements created active. The returned index is where Select
				// Data now sits.
				int nextIndex = CreateCustomWizardElements(
					warningMetaData, 
					1,// Opening page element index.
					this._warningElements, 
					true, 
					this._resourceManager.GetString("DEFAULT_WARNING_TITLE"));
				
				// Add Select Data help.
				this._HelpTopics.Add("Select_Data.htm");
				
				// Add selection criteria screens.
				ElementMetaData [] criteriaMetaData = archiveData.CriteriaElements();
				// nextIndex + 1 skips the Select Data element, whose help topic was appended just
				// above, so criteria elements land right after it.
				nextIndex = CreateCustomWizardElements(
					criteriaMetaData, 
					nextIndex + 1, // Opening page element index + warning elements inserted so far + 1.
					this._criteriaElements, 
					false, 
					this._resourceManager.GetString("DEFAULT_CRITERIA_TITLE"));

				// Add Log.htm for this element and journal element.
				this._HelpTopics.Add("Log.htm");
				// Added twice on purpose, once for JournalPageUIElement and once for
				// JournalPageNonUIElement. Both stay in the element collection whichever one is
				// deactivated, so each needs its own slot.
				this._HelpTopics.Add("Log.htm");
				
				// Add Review help (place holder element).
				this._HelpTopics.Add("Review.htm");
				
				// Add preprocessing screens.
				ElementMetaData [] preprocessingMetaData = archiveData.PreprocessingElements();
				// Three positions past the criteria elements are the Journal UI, Journal non-UI
				// and Review elements. For example, with 2 warning and 1 criteria element: Welcome
				// is 0, warnings are 1-2, Select Data is 3, criteria is 4, nextIndex is 5, Journal
				// is 5-6 and Review is 7. Preprocessing elements then start at 8, matching their
				// help topics, which are appended after "Review.htm".
				CreateCustomWizardElements(
					preprocessingMetaData, 
					nextIndex + 3, // After journal, before review.
					this._preprocessingElements, 
					false, 
					String.Empty);
				
				// Add Moving_Data.htm and Finished.htm
				this._HelpTopics.Add("Moving_Data.htm");
				this._HelpTopics.Add("Finished.htm");
			}
			catch (Exception ex)
			{
				// Trace the exception.
				ErrorTrace.WriteLine(this, ex.Message);

				// Rethrow the exception.
				throw;
			}
		}
		#endregion

		#region private int CreateCustomWizardElements(ElementMetaData [] elements, int index, ArrayList list, bool activateElements, string defaultTitle)
		/// <summary>
		/// Creates a set of custom wizard elements according to the meta data.
		/// </summary>
		/// <param name="elements">Meta data that indicates what to instantiate.</param>
		/// <param name="index">The location to insert in the wizard.</param>
		/// <param name="list">An ArrayList of CustomWizardElements.  (We will add the elements we create to this list.)</param>
		/// <param name="activateElements">Whether or not to activate the elements that are being created.</param>
		/// <param name="defaultTitle">Title to use if one is not specified in the meta data.</param>
		/// <returns>The index following the last element created.</returns>
		private int CreateCustomWizardElements(
			ElementMetaData [] elements, 
			int index, 
			ArrayList list,
			bool activateElements,
			string defaultTitle)
		{
			WizardElementProperties element;
			
			try
			{
				// If we don't have any elements, then we already know the index we're going to return.
				// Not crutial to check for this case, but seems a good optimization.
				if (elements.Length > 0)
				{
					// Create the custom elements.
					foreach (ElementMetaData metaData in elements)
					{
						// Create the element.
						element = CreateWizardElement(metaData, activateElements, defaultTitle);

						// Add element.
						this.archiveWizardConfig.ElementPropertyCollection.Insert(index, element);
						// Each insert shifts the following built-in elements down by one, so the
						// index must advance for the next element and for the value returned to
						// the caller.
						index++;

						// Save off the basic info which may have been overridden by the meta data for each element.
						list.Add(new CustomWizardElement(metaData.ID, element));
						
						// Add help topics.
						this._HelpTopics.Add(metaData.HelpTopic);
					}
				}
				
				// Return the next index which would be required if there were additional elements to add.
				// The index should be kept up to date whether or not any elements were actually added.
				return index;
			}
			catch (Exception ex)
			{
				// Trace the exception.
				ErrorTrace.WriteLine(this, ex.Message);

				// Rethrow the exception.
				throw;
			}
		}
		#endregion
		
		#region private WizardElementProperties CreateWizardElement(ElementMetaData element, bool activateElement, string defaultTitle)
		/// <summary>
		/// Creates a WizardElementProperty from the element.
		/// </summary>
		/// <param name="element">Specific information about a custom element.</param>
		/// <param name="activateElement">Whether or not to active the element.</param>
		/// <param name="defaultTitle">A title to use if one is not specified in the element.</param>
		/// <returns>A WizardElementProperty.</returns>
		private WizardElementProperties CreateWizardElement(ElementMetaData element, bool activateElement, string defaultTitle)
		{
			try
			{
				WizardElementProperties wizardElement = new WizardElementProperties();

				if (activateElement)
				{
					wizardElement.ActiveElement = ActiveElementEnum.Active;
				}
				else
				{
					wizardElement.ActiveElement = ActiveElementEnum.Inactive;
				}
			
				wizardElement.AssemblyName = element.Assembly;
				wizardElement.ElementDescription = string.Empty;
				wizardElement.ElementFullClassName = element.Type;
			
				string title = element.Title;
				// Only an exact empty string falls back to the default title. For preprocessing
				// elements that default is itself empty.
				if (title == string.Empty)
				{
					title = defaultTitle;
				}
				wizardElement.ElementTitle = title;
				wizardElement.LinkText = title;
				// Custom elements get no parent link text, unlike the built-in pages.
				wizardElement.ParentLinkText = string.Empty;
				wizardElement.SubLevelElement = false;
			
				return wizardElement;
			}
			catch (Exception ex)
			{
				// Trace the exception.
				ErrorTrace.WriteLine(this, ex.Message);

				// Rethrow the exception.
				throw;
			}
		}
		#endregion
		
		#region private void ActivateElements(string [] elementIDs, ArrayList elements)
		/// <summary>
		/// Given a list of numbers, this method will find and activate matching custom wizard elements.
		/// </summary>
		/// <param name="elementIDs">A list of element IDs specifying those elements that should be activated.</param>
		/// <param name="elements">A list of CustomWizardElements in which to find matches.</param>
		private void ActivateElements(string [] elementIDs, ArrayList elements)
		{
			// A null ID list activates nothing. IDs with no matching element are ignored, and only
			// the first element with a given ID is activated.
			if (elementIDs != null)
			{
				foreach (string id in elementIDs)
				{
					foreach (CustomWizardElement element in elements)
					{
						// Find and activate the element.
						if (element.ID == id)
						{
							element.ActivateElement();
							break;
						}
					}
				}
			}
		}
		#endregion
		
		#region private void RegisterForPageEvents()
		/// <summary>
		/// Registers for events that are generated by the various pages (in particular the
		/// Review Page and the Move Page).
		/// </summary>
		private void RegisterForPageEvents()
		{
			// ElementObject is used after InitializeElements, so these casts depend on the
			// ElementFullClassName values set in InitializeComponent.
			ReviewPageUIElement reviewElement = (ReviewPageUIElement)this.ReviewPageUIElement.ElementObject();
			reviewElement.DisableNext += new System.EventHandler(wizardPage_DisableNext);
			reviewElement.EnableNext += new System.EventHandler(wizardPage_EnableNext);
			reviewElement.DisableBack += new System.EventHandler(wizardPage_DisableBack);
			reviewElement.EnableBack += new System.EventHandler(wizardPage_EnableBack);
			reviewElement.ChangeNextButtonText += new ChangeTextEventHandler(wizardPage_ChangeNextButtonText);
			
			// See if any of the custom elements are interested in getting this event as well.
			IClickNext clickNextElement;
			// Only preprocessing elements are checked for IClickNext; warning and criteria
			// elements never get this handler.
			foreach (CustomWizardElement element in this._preprocessingElements)
			{
				clickNextElement = element.Element as IClickNext;
				if (clickNextElement != null)
				{
					clickNextElement.ClickNext += new System.EventHandler(wizardPage_ClickNext);
				}
			}
			
			// Register for move page events.
			MovePageUIElement movePageElement = (MovePageUIElement)this.MovePageUIElement.ElementObject();
			movePageElement.DisableNavBarButtons += new System.EventHandler(wizardPage_DisableNavBarButtons);
			// The move page can disable all navigation while it works and then advance the wizard
			// itself through wizardPage_ClickNext.
			movePageElement.ClickNext += new System.EventHandler(wizardPage_ClickNext);
			
			// Register for finish page events.
			FinishPageUIElement finishPageElement = (FinishPageUIElement)this.FinishPageUIElement.ElementObject();
			// Only the finish page's DisableBack is wired, so Back cannot be re-enabled from that
			// page.
			finishPageElement.DisableBack += new System.EventHandler(wizardPage_DisableBack);
		}
		#endregion
		
		
		#region private void SetDefaultButton()
		/// <summary>
		/// Move the default button to the next visible active navigational button.
		/// We need different named event because the framework based AcceptButton doesn't
		/// throw an event when changed.
		/// </summary>
		private void SetDefaultButton()
		{
			// Priority is Finish, then Next, then Back. Cancel is never made the default. If all
			// three are disabled, the previous AcceptButton stays in place.
			if (this.archiveWizardConfig.FrameControls.FinishButtonContainer.Enabled)
			{
				// Assigning through the property raises DefaultButtonChanged, because the form's
				// own AcceptButton gives no change notification.
				this.AcceptButton = this.archiveWizardConfig.FrameControls.FinishButton;
			}
			else if (this.archiveWizardConfig.FrameControls.NextButtonContainer.Enabled)
			{
				this.AcceptButton = this.archiveWizardConfig.FrameControls.NextButton;
			}
			else if (this.archiveWizardConfig.FrameControls.BackButtonContainer.Enabled)
			{
				this.AcceptButton = this.archiveWizardConfig.FrameControls.BackButton;
			}
		}
		#endregion
	}
	#endregion
	
	#region CustomWizardElement class declaration
	/// <summary>
	/// This is a class that keeps track of some basic information we want to track on each
	/// wizard element.
	/// </summary>
	internal class CustomWizardElement
	{
		/// <summary>
		/// To store the id.
		/// </summary>
		private string _id = string.Empty;
		
		/// <summary>
		/// To store the element.
		/// </summary>
		private WizardElementProperties _element = null;
		
		/// <summary>
		/// Constructs the custom element.
		/// </summary>
		/// <param name="id"></param>
		/// <param name="element"></param>
		public CustomWizardElement(string id, WizardElementProperties element)
		{
			this._id = id;
			this._element = element;
		}


		#region public string ID
		/// <summary>
		/// Get the element ID.
		/// </summary>
		public string ID
		{
			get
			{
				return this._id;
			}
		}
		#endregion

		#region public IElement Element
		/// <summary>
		/// Get the User Control that's running in the wizard page element.
		/// </summary>
		public IElement Element
		{
			get
			{
				// The cast assumes the hosted page object implements IElement.
				return (IElement)this._element.ElementObject();
			}
		}
		#endregion
		
		
		#region public void ActivateElement()
		/// <summary>
		/// Activates the custom element represented by this class.
		/// </summary>
		public void ActivateElement()
		{
			this._element.ActiveElement = ActiveElementEnum.Active;
		}
		#endregion

		#region public void DeactivateElement()
		/// <summary>
		/// Deactivates the custom element represented by this class.
		/// </summary>
		public void DeactivateElement()
		{
			this._element.ActiveElement = ActiveElementEnum.Inactive;
		}
		#endregion
	}
	#endregion
}
