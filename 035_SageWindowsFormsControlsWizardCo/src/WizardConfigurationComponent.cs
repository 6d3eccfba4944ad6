using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Sage.Windows.Forms.CommonLayoutControls;
using Sage.Windows.Forms.Controls;
using Sage.Business.CRE;

namespace Sage.Windows.Forms.Controls.WizardComponent 
{
	/// <summary>
	/// Designer component for creating wizard layouts.
	/// </summary>
	[ToolboxItem(true)] 
	public sealed class WizardConfigurationComponent : System.ComponentModel.Component, System.ComponentModel.ISupportInitialize 
	{
        /// <summary>
        /// Event Category for Frame Control events
        /// </summary>
        private const string FRAME_CONTROL_EVENT_CATEGORY = "Frame Control Events";
		
        /// <summary>
        /// Property Category for Wizard Configuration
        /// </summary>
		private const string WIZ_CONFIG_PROP_CATEGORY = "Wizard Configuration Properties";

        /// <summary>
        /// Represent the Application Header Area Control Reference
        /// </summary>
        private WizardNavigationBar _refNavigationBar;

        /// <summary>
        /// Represent the Frame Control Area Control Reference
        /// </summary>
        private WizardCommandButtonsFrame _refFrameControls;

        /// <summary>
        /// Represent the Content Description Area Control Reference
        /// </summary>
        private ContentDescriptionControl _refDescriptionControl;

        /// <summary>
		/// Represent the Wizard host Control Reference
		/// </summary>
		private FrameLayoutControl _wizardHost;
		
        /// <summary>
		/// Represent the Content Host Area Control Reference
		/// </summary>
		private WizardContentHost _refContentHost;

        /// <summary>
        /// Represent the ApplicationHeader Area Control Reference
        /// </summary>
        private ApplicationHeaderControl _refAppHeader;

        /// <summary>
        /// Represent the Lozenges Area Control Reference
        /// </summary>
        private LozengesControl _refLozenges;

        /// <summary>
        /// Represent the Image Area Control Reference
        /// </summary>
        private LayoutImageControl _refLayoutImage;

        /// <summary>
        /// Object reference passed from the container, acts as the client application working space.
        /// </summary>
        private object _objWorkingSetReference;

        /// <summary>
        /// Holds direction to fire on Element Deactivating events
        /// </summary>
        private  ElementDeactivationDirection		_eDirection; 

		/// <summary>
		/// Back button click event
		/// </summary>
		[Category(FRAME_CONTROL_EVENT_CATEGORY)]
		public event FrameControlsCancelEventHandler		BackClicked;
		
		/// <summary>
		/// Next button click event
		/// </summary>
		[Category(FRAME_CONTROL_EVENT_CATEGORY)]
		public event FrameControlsCancelEventHandler		NextClicked;
		
		/// <summary>
		/// Finish button click event
		/// </summary>
		[Category(FRAME_CONTROL_EVENT_CATEGORY)]
		public event FrameControlsCancelEventHandler		FinishClicked;
		
		/// <summary>
		/// Finish Later button click event
		/// </summary>
		[Category(FRAME_CONTROL_EVENT_CATEGORY)]
		public event FrameControlsCancelEventHandler		FinishLaterClicked;
		
		/// <summary>
		/// Cancel button click event
		/// </summary>
		[Category(FRAME_CONTROL_EVENT_CATEGORY)]
		public event FrameControlsCancelEventHandler		CancelClicked;
		
		/// <summary>
		/// Close button click event
		/// </summary>
		[Category(FRAME_CONTROL_EVENT_CATEGORY)]
		public event FrameControlsCancelEventHandler		CloseClicked;
		
		/// <summary>
		/// Help button click event
		/// </summary>
		[Category(FRAME_CONTROL_EVENT_CATEGORY)]
		public event FrameControlsEventHandler				HelpClicked;
		
		/// <summary>
		/// Update frame controls status event
		/// </summary>
		public event FrameControlsUpdateEventHandler		UpdateFrameControlsStatus;
		
		/// <summary>
		/// Activation failed event
		/// </summary>
		public event ElementActivationFailedEventHandler	OnActivationFailed;
		
		/// <summary>
		/// Deactivation failed event
		/// </summary>
		public event ElementDeactivationFailedEventHandler	OnDeactivationFailed;

		/// <summary>
		/// Element activated event
		/// </summary>
		public event ElementActivatedEventHandler	ElementActivated;
		
		/// <summary>
		/// Indicates that the current call to this class is for preview purposes, and no client
		/// wants to bother the state of their system.
		/// </summary>
		private bool					_bPreviewMode				= false;

		/// <summary>
		/// Indicates that the current call to this class wants to delay the control activation
		/// </summary>
		private bool					_bDelayInitialization			= false;

		/// <summary>
		/// Indicates that the current call to this class wants to show wizard one time only 
		/// This is applicable for one time setup wizards
		/// </summary>
		private bool					_bInitializedOnce			= false;
       
        /// <summary>
        /// Indicates that the current call to this class wants to show first page 
        /// wizard one time only 
        /// This is applicable for one time setup wizards
        /// </summary>
        private bool _bAlwaysFirstPage = false;

        /// <summary>
        /// Indicates whether wizard went through all its elements or not
        /// </summary>
        private bool _bWizardComplete = false;
        /// <summary>
        /// Indicates whether wizard went through all its elements or not
        /// </summary>
        [Browsable(false)]
        public bool WizardCompleted
        {
            get { return _bWizardComplete; }
            set { _bWizardComplete = value; }
        }

		/// <summary>
		/// Collection of Elements Property collection
		/// </summary>
		private WizardElementPropertiesCollection	_lstWizardElements			= null;

		/// <summary>
		/// Index of the currently displayed element
		/// </summary>
		private int					_currentElementIndex		= 0;
        
