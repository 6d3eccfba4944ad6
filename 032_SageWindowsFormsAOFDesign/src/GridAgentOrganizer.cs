/*
 * Component that, when initialization ends at runtime, seeds a shared WorkingSet and then
 * activates a pipeline of agents against it. It adds the grid object, an optional
 * SettingsCoordinator, and the control and required column collections under configurable key
 * names. Each value is added only when its key name is non-empty and the working set lacks that
 * key, so values stored earlier are kept. EndInit does nothing in design mode or without a working
 * set. With DelayActivation set, the agents wait for an explicit Activate call. Dispose disposes
 * the pipeline agents that implement IDisposable.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Specialized;
using Sage.AOF;


namespace Sage.Windows.Forms.AOF.Design
{
	[Designer(typeof(GridAgentOrganizerDesigner))] 
	[ToolboxItem(true)]
	public class GridAgentOrganizer : System.ComponentModel.Component, System.ComponentModel.ISupportInitialize
	{
		/// <summary>
		/// Activate and Dispose both cast each element to IAgent, so any other item type throws
		/// InvalidCastException.
		/// </summary>
		private ArrayList _activatedAgentsList = new ArrayList();
		private WorkingSet _workingSet = null;
		
		private Object _grid = null;
		private string _gridName = "Grid";
		private string _settingsCoordinatorName = "SettingsCoordinator";
		/// <summary>
		/// An empty bucket name leaves out the settings coordinator entirely.
		/// </summary>
		private string _bucketName = "";
		private StringCollection _controlColumns = new StringCollection();
		private StringCollection _requiredColumns = new StringCollection();	
		/// <summary>
		/// These key names can be cleared to an empty string to skip adding the matching value in
		/// EndInit.
		/// </summary>
		private string _controlColumnsName = "ControlColumns";
		private string _requiredColumnsName = "RequiredColumns";	
		private bool _delayActivation = false;
		
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Registers the component with the container, so it is disposed along with its owner.
		/// </summary>
		public GridAgentOrganizer(IContainer container)
		{
			///
			/// Required for Windows.Forms Class support
			///
			container.Add(this);
			InitializeComponent();
		}

		public GridAgentOrganizer()
		{
			///
			/// Required for Windows.Forms Class support
			///
			InitializeComponent();
		}

		/// <summary>
		/// Content serialization makes the designer write the items into the existing collection
		/// rather than assign a new instance.
		/// </summary>
		[Localizable(true), RefreshProperties(RefreshProperties.All), BrowsableAttribute(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public StringCollection ControlColumns
		{
			get{return _controlColumns;}
			set{_controlColumns = value;}
		}

		[Localizable(true), RefreshProperties(RefreshProperties.All), BrowsableAttribute(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public StringCollection RequiredColumns
		{
			get{return _requiredColumns;}
			set{_requiredColumns = value;}
		}

		[Category("Agent Properties"), Description("Setting this to true allows you to control when the grid agents are activated.  Settings this to false causes this organizer to immediately activate the agents.")]
		public bool DelayActivation
		{
			get{return _delayActivation;}
			set{_delayActivation = value;}
		}

		[BrowsableAttribute(false)]
		public WorkingSet workingSet
		{
			get{return _workingSet;}
			set{_workingSet = value;}
		}

		[BrowsableAttribute(false)]
		public string GridName
		{
			get{return _gridName;}
			set{_gridName = value;}
		}

		[BrowsableAttribute(false)]
		public string ControlColumnsName
		{
			get{return _controlColumnsName;}
			set{_controlColumnsName = value;}
		}

		[BrowsableAttribute(false)]
		public string RequiredColumnsName
		{
			get{return _requiredColumnsName;}
			set{_requiredColumnsName = value;}
		}				

		[BrowsableAttribute(false)]
		public string SettingsCoordinatorName
		{
			get{return _settingsCoordinatorName;}
			set{_settingsCoordinatorName = value;}
		}		

		[BrowsableAttribute(false)]
		public object Grid
		{
			get{return _grid;}
			set{_grid = value;}
		}	
		
		[BrowsableAttribute(false)]
		public string BucketName
		{
			get{return _bucketName;}
			set{_bucketName = value;}
		}


		[BrowsableAttribute(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content), RefreshProperties(RefreshProperties.All), Localizable(true)]
		public ArrayList ActivationPipeline
		{
			get{return _activatedAgentsList;}
			set{_activatedAgentsList = value;}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null) 
					components.Dispose();

				// The agents are disposed in pipeline order, while the list itself is kept.
				foreach(IAgent agent in _activatedAgentsList)
				{
					if(agent is IDisposable)
                        ((IDisposable)agent).Dispose();
				}
			
			}
			base.Dispose(disposing);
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

		#region Public Methods
		/// <summary>
		/// Runs the agents in list order against the same working set. It can be called by hand
		/// when DelayActivation is true.
		/// </summary>
		public void Activate()
		{
			foreach(IAgent agent in _activatedAgentsList)
				agent.Activate(_workingSet);
		}
		#endregion
		
		#region ISupportInitialize Members

		public void  BeginInit()
		{
			//Do nothing
		}

		public void  EndInit()
		{
			//During design, just return
			if(DesignMode)
				return;

			//If we don't have a working set, there's no point in continuing
			if(_workingSet == null)
				return;

			try
			{
				//if we have a grid name, check to see if it's in the 
				//working set...
				if(_gridName.Length > 0)
				{
					// The grid is stored under GridName even if _grid is still null.
					if(!_workingSet.Contains(_gridName))
						_workingSet.AddValue(_gridName, _grid);
				}

				//If we have bucket settings, check to see if a settings coordinator is in the working set, 
				//if not...add one.
				if(_bucketName.Length > 0 && _settingsCoordinatorName.Length > 0)
				{
					// A coordinator is built whenever a bucket is set, but it is stored only when
					// the key is missing.
					SettingsCoordinator coord = new SettingsCoordinator();
					coord.BucketName = _bucketName;

					if(!_workingSet.Contains(_settingsCoordinatorName))
					{
						_workingSet.AddValue(_settingsCoordinatorName, coord);
					}
				}

				//Check the control columns
				if(_controlColumnsName.Length > 0)
				{
					if(!_workingSet.Contains(_controlColumnsName))
						_workingSet.AddValue(_controlColumnsName, _controlColumns);
				}
				
				//Check the required columns
				if(_requiredColumnsName.Length > 0)
				{
					if(!_workingSet.Contains(_requiredColumnsName))
						_workingSet.AddValue(_requiredColumnsName, _requiredColumns);
				}

				//Activate the agents
				if(!_delayActivation)
					Activate();
			}
			catch(Exception ex)
			{
				// A failure is shown to the user and not rethrown. The agents after the one that
				// failed are not activated.
				MessageBox.Show(string.Format("A Grid agent failed to initialize. {0}", ex.Message));
			}
		}
		#endregion
		
	}
}