        /// <summary>
        /// Title to disply in Header area of the Wizard Host control
        /// </summary>
        private string _sApplicationTitle = "";

        /// <summary>
        /// Folder path of the wizard's settings store
        /// </summary>
        private string _ConfigurationFilePath = null;

        /// <summary>
        /// Abbreviation of the wizard used in the settings store
        /// </summary>
        private string _wizAbbreviation = null;
	        
        #region Public Properties 

        /// <summary>
        /// Gets or sets WizardHost Object Reference
        /// </summary>
        [Description("Set the FrameLayoutControl object instance")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public FrameLayoutControl WizardHost
        {
            get { return _wizardHost; }
            // Assigning the host immediately wires every layout area into it and registers events;
            // assigning null throws NotSupportedException.
            set { _wizardHost = value; InitializeLayoutAreas(); }
        }

        /// <summary>
        /// Get NavigationBar Object Reference
        /// </summary>
        [Browsable(false)]
        public WizardNavigationBar NavigationBar
        {
            get
            {
                if (_refNavigationBar == null)
                {
                    _refNavigationBar = new WizardNavigationBar();
                }
                return _refNavigationBar;
            }
        }

        /// <summary>
        /// Get Frame Control Object Reference
        /// </summary>
        [Browsable(false)]
        public WizardCommandButtonsFrame FrameControls
        {
            get
            {
                if (_refFrameControls == null)
                {
                    _refFrameControls = new WizardCommandButtonsFrame();
                }
                return _refFrameControls;
            }
        }

        /// <summary>
        /// Get Content Description Control Area Object Reference
        /// </summary>
        [Browsable(false)]
        public ContentDescriptionControl ContentDescription
        {
            get
            {
                if (_refDescriptionControl == null)
                {
                    _refDescriptionControl = new ContentDescriptionControl();
                }
                return _refDescriptionControl;
            }
        }

        /// <summary>
        /// Get Content Host Control Area Object Reference
        /// </summary>
        [Browsable(false)]
        public WizardContentHost ContentHost
        {
            get
            {
                if (_refContentHost == null)
                {
                    _refContentHost = new WizardContentHost();
                }
                return _refContentHost;
            }
        }

        /// <summary>
        /// Get Application Control Area Object Reference
        /// </summary>
        [Browsable(false)]
        public ApplicationHeaderControl ApplicationHeader
        {
            get
            {
                if (_refAppHeader == null)
                {
                    _refAppHeader = new ApplicationHeaderControl();

                    // The lozenges control is created together with the header and attached to it,
                    // so the header always has its lozenges area.
                    if (_refLozenges == null)
                    {
                        _refLozenges = new LozengesControl();
                    }
                    _refAppHeader.LozengesAreaControl = _refLozenges;
                }
                return _refAppHeader;
            }
        }

        /// <summary>
        /// Get Image Control Area Object Reference
        /// </summary>
        [Browsable(false)]
        public LayoutImageControl LayoutImage
        {
            get
            {
                if (_refLayoutImage == null)
                {
                    _refLayoutImage = new LayoutImageControl();
                }
                return _refLayoutImage;
            }
        }

        /// <summary>
        /// If using component in preview mode this property should be set to true,
        /// sets the wizard component in preview mode
        /// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Select True for Preview Mode and False for Normal Mode")]
		[Localizable(true)]
		[Category(WIZ_CONFIG_PROP_CATEGORY)]
		public bool PreviewMode 
		{
			get 
			{
				return _bPreviewMode;
			}
			set 
			{
				_bPreviewMode = value;
			}
		}

        /// <summary>
        /// Set this to true to delay the initialization of the elements, if this flag is set you should
        /// call the InitializeElements() method explicitly.
        /// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[Category(WIZ_CONFIG_PROP_CATEGORY)]
		[Description("Set this flag to true if you want to delay the initialization and activation of elements. Client should call the initialization routine if flag is set to true.")]
		[Localizable(true)]
		public bool DelayInitialization 
		{
			get 
			{
				return _bDelayInitialization;
			}
			set 
			{
				_bDelayInitialization = value;
			}
		}

        /// <summary>
        /// Gets or sets ImageforLayoutImage,an image is displayed that
        /// could be company image or any other image is displayed in Image Control Area
        /// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[Localizable(true)]
		[Category(WIZ_CONFIG_PROP_CATEGORY)]
		public System.Drawing.Image ImageforLayoutImage 
		{
			get 
			{
				return LayoutImage.LayoutImage;
			}
			set 
			{
				LayoutImage.LayoutImage = value;
			}
		}

        /// <summary>
        /// Gets or sets ElementPropertyCollection, Array of of script property holders
        /// to retrieve the information about particular script page.
        /// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Localizable(true)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("This is a collection of WizardElementProperties objects. Click button on the right to open the collection dialog and add the set of the properties you need to configure your wizard")]
		[Category(WIZ_CONFIG_PROP_CATEGORY)]
		public WizardElementPropertiesCollection ElementPropertyCollection 
		{
			get 
			{
				if (_lstWizardElements == null)
				{
                    _lstWizardElements = new WizardElementPropertiesCollection();
				}

                return _lstWizardElements;
			}
			set 
			{
				_lstWizardElements = value;
			}
		}

        /// <summary>
        /// Gets or sets ApplicationTitle
        /// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Application title to display in the Header area of the layout")]
		[Localizable(true)]
		[Category(WIZ_CONFIG_PROP_CATEGORY)]
		public string ApplicationTitle 
		{
			get 
			{
				return _sApplicationTitle;
			}
			set 
			{
				_sApplicationTitle = value;
                // Setting the title creates the header control if it does not exist yet.
                ApplicationHeader.ApplicationTitle = _sApplicationTitle;
			}
		}

        /// <summary>
        /// Gets or sets AlwaysShowFirstPage, applicable for that wizard who wants to load
        /// the application on first page in collection everytime they load
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [Description("Set this property to true if you always want wizard to start with First page in the collection, False if Wizard should lookup the last active page from wizard's settings store")]
        [Localizable(true)]
        [Category(WIZ_CONFIG_PROP_CATEGORY)]
        public bool AlwaysShowFirstPage 
        {
            get
            {
                return this._bAlwaysFirstPage;
            }
            set
            {
                this._bAlwaysFirstPage = value;
            }
        }
		
        /// <summary>
        /// Gets or sets the CurrentElementIndex, mainly to know which element is
        /// currently displayed in launched.
        /// </summary>
		[Browsable(false)]
		public int CurrentElementIndex 
		{
			get 
			{
				return _currentElementIndex;
			}
			set 
			{
                // The navigation bar is only told about the change once it has been created and a
                // host is set; the link index is derived from the element's own
                // NavigationLinkObject.
                if ((WizardHost != null) && (this._refNavigationBar != null))
                {
                    NavigationBar.SetActiveLink(InterpretedLinkIndex(value));
                }
				_currentElementIndex	= value;
			}
		}
		
        /// <summary>
        /// Object reference passed from the container
        /// </summary>
		[Browsable(false)]
		public object WorkingSetAsObjectReference 
		{
			get 
			{
				return _objWorkingSetReference;
			}
			set 
			{
				_objWorkingSetReference = value;
			}
		}        
        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Sets the UI elements Content Title and Content Description text
        /// </summary>
		public void UpdateAreaText(WizardElementProperties wizProp)
		{
            IElement objIElement = wizProp.GetIElementObject();
            if (objIElement is IElementTitle)
            {
                this.ContentDescription.ContentTitle = ((IElementTitle)objIElement).Title;
            }
            else
            {
                this.ContentDescription.ContentTitle = GlobalUtilities.ReplaceCustomTokens(wizProp.ElementTitle);
            }
            this.ContentDescription.ContentDescription = GlobalUtilities.ReplaceCustomTokens(wizProp.GetIElementObject().Description);
		}
		
        /// <summary>
        /// Sets the enable/disable property for the wizard buttons
        /// </summary>
        public void UpdateFrameButtons()
		{ 
			//If the advisor host and the appropriate FrameControl are valid
			if ( WizardHost != null && this._refFrameControls != null) 
			{
				//Back
				FrameControls.BackButtonContainer.Enabled = (CurrentElementIndex != 0);
                // Next is disabled when no enabled display page follows. Finish becomes available
                // on that last page, or once WizardCompleted is set, but never in preview mode.
                bool bDone = IsLastActivePage();
                FrameControls.NextButtonContainer.Enabled = !bDone; 
				FrameControls.FinishButtonContainer.Enabled = (WizardCompleted || bDone) && !PreviewMode;
				
				//If previewing, then you know that it is all right to display a Close button.
				FrameControls.CloseButtonContainer.Visible = PreviewMode;

				//Show the Finish Later button
				FrameControls.FinishLaterButtonContainer.Visible = !PreviewMode && !WizardCompleted;

				//Cancel and FinishLater are related; do not save on buttons when previewing.
				FrameControls.CancelButtonContainer.Visible = !PreviewMode;

				//Fire the UpdateFrameControlsStatus event, if anyone is listening in...
				if (this.UpdateFrameControlsStatus != null) 
				{
					this.UpdateFrameControlsStatus();
				}
			}
		}
		
        /// <summary>
		/// Initializing the elements
		/// </summary>
		public void InitializeElements()
		{ 
			InitializeWizardPage();
			
            // This marks initialization as done so that later calls skip adding controls and
            // rebuilding navigation, but still re-resolve and re-activate the start page.
            if (!_bInitializedOnce) 
			{
				_bInitializedOnce = true;
			}
		}
		
        /// <summary>
        /// ForceElementActivation
        /// </summary>
		public void ForceElementActivation(int nElementIndex)
		{
			// Activation is forced even when the index is already current, because the
			// initializing flag bypasses the same-index shortcut.
			DoActivateElement(nElementIndex, true, true);
			CurrentElementIndex = nElementIndex;
			UpdateFrameButtons();
		}
		
        /// <summary>
        /// IsDirty
        /// </summary>
		public bool IsDirty()
		{
			int count = ElementPropertyCollection.Count;

			for (int i = 0; i < count; i++)
			{
				// Elements marked NotAvailable are ignored, even if their content changed.
				if (ElementPropertyCollection[i].ActiveElement != GlobalEnums.ActiveElementEnum.NotAvailable && 
					ElementPropertyCollection[i].GetIElementObject().IsDirty)
				{
					return true;
				}
			}
			return false;
		}
		
        /// <summary>
        /// Sets the configuration folder path
        /// </summary>
		public void SetConfigurationFolderPath(string sConfigFolder)
		{
            this._ConfigurationFilePath = sConfigFolder;
		}

        /// <summary>
        /// Set Abbreviation of Wizard for refreshing frame
        /// at time of reconfiguration.
        /// </summary>
        public void SetWizardAbbreviation(string sAbbr)
        {
            this._wizAbbreviation = sAbbr;
        }

		/// <summary>
		/// CanClose
		/// </summary>
		public bool CanClose()
		{
			// The first visible button in the order Cancel, Finish Later, Close, Finish is clicked
			// programmatically, so the same veto rules apply as for a user click. If none is
			// visible, closing is allowed.
			System.ComponentModel.CancelEventArgs e = new System.ComponentModel.CancelEventArgs();

            // _refFrameControls exists only when the FrameControls property has been read, as
            // InitializeLayoutAreas does when the host shows the frame control area; without it,
            // closing is allowed.
            if (this._refFrameControls == null)
            {
                return true;
            }
            if (this._refFrameControls.CancelButtonContainer.Visible)
            {
                _refFrameControls.SimulateClickCancel(e);
            }
            else if (_refFrameControls.FinishLaterButtonContainer.Visible)
            {
                _refFrameControls.SimulateClickFinishLater(e);
            }
            else if (_refFrameControls.CloseButtonContainer.Visible)
            {
                _refFrameControls.SimulateClickClose(e);
            }
            else if (_refFrameControls.FinishButtonContainer.Visible)
            {
                _refFrameControls.SimulateClickFinish(e);
            }
            return (!e.Cancel);
		}

		/// <summary>
		/// Called when the ContentForm has been closed.
		/// </summary>
        public void OnContentWindowClose()
		{
		}

		/// <summary>
		/// ProcessFinalDeactivations() checks the validation state of all elements
		/// </summary>
		public bool ProcessFinalDeactivations()
		{
			int count = ElementPropertyCollection.Count;

			for (int i = 0; i < count; i++)
			{
				// Only enabled elements are checked. The first one that fails FinalDeactivate is
				// brought to the front so its errors are visible, and the remaining elements are
				// not checked.
				if (ElementPropertyCollection[i].ActiveElement == GlobalEnums.ActiveElementEnum.Enable && 
					!ElementPropertyCollection[i].GetIElementObject().FinalDeactivate())
				{
					// We found an element that was not validated, let's go activate it 
					// and show validation errors
					ForceElementActivation(i);
					return false;
				}
			}
			return true;
		}
		
		
		#endregion Public Methods

		#region Private Methods

		/// <summary>
		/// InitializeLayoutAreas 
		/// </summary>
		private void InitializeLayoutAreas()
		{
			//If the WizardForm is not valid
			if (WizardHost == null ) 
			{
				throw new System.NotSupportedException();
			}

			//Case Navigation Bar Area and Image are to be displayed
			if (WizardHost.ShowNavigationImageArea) 
			{
                // The navigation bar and image are created only when the host shows that area, so
                // _refNavigationBar stays null otherwise and navigation updates are skipped.
                WizardHost.NavigationBarControl = (UserControl) NavigationBar;
				WizardHost.ImageAreaControl = (Control)LayoutImage;
			}

			//Case Frame Control Area is to be displayed
			if (WizardHost.ShowFrameControlArea)
			{
                WizardHost.FrameControlAreaControl = FrameControls;
			}

			//Standard non-optional areas of the Advisor start here ...
            WizardHost.ContentDescriptionAreaControl = ContentDescription;
			WizardHost.ContentAreaControl = ContentHost; 
            
            WizardHost.HeaderAreaControl = ApplicationHeader;

			//Modify the visibility of the content window.
			WizardHost.ContentAreaControl.Enabled	= !_bPreviewMode;
			
			//Register all the events
			RegisterEvents();
		}
		
		/// <summary>
		/// Perform all necessary initialization that is associated with
		/// the display element.  This includes adding the element controls to the
		/// content host and initializing all elements.
		/// </summary>
		private void UpdateUIElements()
		{
			// Controls are added and OneTimeInitialization runs only before the first
			// InitializeElements call completes, so re-initializing does not duplicate pages.
			if (_bInitializedOnce) 
				return;
            
            // remove previously added controls.
            int count = ContentHost.Controls.Count;
			// Removing by index while counting up over a fixed count skips the control that shifts
			// into the removed slot and can run past the end of the collection.
			for (int i=0;i<count;i++)
            {
                // remove User Control objects
                if ((ContentHost.Controls[i] is UserControl))
                {
                    ContentHost.Controls.RemoveAt(i);
                }
            }
            //add new Controls
			count = ElementPropertyCollection.Count;
			for (int i = 0; i < count; i++)
			{
				if (ElementPropertyCollection[i].ActiveElement != GlobalEnums.ActiveElementEnum.NotAvailable)
				{
                    // ElementObject is given the working set before the parameterless overload is
                    // used, so the instance is expected to have been created with that reference.
                    if (ElementPropertyCollection[i].ElementObject(WorkingSetAsObjectReference) is UserControl)
                    {
                        this.ContentHost.AddControls((UserControl)ElementPropertyCollection[i].ElementObject(), PreviewMode);
                    }
					// Initialize the skelebones at this point before we activate the wizard.
					ElementPropertyCollection[i].GetIElementObject().OneTimeInitialization();
				}
			}
		}

        /// <summary>
        /// Create the NavigationLinksCollection from the array of ElementPropertyObjects
        /// </summary>
		private NavigationLinkCollection GenerateNavigationCollection()
		{
			NavigationLinkCollection navLinks = new NavigationLinkCollection();

			try 
			{
				int count = ElementPropertyCollection.Count;
				
                WizardElementProperties elementProperties;
				
                for (int i = 0; i < count; i++)
				{
					elementProperties = ElementPropertyCollection[i];
                    
                    // Only elements that are available and marked as display elements get a
                    // navigation link; the link text comes from the element's ToString.
                    if (elementProperties.ActiveElement != GlobalEnums.ActiveElementEnum.NotAvailable && 
						elementProperties.GetIElementObject(WorkingSetAsObjectReference).IsDisplayElement)
					{
						elementProperties.NavigationLinkObject.NavigationItemName = elementProperties.ElementObject(WorkingSetAsObjectReference).ToString();
						navLinks.Add(elementProperties.NavigationLinkObject);
					}
				}
			}
			catch (Exception err) 
			{
				// Errors are reported to the user, and whatever links were added before the
				// failure are still returned.
				MessageBox.Show("GenerateNavigationCollection() failed : " + err.Message);
			}
			return navLinks;
		}

        /// <summary>
        /// Intialize the navigation bar specified
        /// </summary>
		private void InitializeNavigationBar()
		{
            // The navigation tree is built only once, and only if the navigation bar was created
            // by InitializeLayoutAreas.
            if (WizardHost != null && this._refNavigationBar != null && !_bInitializedOnce)
			{
				_refNavigationBar.NavigationLinks = GenerateNavigationCollection();
				_refNavigationBar.CreateNavigationTree();
			}
		}

        /// <summary>
        /// Activates the WizardPageElement specified by elementindex
        /// Since we can recycle element instances on a layout, typically the element to be
        /// activated would be the same one as currently being displayed. 
        /// We identify if that is the case and only call Activate on that element.
        /// </summary>
		private bool DoActivateElement(int elementindex, bool bIsDisplay, bool bWizardInitializing)
		{
            //return immediately if we are already set to that index and not in the middle of initialzation
            if ( !bWizardInitializing && CurrentElementIndex == elementindex)
			{
				return true;
			}

			// An out-of-range index counts as success, so callers update CurrentElementIndex and
			// the buttons without anything being activated.
			if ((elementindex < 0) || (elementindex >= ElementPropertyCollection.Count))
			{
				return true;
			}

			bool			retCode	= true;
            Control disposeControl;
			
            //Case a different element is requested, deactivate the currently displayed one
            //and hide its control
            if (CurrentElementIndex != elementindex)
			{
				//Set the current element deactivation direction
				_eDirection = (elementindex > CurrentElementIndex ? ElementDeactivationDirection.ToNext : ElementDeactivationDirection.ToPrevious);
                
				// The host raises ControlDeactivating for the current page; a false result means
				// the page vetoed leaving, and the current page stays shown.
				bool retValue = ContentHost.ControlDeactivate(out disposeControl);

                if (retValue == false)
                {
                    return false;
                }
                if (disposeControl != null)
                {
                    disposeControl.Dock = DockStyle.None;
                    disposeControl.Visible = false;                    
                }
			}

            IElement temp = this.ElementPropertyCollection[elementindex].GetIElementObject(WorkingSetAsObjectReference);

			// OneTimePreActivate runs only until one activation succeeds, because WasActivatedOnce
			// is set only on success. A failed pre-activation returns without raising
			// OnActivationFailed.
			if (!temp.WasActivatedOnce)
			{
				retCode = temp.OneTimePreActivate();
			}

			if (retCode)
			{
                //Otherwise, if the element is valid
                retCode = temp.Activate();
                // ElementActivated is raised after Activate whether or not Activate succeeded.
                if (this.ElementActivated != null)
                {
                    this.ElementActivated(elementindex);
                }
			}
			else
			{
                return retCode;
			}

			//Case activation of the WizardPageElement succeeded
            if (retCode)
            {
                temp.WasActivatedOnce = true;
                if (bIsDisplay)
                {
                    UpdateAreaText(ElementPropertyCollection[elementindex]);
                }
            }
            else
            {
                if (this.OnActivationFailed != null)
                    this.OnActivationFailed(elementindex);
            }

			return retCode;
		}

		/// <summary>
		/// InitializeWizardPage
		/// </summary>
		private void InitializeWizardPage()
		{ 
            
            //Initialize the Wizard and its components
			UpdateUIElements();

            //Initialize navigation bar
            InitializeNavigationBar();
            
			// The start page must be resolved after the navigation links exist, because setting
			// CurrentElementIndex also moves the active link in the navigation bar.
			RetrieveLastActiveElementIndexFromConfigurationStorage();

			//Activate CurrentElementIndex if it valid
			if ( CurrentElementIndex >= 0 ) 
			{
				DoActivateElement(CurrentElementIndex, true, true);
			}
			
			//Update the wizard host's frame controls
			UpdateFrameButtons();
		}

        void RetrieveLastActiveElementIndexFromConfigurationStorage()
        {
            // Preview mode, AlwaysShowFirstPage, or a missing or blank store path or abbreviation
            // all mean nothing is read, and the wizard starts at the first page.
            if ((PreviewMode) ||
                (AlwaysShowFirstPage) ||
                _ConfigurationFilePath == null || _ConfigurationFilePath.Trim().Length <= 0 ||
                _wizAbbreviation == null || _wizAbbreviation.Trim().Length <= 0
                )
            {
                CurrentElementIndex = 0;
                return;
            }

            if (_wizConfigStorage == null)
            {
                _wizConfigStorage = new WizardConfigurationStorage(_wizAbbreviation, _ConfigurationFilePath);
            }

            string sStoredFullClassName = _wizConfigStorage.GetLastActiveElementID();

            int count = ElementPropertyCollection.Count;
            for (int i = 0; i < count; i++)
            {
                WizardElementProperties elementProperties = ElementPropertyCollection[i];
                // A stored page is used only if it is still enabled. Otherwise the wizard falls
                // back to page 0, and the same happens when no entry matches.
                if (elementProperties.ElementFullClassName == sStoredFullClassName &&
                    elementProperties.ActiveElement == GlobalEnums.ActiveElementEnum.Enable)
                {
                    CurrentElementIndex = i;
                    return;
                }
            }        
            CurrentElementIndex = 0;
        }

        WizardConfigurationStorage _wizConfigStorage = null;

        void SetCurrentElementIndexInconfigurationStorage()
        {
            // The save uses the same conditions as the read, so a wizard that never restores its
            // position never records one either.
            if ((PreviewMode) ||
                (AlwaysShowFirstPage) ||
                _ConfigurationFilePath == null || _ConfigurationFilePath.Trim().Length <= 0 ||
                _wizAbbreviation == null || _wizAbbreviation.Trim().Length <= 0
                )
                return;

            if (_wizConfigStorage == null)
            {
                _wizConfigStorage = new WizardConfigurationStorage(_wizAbbreviation, _ConfigurationFilePath);
            }
            
            // CurrentElementIndex is assumed to be within the collection here; an empty collection
            // would make this indexer access fail.
            WizardElementProperties currentElement = ElementPropertyCollection[CurrentElementIndex];
               
            _wizConfigStorage.SetLastActiveElementID(currentElement.ElementFullClassName);
        }

        /// <summary>
        /// Register all events with the control objects
        /// </summary>
        private void RegisterEvents()
        {
            // This handler is attached on every call, so assigning WizardHost more than once adds
            // it again, and UnRegisterEvents never removes it.
            this.ContentHost.ControlDeactivating += new ControlDeactivatingEventHandler(OnElementDeactivating);

            if (this._refContentHost != null)
            {
                RegisterContentHostEvents();
            }

            if (this._refFrameControls != null)
            {
                RegisterFrameControlEvents();
            }

            if (this._refNavigationBar != null)
            {
                RegisterNavigationBarEvents();
            }
        }

        /// <summary>
        /// Register events with content host
        /// </summary>
        private void RegisterContentHostEvents()
        {
            this._refContentHost.HelpRequestedEvent += new System.Windows.Forms.HelpEventHandler(this.OnHelpRequested);
        }

        /// <summary>
        /// Register events with frame controls
        /// </summary>
        private void RegisterFrameControlEvents()
        {
            this._refFrameControls.BackButtonClickEvent += new WizardCommandButtonsEventHandler(this.OnBack);
            this._refFrameControls.NextButtonClickEvent += new WizardCommandButtonsEventHandler(this.OnNext);
            this._refFrameControls.FinishButtonClickEvent += new WizardCommandButtonsCancelEventHandler(this.OnFinish);
            this._refFrameControls.FinishLaterButtonClickEvent += new WizardCommandButtonsCancelEventHandler(this.OnFinishLater);
            this._refFrameControls.CloseButtonClickEvent += new WizardCommandButtonsCancelEventHandler(this.OnClose);
            this._refFrameControls.CancelButtonClickEvent += new WizardCommandButtonsCancelEventHandler(this.OnCancel);
            this._refFrameControls.HelpButtonClickEvent += new WizardCommandButtonsEventHandler(this.OnHelp);
            this._refFrameControls.HelpRequestedEvent += new System.Windows.Forms.HelpEventHandler(this.OnHelpRequested);
        }

        /// <summary>
        /// Register events with navigation bar
        /// </summary>
        private void RegisterNavigationBarEvents()
        {
            this._refNavigationBar.LinkClicked += new WizardNavigationBarEventHandler(this.NavigationLinkClicked);
        }

        /// <summary>
        /// UnRegister all the events
        /// </summary>
        private void UnRegisterEvents()
        {
 
            if (this._refContentHost != null)
            {
                UnRegisterContentHostEvents();
            }

            if (this._refFrameControls != null)
            {
                UnRegisterFrameControlEvents();
            }

            if (this._refNavigationBar != null)
            {
                UnRegisterNavigationBarEvents();
            }
        }

        /// <summary>
        /// UnRegister events on Content Host
        /// </summary>
        private void UnRegisterContentHostEvents()
        {
            this._refContentHost.HelpRequestedEvent -= new System.Windows.Forms.HelpEventHandler(this.OnHelpRequested);
        }

        /// <summary>
        /// UnRegister events on Frame Controls
        /// </summary>
        private void UnRegisterFrameControlEvents()
        {
            this._refFrameControls.BackButtonClickEvent -= new WizardCommandButtonsEventHandler(this.OnBack);
            this._refFrameControls.NextButtonClickEvent -= new WizardCommandButtonsEventHandler(this.OnNext);
            this._refFrameControls.FinishButtonClickEvent -= new WizardCommandButtonsCancelEventHandler(this.OnFinish);
            this._refFrameControls.FinishLaterButtonClickEvent -= new WizardCommandButtonsCancelEventHandler(this.OnFinishLater);
            this._refFrameControls.CloseButtonClickEvent -= new WizardCommandButtonsCancelEventHandler(this.OnClose);
            this._refFrameControls.CancelButtonClickEvent -= new WizardCommandButtonsCancelEventHandler(this.OnCancel);
            this._refFrameControls.HelpButtonClickEvent -= new WizardCommandButtonsEventHandler(this.OnHelp);
        }

        /// <summary>
        /// UnRegister Events on Navigation Bar Control
        /// </summary>
        private void UnRegisterNavigationBarEvents()
        {
            this._refNavigationBar.LinkClicked -= new WizardNavigationBarEventHandler(this.NavigationLinkClicked);
        }

        bool IsLastActivePage()
        {
            int count = ElementPropertyCollection.Count;

            for (int i = CurrentElementIndex + 1; i < count; i++)
            {
                // Only pages after the current one are checked; disabled pages and non-display
                // pages do not count as a next page.
                if (ElementPropertyCollection[i].ActiveElement == GlobalEnums.ActiveElementEnum.Enable && ElementPropertyCollection[i].GetIElementObject().IsDisplayElement)
                {
                    return false;
                }
            }
            return true;
        }

		#endregion Private Methods
		
		#region Event Handling

        #region Frame Control Event Handler Methods

        /// <summary>
        /// Fired when the content host indicates a "OnElementDeactivating"
        /// </summary>
        private void OnElementDeactivating(object sender, CancelEventArgs e)
        {
            IElement control = sender as IElement;

            if (control != null)
            {
                // The page decides whether it may be left, based on the direction set by the
                // caller before ControlDeactivate.
                bool retValue = control.Deactivate(_eDirection);
                if (retValue == false)
                {
                    if (this.OnDeactivationFailed != null)
                        this.OnDeactivationFailed(CurrentElementIndex);
                    // Cancelling here makes ControlDeactivate return false, which keeps the wizard
                    // on the current page.
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Fired when the WizardButtonframe indicates a BackCicked event occurs.
        /// This method is designed to move to previous active enabled page in the collection
        /// and initialize it
        /// </summary>
        private void OnBack(object sender, System.EventArgs e)
        {
            CancelEventArgs cancelEventArgs;

            //Fire the BackClicked event if there are listeners.
            if (BackClicked != null) 
            {
                cancelEventArgs = new CancelEventArgs();
                
                BackClicked(sender,cancelEventArgs);

                //If the BackClicked event was cancelled from a subscriber, 
                //return.
                if (cancelEventArgs.Cancel) 
				{
					return;
				}
			}
			
			int nIndex;
			
			bool result = true;
			
			// Scans backwards for the nearest enabled page that is also a display page; enabled
			// non-display pages are skipped without being activated. If none is found, nIndex ends
			// at -1 and result stays true.
			for (nIndex = CurrentElementIndex - 1; nIndex >= 0; nIndex -- ) 
			{
                if (ElementPropertyCollection[nIndex].ActiveElement == GlobalEnums.ActiveElementEnum.Enable)
                {
                    bool bIsDisplay = ElementPropertyCollection[nIndex].GetIElementObject(WorkingSetAsObjectReference).IsDisplayElement;
                    if (bIsDisplay)
                    {
                        result = DoActivateElement(nIndex, bIsDisplay, false);
                        break;
                    }
                }
			}

			//Activate the new element
			if (result && nIndex >= 0)
			{   
				// When the scan found nothing, nIndex is -1 and the current page is kept.
				if (nIndex > 0) 
				{
					CurrentElementIndex = nIndex;
				}
				else 
				{
					CurrentElementIndex = 0;
				}

				UpdateFrameButtons();
			}
		}

        /// <summary>
        /// Fired when the WizardButtonframe indicates a NextClicked event occurs
        /// Goes to the Next enabled active page and initialize it
        /// </summary>
        private void OnNext(object sender, System.EventArgs e)
        {
            CancelEventArgs cancelEventArgs;

            //Fire the NextClicked event if there are listeners.
            if (NextClicked != null) 
            {
                cancelEventArgs = new CancelEventArgs();

                NextClicked(sender,cancelEventArgs);

                //If the NextClicked event was cancelled from a subscriber, 
                //return.
                if (cancelEventArgs.Cancel) 
				{
					return;
				}
			}
			
			//Local variables are used to control state transitions
			//when they are successful
			int count = ElementPropertyCollection.Count;
			
			int nIndex;
			
			bool bIsDisplay;
			
			bool result = true;
			
			// Going forward, every enabled page is activated, display or not, until the first
			// display page stops the loop. Non-display pages therefore run their Activate logic as
			// a pass-through step. A failed activation does not stop the loop; only the result of
			// the last attempt is kept.
			for (nIndex = CurrentElementIndex + 1; nIndex < count; nIndex ++) 
			{
                if (ElementPropertyCollection[nIndex].ActiveElement == GlobalEnums.ActiveElementEnum.Enable)
                {
                    bIsDisplay = ElementPropertyCollection[nIndex].GetIElementObject(WorkingSetAsObjectReference).IsDisplayElement;
                    result = DoActivateElement(nIndex, bIsDisplay, false);
                    if (bIsDisplay)
                    {
                        break;
                    }
                }
			}
			
			//Activate the new element
			if (result && nIndex < count)
			{
				// When no display page follows, nIndex equals Count and the current page is kept.
				if (nIndex < ElementPropertyCollection.Count) 
				{
					CurrentElementIndex = nIndex;
				}
				else 
				{
					CurrentElementIndex = ElementPropertyCollection.Count - 1;
				}

				UpdateFrameButtons();
			}
		}
	
        /// <summary>
        /// Fired when the WizardButtonframe indicates a FinishClicked event occurs
        /// </summary>
        private void OnFinish(object sender, CancelEventArgs e)
        {
            _eDirection = ElementDeactivationDirection.OnFinish;
            
            Control disposeControl;

            
            // Finish deactivates the current page before subscribers are told. A page that refuses
            // to deactivate cancels the Finish, and FinishClicked is then never raised.
            bool retValue = ContentHost.ControlDeactivate(out disposeControl);

            if (retValue)
            {
                //Fire the FinishClicked event if there are listeners.
                {
                    if (FinishClicked != null)
                    {
                        //Although I don't use the returned status in any way,
                        //This fires in case anyone is listening in:
                        FinishClicked(sender, e);
                    }
                }

                //Case FinishClicked event not cancelled
                if (!e.Cancel && disposeControl != null)
                {
                    SetCurrentElementIndexInconfigurationStorage();
                    disposeControl.Visible = false;
                }
            }
            else
            {
                e.Cancel = true;
            }
        }
    
        /// <summary>
        ///  Fired when the WizardButtonframe indicates a FinishLaterClicked event occurs.
        ///  This method gets the current element and asks it to deactivate, if we successfuly deactivate,
        ///  then a reference to its display Control is returned. If any element or the container wants to cancel 
        ///  close functionality then this event should also be cancellable unless a check has been performed 
        ///  in the elements deactivate method
        /// </summary>
        private void OnFinishLater(object sender, CancelEventArgs e)
        {
            _eDirection = ElementDeactivationDirection.OnFinish;

            Control disposeControl;

            bool retValue = ContentHost.ControlDeactivate(out disposeControl);

            if (retValue)
            {
                if (FinishLaterClicked != null)
                {
                    FinishLaterClicked(sender, e);
                }

                if (!e.Cancel && disposeControl != null)
                {
                    SetCurrentElementIndexInconfigurationStorage();
                    disposeControl.Visible = false;
                }
            }
            else
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Fired when the WizardButtonframe indicates a CancelClicked event occurs
        /// </summary>
        private void OnCancel(object sender, CancelEventArgs e)
        {
            // Cancel is the reverse of Finish: subscribers are asked first, and the page is
            // deactivated only if they did not cancel. A page that refuses to deactivate leaves
            // e.Cancel unchanged, so the close still goes ahead.
            _eDirection = ElementDeactivationDirection.OnFinish;

            if (this.CancelClicked != null)
            {
                CancelClicked(sender,e);
            }
            Control disposeControl;
            if (!e.Cancel)
            {
                bool retValue = ContentHost.ControlDeactivate(out disposeControl);
                if (retValue && disposeControl!=null)
                {
                    SetCurrentElementIndexInconfigurationStorage();
                    disposeControl.Visible = false;
                }                
            }
        }

        /// <summary>
        /// Fired when the WizardButtonframe indicates a Close event occurs
        /// </summary>
        private void OnClose(object sender, CancelEventArgs e)
        {
            _eDirection = ElementDeactivationDirection.OnFinish;
            
            Control disposeControl;

            // Unlike Finish, a refused deactivation here does not set e.Cancel, so Close is not
            // vetoed by the page.
            bool retValue = ContentHost.ControlDeactivate(out disposeControl);
            
            if (retValue)
            {
                if (this.CloseClicked != null)
                {
                    CloseClicked(sender,e); 
                }
                
                if (!e.Cancel && disposeControl != null)
                {
                    SetCurrentElementIndexInconfigurationStorage();
                    disposeControl.Visible = false;
                }
            }
        }
		
        /// <summary>
        /// Fired when the WizardButtonframe indicates a Help event occurs
        /// </summary>
        private void OnHelp(object sender, System.EventArgs e)
        {
            //Fire the HelpClicked event if there are listeners.
            if (HelpClicked != null) 
			{
                HelpClicked(sender,e);
			}
		}
	
		#endregion Frame Control Event Handler Methods
		
		#region Content Host Events

        /// <summary>
        /// Fired when the WizardButtonframe indicates a HelpRequested event occurs
        /// </summary>
        private void OnHelpRequested(object sender, System.Windows.Forms.HelpEventArgs e)
        {
            //Fire the HelpClicked event if there are listeners.
            if (HelpClicked != null) 
			{
                HelpClicked(sender, e);
			}
		}

		#endregion Content Host Events
	
		#region NavBar Specific Events
	
		private void NavigationLinkClicked(int NavLinkIndex)
        {
            // Focus is moved to the button frame, when it exists, before switching pages, so that
            // the page being left loses focus first.
            if (this._refFrameControls != null)
            {
                this._refFrameControls.Focus();
                this._refFrameControls.Select();
            }

            if (NavLinkIndex >= 0)
            {
                // The link index differs from the element index whenever elements are skipped in
                // the navigation bar.
                int elementindex = InterpretedWizardElementIndex(NavLinkIndex);

                if (DoActivateElement(elementindex, true, false))
                {
                    CurrentElementIndex = elementindex;
                    UpdateFrameButtons();
                }
            }
		}
        
        /// <summary>
        /// Convert the navigationlinkcollection index to the correct WizardElementProperty index
        /// This can become necessary if a WizardPageElement is marked as not available.  
        /// The navigation buttons will always advance to the nexst available one.
        /// </summary>
        private int InterpretedWizardElementIndex(int navElementIndex)
        {
            NavigationLink navLink = this._refNavigationBar.NavigationLinks[navElementIndex];

            int count = ElementPropertyCollection.Count;
            // Linear search for the element that owns the navigation link
            for (int index = 0; index < count; index++)
            {
                WizardElementProperties elementProperties = ElementPropertyCollection[index];
                if (elementProperties.NavigationLinkObject == navLink)
                {
                    return index;
                }
            }
            // If no element owns the link, the first element is chosen.
            return 0;
        }

        /// <summary>
        /// Convert the wizardElementProperty index to the corresponding navigationlinkcollection index
        /// When moving through the page elements, we will use this index to tell the navbar which link to 
        /// show as active on the navbar.
        /// </summary>
        private int InterpretedLinkIndex(int elementIndex)
        {
            NavigationLink link = ElementPropertyCollection[elementIndex].NavigationLinkObject;
            
            // The result is -1 when the element has no link in the bar, for example a non-display
            // element.
            int count = _refNavigationBar.NavigationLinks.IndexOf(link);

            return count;
        }
        
        #endregion NavBar Specific Events

        #endregion Event Handling


        #region Component Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {

            if (disposing)
            {
                UnRegisterEvents();

                if (WizardHost != null)
                {
                    this.ApplicationHeader.Dispose();
                    this.ContentHost.Dispose();
                    this.ContentDescription.Dispose();

                    if (this._refNavigationBar != null)
                    {
                        // The image control is disposed together with the navigation bar because
                        // both are created only when the navigation and image area is shown.
                        this._refLayoutImage.Dispose();
                        this._refNavigationBar.Dispose();
                    }

                    if (this._refFrameControls != null)
                    {
                        this._refFrameControls.Dispose();
                    }

                    WizardHost.Dispose();

                }
                if (components != null)
                {
                    components.Dispose();
                }

            }
            base.Dispose(disposing);
        }
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Creates the component and adds it to the given container.
        /// </summary>
        public WizardConfigurationComponent(IContainer container)
        {
            ///
            /// Required for Windows.Forms Class Composition Designer support
            ///
            container.Add(this);
            InitializeComponent();

        }

        /// <summary>
        /// Creates the component.
        /// </summary>
        public WizardConfigurationComponent()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        #region ISupportInitialize Members

        public void BeginInit()
        {
    
        }

        public void EndInit()
        {
            // Elements are initialized automatically once designer-generated property assignment
            // ends, unless the component is in the designer or the client has chosen to call
            // InitializeElements itself.
            if ( !DesignMode && !DelayInitialization) 
			{
                //Initialize the Wizard UI and its components
                this.InitializeElements();
            }
        }

        #endregion

        #endregion Component Designer generated code
    }
}
