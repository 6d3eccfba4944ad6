/*
 * Design-time dialog that edits a GridAgentOrganizer sited in a designer container. The
 * constructor builds the controls, then GetComponents fills the grid, working set and agent lists
 * with the names of components in the container. Reconcile then reorders the agent list to match
 * the organizer's existing activation pipeline and loads its saved settings. The two column
 * buttons pick control and required columns from the chosen grid, each leaving out columns already
 * in the other set. OK writes everything back between change notifications and rebuilds the
 * pipeline from the checked agents, in list order.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Sage.AOF;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF.Design
{
	public class AgentOrganizerForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Maps each agent's component name to its DescriptionAttribute text or a fallback; filled
		/// in GetComponents and read when the list selection changes.
		/// </summary>
		private Hashtable				_agentNameToDescription          = new Hashtable();
		/// <summary>
		/// The organizer being edited; the constructor casts the incoming component to this type,
		/// so any other type throws there.
		/// </summary>
		private GridAgentOrganizer		_sourceComponent                 = null;
		private System.ComponentModel.Container components               = null;
		private System.Windows.Forms.Label InstructionsLabel;
		private System.Windows.Forms.Label DescriptionLabel;
		private System.Windows.Forms.Button OK_Button;
		private System.Windows.Forms.Button Cancel_Button;
		private System.Windows.Forms.Button UpButton;
		private System.Windows.Forms.Button DownButton;
		private System.Windows.Forms.CheckedListBox AgentList;
		private System.Windows.Forms.GroupBox AgentActivationGroupBox;
		private System.Windows.Forms.GroupBox WorkingSetConfigurationGroupBox;
		private System.Windows.Forms.ComboBox GridCombo;
		private System.Windows.Forms.Label GridDescriptionLabel;
		private System.Windows.Forms.Label BucketDescriptionLabel;
		private System.Windows.Forms.TextBox BucketName;
		private System.Windows.Forms.Label WorkingSetLabel;
    private System.Windows.Forms.ComboBox WorkingSetCombo;
    private System.Windows.Forms.Button CheckAllButton;
    private System.Windows.Forms.Button UncheckAllButton;
    private System.Windows.Forms.Label ControlColumnsLabel;
    private System.Windows.Forms.Button ControlColumnsButton;
    private System.Windows.Forms.TextBox ControlColumnsName;
    private System.Windows.Forms.Panel panel1;
    private System.Windows.Forms.Panel panel2;
    private System.Windows.Forms.Panel panel3;
    private System.Windows.Forms.Button RequiredColumns;
    private System.Windows.Forms.Label ControlColumnsWorkingSetNameLabel;
    private System.Windows.Forms.TextBox RequiredColumnsName;
    private System.Windows.Forms.Label RequiredColumnsWorkingSetNameLabel;

		/// <summary>
		/// Working column sets: Reconcile replaces them with the organizer's own collections, the
		/// column buttons replace them with selector results, and OK assigns them back.
		/// </summary>
		private StringCollection		_controlColumns                  = new StringCollection();
    private StringCollection		_requiredColumns                 = new StringCollection();

		public AgentOrganizerForm(IComponent sourceComponent)
		{
      _sourceComponent = (GridAgentOrganizer) sourceComponent;

			InitializeComponent();

			// Order matters: AgentList must hold every agent name before Reconcile can find, move
			// and check the names already in the pipeline.
			GetComponents();

			Reconcile();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing )
			{
				if ( components != null )
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
      this.AgentList = new System.Windows.Forms.CheckedListBox();
      this.InstructionsLabel = new System.Windows.Forms.Label();
      this.DescriptionLabel = new System.Windows.Forms.Label();
      this.OK_Button = new System.Windows.Forms.Button();
      this.Cancel_Button = new System.Windows.Forms.Button();
      this.UpButton = new System.Windows.Forms.Button();
      this.DownButton = new System.Windows.Forms.Button();
      this.GridDescriptionLabel = new System.Windows.Forms.Label();
      this.AgentActivationGroupBox = new System.Windows.Forms.GroupBox();
      this.UncheckAllButton = new System.Windows.Forms.Button();
      this.CheckAllButton = new System.Windows.Forms.Button();
      this.WorkingSetConfigurationGroupBox = new System.Windows.Forms.GroupBox();
      this.ControlColumnsWorkingSetNameLabel = new System.Windows.Forms.Label();
      this.ControlColumnsName = new System.Windows.Forms.TextBox();
      this.ControlColumnsButton = new System.Windows.Forms.Button();
      this.ControlColumnsLabel = new System.Windows.Forms.Label();
      this.WorkingSetCombo = new System.Windows.Forms.ComboBox();
      this.WorkingSetLabel = new System.Windows.Forms.Label();
      this.BucketName = new System.Windows.Forms.TextBox();
      this.BucketDescriptionLabel = new System.Windows.Forms.Label();
      this.GridCombo = new System.Windows.Forms.ComboBox();
      this.panel1 = new System.Windows.Forms.Panel();
      this.panel2 = new System.Windows.Forms.Panel();
      this.panel3 = new System.Windows.Forms.Panel();
      this.RequiredColumnsName = new System.Windows.Forms.TextBox();
      this.RequiredColumns = new System.Windows.Forms.Button();
      this.RequiredColumnsWorkingSetNameLabel = new System.Windows.Forms.Label();
      this.AgentActivationGroupBox.SuspendLayout();
      this.WorkingSetConfigurationGroupBox.SuspendLayout();
      this.SuspendLayout();
      // 
      // AgentList
      // 
      this.AgentList.CheckOnClick = true;
      this.AgentList.Location = new System.Drawing.Point(24, 88);
      this.AgentList.Name = "AgentList";
      this.AgentList.Size = new System.Drawing.Size(232, 184);
      this.AgentList.TabIndex = 1;
      this.AgentList.SelectedIndexChanged += new System.EventHandler(this.AgentList_SelectedIndexChanged);
      // 
      // InstructionsLabel
      // 
      this.InstructionsLabel.Location = new System.Drawing.Point(16, 40);
      this.InstructionsLabel.Name = "InstructionsLabel";
      this.InstructionsLabel.Size = new System.Drawing.Size(272, 40);
      this.InstructionsLabel.TabIndex = 0;
      this.InstructionsLabel.Text = "Check which agents you would like to activate.  Use the up and down buttons to o" +
          "rganize the order in which these agents are activated.";
      // 
      // DescriptionLabel
      // 
      this.DescriptionLabel.Location = new System.Drawing.Point(16, 264);
      this.DescriptionLabel.Name = "DescriptionLabel";
      this.DescriptionLabel.Size = new System.Drawing.Size(230, 64);
      this.DescriptionLabel.TabIndex = 2;
      // 
      // OK_Button
      // 
      this.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.OK_Button.Location = new System.Drawing.Point(494, 392);
      this.OK_Button.Name = "OK_Button";
      this.OK_Button.TabIndex = 16;
      this.OK_Button.Text = "OK";
      this.OK_Button.Click += new System.EventHandler(this.OK_Button_Click);
      // 
      // Cancel_Button
      // 
      this.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.Cancel_Button.Location = new System.Drawing.Point(574, 392);
      this.Cancel_Button.Name = "Cancel_Button";
      this.Cancel_Button.TabIndex = 17;
      this.Cancel_Button.Text = "Cancel";
      this.Cancel_Button.Click += new System.EventHandler(this.Cancel_Button_Click);
      // 
      // UpButton
      // 
      this.UpButton.Font = new System.Drawing.Font("Wingdings", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(2)));
      this.UpButton.Location = new System.Drawing.Point(261, 88);
      this.UpButton.Name = "UpButton";
      this.UpButton.Size = new System.Drawing.Size(21, 24);
      this.UpButton.TabIndex = 2;
      this.UpButton.Text = "ñ";
      this.UpButton.Click += new System.EventHandler(this.UpButton_Click);
      // 
      // DownButton
      // 
      this.DownButton.Font = new System.Drawing.Font("Wingdings", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(2)));
      this.DownButton.Location = new System.Drawing.Point(261, 120);
      this.DownButton.Name = "DownButton";
      this.DownButton.Size = new System.Drawing.Size(21, 25);
      this.DownButton.TabIndex = 3;
      this.DownButton.Text = "ò";
      this.DownButton.Click += new System.EventHandler(this.DownButton_Click);
      // 
      // GridDescriptionLabel
      // 
      this.GridDescriptionLabel.Location = new System.Drawing.Point(16, 80);
      this.GridDescriptionLabel.Name = "GridDescriptionLabel";
      this.GridDescriptionLabel.Size = new System.Drawing.Size(312, 32);
      this.GridDescriptionLabel.TabIndex = 8;
      this.GridDescriptionLabel.Text = "Grid agents require a grid in order to work, please specify which grid you would" +
          " like these agents to work with.";
      // 
      // AgentActivationGroupBox
      // 
      this.AgentActivationGroupBox.Controls.Add(this.UncheckAllButton);
      this.AgentActivationGroupBox.Controls.Add(this.CheckAllButton);
      this.AgentActivationGroupBox.Controls.Add(this.DescriptionLabel);
      this.AgentActivationGroupBox.Location = new System.Drawing.Point(8, 16);
      this.AgentActivationGroupBox.Name = "AgentActivationGroupBox";
      this.AgentActivationGroupBox.Size = new System.Drawing.Size(288, 368);
      this.AgentActivationGroupBox.TabIndex = 8;
      this.AgentActivationGroupBox.TabStop = false;
      this.AgentActivationGroupBox.Text = "Agent Activation";
      // 
      // UncheckAllButton
      // 
      this.UncheckAllButton.Location = new System.Drawing.Point(176, 336);
      this.UncheckAllButton.Name = "UncheckAllButton";
      this.UncheckAllButton.TabIndex = 5;
      this.UncheckAllButton.Text = "Uncheck All";
      this.UncheckAllButton.Click += new System.EventHandler(this.UncheckAllButton_Click);
      // 
      // CheckAllButton
      // 
      this.CheckAllButton.Location = new System.Drawing.Point(96, 336);
      this.CheckAllButton.Name = "CheckAllButton";
      this.CheckAllButton.TabIndex = 4;
      this.CheckAllButton.Text = "Check All";
      this.CheckAllButton.Click += new System.EventHandler(this.CheckAllButton_Click);
      // 
      // WorkingSetConfigurationGroupBox
      // 
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.RequiredColumnsWorkingSetNameLabel);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.RequiredColumnsName);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.RequiredColumns);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.ControlColumnsWorkingSetNameLabel);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.ControlColumnsName);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.ControlColumnsButton);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.ControlColumnsLabel);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.WorkingSetCombo);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.WorkingSetLabel);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.BucketName);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.BucketDescriptionLabel);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.GridDescriptionLabel);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.GridCombo);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.panel1);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.panel2);
      this.WorkingSetConfigurationGroupBox.Controls.Add(this.panel3);
      this.WorkingSetConfigurationGroupBox.Location = new System.Drawing.Point(304, 16);
      this.WorkingSetConfigurationGroupBox.Name = "WorkingSetConfigurationGroupBox";
      this.WorkingSetConfigurationGroupBox.Size = new System.Drawing.Size(344, 368);
      this.WorkingSetConfigurationGroupBox.TabIndex = 9;
      this.WorkingSetConfigurationGroupBox.TabStop = false;
      this.WorkingSetConfigurationGroupBox.Text = "Working Set Configuration";
      // 
      // ControlColumnsWorkingSetNameLabel
      // 
      this.ControlColumnsWorkingSetNameLabel.Location = new System.Drawing.Point(16, 176);
      this.ControlColumnsWorkingSetNameLabel.Name = "ControlColumnsWorkingSetNameLabel";
      this.ControlColumnsWorkingSetNameLabel.Size = new System.Drawing.Size(144, 16);
      this.ControlColumnsWorkingSetNameLabel.TabIndex = 11;
      this.ControlColumnsWorkingSetNameLabel.Text = "Control columns WS name";
      // 
      // ControlColumnsName
      // 
      this.ControlColumnsName.Location = new System.Drawing.Point(16, 200);
      this.ControlColumnsName.Name = "ControlColumnsName";
      this.ControlColumnsName.Size = new System.Drawing.Size(144, 20);
      this.ControlColumnsName.TabIndex = 12;
      this.ControlColumnsName.Text = "";
      // 
      // ControlColumnsButton
      // 
      this.ControlColumnsButton.Location = new System.Drawing.Point(16, 224);
      this.ControlColumnsButton.Name = "ControlColumnsButton";
      this.ControlColumnsButton.Size = new System.Drawing.Size(144, 20);
      this.ControlColumnsButton.TabIndex = 13;
      this.ControlColumnsButton.Text = "Choose Control Columns";
      this.ControlColumnsButton.Click += new System.EventHandler(this.ControlColumnsButton_Click);
      // 
      // ControlColumnsLabel
      // 
      this.ControlColumnsLabel.Location = new System.Drawing.Point(16, 144);
      this.ControlColumnsLabel.Name = "ControlColumnsLabel";
      this.ControlColumnsLabel.Size = new System.Drawing.Size(312, 27);
      this.ControlColumnsLabel.TabIndex = 10;
      this.ControlColumnsLabel.Text = "Specify your control and required columns. Control columns are always hidden, whi" +
          "le required columns are always visible.";
      // 
      // WorkingSetCombo
      // 
      this.WorkingSetCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.WorkingSetCombo.Location = new System.Drawing.Point(16, 48);
      this.WorkingSetCombo.Name = "WorkingSetCombo";
      this.WorkingSetCombo.Size = new System.Drawing.Size(312, 21);
      this.WorkingSetCombo.TabIndex = 7;
      // 
      // WorkingSetLabel
      // 
      this.WorkingSetLabel.Location = new System.Drawing.Point(16, 24);
      this.WorkingSetLabel.Name = "WorkingSetLabel";
      this.WorkingSetLabel.Size = new System.Drawing.Size(312, 18);
      this.WorkingSetLabel.TabIndex = 6;
      this.WorkingSetLabel.Text = "Which working set object will you be using?";
      // 
      // BucketName
      // 
      this.BucketName.Location = new System.Drawing.Point(16, 336);
      this.BucketName.Name = "BucketName";
      this.BucketName.Size = new System.Drawing.Size(312, 20);
      this.BucketName.TabIndex = 15;
      this.BucketName.Text = "";
      // 
      // BucketDescriptionLabel
      // 
      this.BucketDescriptionLabel.Location = new System.Drawing.Point(16, 256);
      this.BucketDescriptionLabel.Name = "BucketDescriptionLabel";
      this.BucketDescriptionLabel.Size = new System.Drawing.Size(312, 72);
      this.BucketDescriptionLabel.TabIndex = 14;
      this.BucketDescriptionLabel.Text = "Grid agents use an object called the settings coordinator to coordinator where an" +
          "d when they persist their individual settings.  In the box below, type the" +
          " name of the settings coordinator as it will appear in the user\'s roaming profi" +
          "le and within this workingset.";
      // 
      // GridCombo
      // 
      this.GridCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.GridCombo.Location = new System.Drawing.Point(16, 112);
      this.GridCombo.Name = "GridCombo";
      this.GridCombo.Size = new System.Drawing.Size(312, 21);
      this.GridCombo.TabIndex = 9;
      // 
      // panel1
      // 
      this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
      this.panel1.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(128)), ((System.Byte)(128)), ((System.Byte)(255)));
      this.panel1.Location = new System.Drawing.Point(8, 72);
      this.panel1.Name = "panel1";
      this.panel1.Size = new System.Drawing.Size(328, 1);
      this.panel1.TabIndex = 18;
      // 
      // panel2
      // 
      this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
      this.panel2.Location = new System.Drawing.Point(8, 136);
      this.panel2.Name = "panel2";
      this.panel2.Size = new System.Drawing.Size(328, 1);
      this.panel2.TabIndex = 18;
      // 
      // panel3
      // 
      this.panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
      this.panel3.Location = new System.Drawing.Point(8, 248);
      this.panel3.Name = "panel3";
      this.panel3.Size = new System.Drawing.Size(328, 1);
      this.panel3.TabIndex = 18;
      // 
      // RequiredColumnsName
      // 
      this.RequiredColumnsName.Location = new System.Drawing.Point(176, 200);
      this.RequiredColumnsName.Name = "RequiredColumnsName";
      this.RequiredColumnsName.Size = new System.Drawing.Size(152, 20);
      this.RequiredColumnsName.TabIndex = 19;
      this.RequiredColumnsName.Text = "";
      // 
      // RequiredColumns
      // 
      this.RequiredColumns.Location = new System.Drawing.Point(176, 224);
      this.RequiredColumns.Name = "RequiredColumns";
      this.RequiredColumns.Size = new System.Drawing.Size(152, 20);
      this.RequiredColumns.TabIndex = 20;
      this.RequiredColumns.Text = "Choose Required Columns";
      this.RequiredColumns.Click += new System.EventHandler(this.RequiredColumns_Click);
      // 
      // RequiredColumnsWorkingSetNameLabel
      // 
      this.RequiredColumnsWorkingSetNameLabel.Location = new System.Drawing.Point(184, 176);
      this.RequiredColumnsWorkingSetNameLabel.Name = "RequiredColumnsWorkingSetNameLabel";
      this.RequiredColumnsWorkingSetNameLabel.Size = new System.Drawing.Size(152, 16);
      this.RequiredColumnsWorkingSetNameLabel.TabIndex = 21;
      this.RequiredColumnsWorkingSetNameLabel.Text = "Required columns WS name";
      // 
      // AgentOrganizerForm
      // 
      this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
      this.ClientSize = new System.Drawing.Size(658, 424);
      this.Controls.Add(this.DownButton);
      this.Controls.Add(this.UpButton);
      this.Controls.Add(this.Cancel_Button);
      this.Controls.Add(this.OK_Button);
      this.Controls.Add(this.InstructionsLabel);
      this.Controls.Add(this.AgentList);
      this.Controls.Add(this.AgentActivationGroupBox);
      this.Controls.Add(this.WorkingSetConfigurationGroupBox);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "AgentOrganizerForm";
      this.ShowInTaskbar = false;
      this.Text = "Agent Organizer";
      this.AgentActivationGroupBox.ResumeLayout(false);
      this.WorkingSetConfigurationGroupBox.ResumeLayout(false);
      this.ResumeLayout(false);
    }
				#endregion
	
		/// <summary>
		/// Handles when the user wants to change the order in which agents are activated.
		/// </summary>
		private	void OK_Button_Click(object sender, System.EventArgs e)
		{
			// Needs the organizer to be sited; OnComponentChanging and OnComponentChanged bracket
			// all edits so the designer is notified of the change.
			IComponentChangeService	service = 
				(IComponentChangeService)_sourceComponent.Site.GetService(typeof(IComponentChangeService));
	
			service.OnComponentChanging(_sourceComponent,null);
				
			// The pipeline is rebuilt from scratch below, so unchecked agents drop out and the
			// order follows AgentList top to bottom.
			_sourceComponent.ActivationPipeline.Clear();
			
			// An empty combo leaves the existing Grid and workingSet as they were, though GridName
			// below is still overwritten with the empty text.
			if (GridCombo.Text.Length != 0)
			{	
				_sourceComponent.Grid       = _sourceComponent.Site.Container.Components[GridCombo.Text];
		  }
			
		 	if (WorkingSetCombo.Text.Length != 0)
			{
				_sourceComponent.workingSet = (WorkingSet)_sourceComponent.Site.Container.Components[WorkingSetCombo.Text];
			}

			// BucketName and SettingsCoordinatorName both receive the same text box value.
			_sourceComponent.BucketName							   = BucketName.Text;
			_sourceComponent.GridName                      = GridCombo.Text;
			_sourceComponent.SettingsCoordinatorName		   = BucketName.Text;
      _sourceComponent.ControlColumnsName            = ControlColumnsName.Text;
      _sourceComponent.RequiredColumnsName           = RequiredColumnsName.Text;
      // These assign the form's collection references to the organizer rather than
      // element-by-element copies.
      _sourceComponent.ControlColumns                = _controlColumns;
      _sourceComponent.RequiredColumns               = _requiredColumns;

			for (int i=0; i<AgentList.Items.Count; i++)
			{
				if (AgentList.GetItemChecked(i))
				{
					// List items are component names, so each checked name is looked up in the
					// organizer's container.
					IComponent component = _sourceComponent.Container.Components[(string) AgentList.Items[i]];
					
					// Agents are set by reflection only when their type has a property with this
					// name; each one is given a name string, not the grid, coordinator or column
					// objects.
					PropertyInfo gridProp = component.GetType().GetProperty("Grid");
				
					if (gridProp != null)
					{
						gridProp.SetValue(component,_sourceComponent.GridName,null);
					}
				
					PropertyInfo coordinatorProp = component.GetType().GetProperty("SettingsCoordinator");
		
					if (coordinatorProp != null)
					{
						coordinatorProp.SetValue(component,_sourceComponent.SettingsCoordinatorName,null);
					}
	  	
					PropertyInfo controlProp = component.GetType().GetProperty("ControlColumns");
		
					if (controlProp != null)
					{
						controlProp.SetValue(component,_sourceComponent.ControlColumnsName,null);
					}
	  	
					// Adding in index order makes the list order the activation order: with [B, A,
					// C] and A unchecked, the pipeline becomes B then C.
					_sourceComponent.ActivationPipeline.Add(_sourceComponent.Container.Components[(string) AgentList.Items[i]]);
				}
			}
			
			service.OnComponentChanged(_sourceComponent,null,null,null);
	    
			this.Close();
		}

    private void ControlColumnsButton_Click(object sender, System.EventArgs e)
    {
      // An empty or unknown combo name gives null and the button does nothing; a component of that
      // name that is not a GridDataBoundGrid makes the cast throw.
      GridDataBoundGrid grid = (GridDataBoundGrid)_sourceComponent.Site.Container.Components[GridCombo.Text];
      if (grid == null)
        return;

      StringCollection columns = new StringCollection();

      // Columns already required are not offered, so with columns A, B, C and required {B}, the
      // selector lists only A and C.
      foreach (GridBoundColumn column in grid.GridBoundColumns)
      {
        if (_requiredColumns.Contains(column.MappingName) == false)
          columns.Add(column.MappingName);
      }

      ColumnSelector selector = new ColumnSelector(_controlColumns,columns,"Check the columns that you consider control columns.  Columns that you want hidden from the user.");
      if (selector.ShowDialog() == DialogResult.OK)
      {
        // Only OK replaces the set; cancelling the selector keeps the previous choice.
        _controlColumns = selector.Results;
      }
    }

    private void RequiredColumns_Click(object sender, System.EventArgs e)
    {
      GridDataBoundGrid grid = (GridDataBoundGrid)_sourceComponent.Site.Container.Components[GridCombo.Text];
      if (grid == null)
        return;

      StringCollection columns = new StringCollection();

      foreach (GridBoundColumn column in grid.GridBoundColumns)
      {
        // Mirrors the control-column button: columns already marked as control are not offered
        // here.
        if (_controlColumns.Contains(column.MappingName) == false)
          columns.Add(column.MappingName);
      }

      ColumnSelector selector = new ColumnSelector(_requiredColumns,columns,"Check the columns that you consider required columns.  Columns that should always be visible.");
      if (selector.ShowDialog() == DialogResult.OK)
      {
        _requiredColumns = selector.Results;
      }
    }

		private void Cancel_Button_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void UpButton_Click(object sender, System.EventArgs e)
		{
			// No selection (-1) or the top item (0) has nothing above it to swap with.
			if (AgentList.SelectedIndex < 1)
				return;

			// Swaps the selected item with the one above, carrying each item's check state, then
			// moves the selection so repeated clicks keep moving the same agent: [A, B, C] with C
			// selected becomes [A, C, B] with index 1 selected.
			object item = AgentList.Items[AgentList.SelectedIndex - 1];
			bool   check = AgentList.GetItemChecked(AgentList.SelectedIndex - 1);

			AgentList.Items[AgentList.SelectedIndex - 1] = AgentList.Items[AgentList.SelectedIndex];
			AgentList.SetItemChecked(AgentList.SelectedIndex - 1,AgentList.GetItemChecked(AgentList.SelectedIndex));
			
			AgentList.Items[AgentList.SelectedIndex] = item;
			AgentList.SetItemChecked(AgentList.SelectedIndex,check);

			AgentList.SelectedIndex = AgentList.SelectedIndex - 1;
		}

		private void DownButton_Click(object sender, System.EventArgs e)
		{
			// Mirror of UpButton_Click; no selection or the last item returns early.
			if (AgentList.SelectedIndex < 0 || AgentList.SelectedIndex >= AgentList.Items.Count - 1)
				return;

			object item = AgentList.Items[AgentList.SelectedIndex + 1];
			bool   check = AgentList.GetItemChecked(AgentList.SelectedIndex + 1);

			AgentList.Items[AgentList.SelectedIndex + 1] = AgentList.Items[AgentList.SelectedIndex];
			AgentList.SetItemChecked(AgentList.SelectedIndex + 1,AgentList.GetItemChecked(AgentList.SelectedIndex));
							
			AgentList.Items[AgentList.SelectedIndex] = item;
			AgentList.SetItemChecked(AgentList.SelectedIndex,check);
			
			AgentList.SelectedIndex = AgentList.SelectedIndex + 1;
		}

		private void AgentList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		  // With no selection Up stays enabled, but UpButton_Click's index guard makes the click a
		  // no-op.
		  UpButton.Enabled   = AgentList.SelectedIndex == 0 ? false : true;
			DownButton.Enabled = AgentList.SelectedIndex == AgentList.Items.Count - 1 ? false : true;
			
			if (AgentList.SelectedIndex != -1)
			{	
			  string description = (string)_agentNameToDescription[this.AgentList.Items[this.AgentList.SelectedIndex]];
			
			  DescriptionLabel.Text = description;
		  }
		}

		private void CheckAllButton_Click(object sender, System.EventArgs e)
		{
			// Checking only changes the list; nothing reaches the organizer until OK.
			for (int count = 0;count < AgentList.Items.Count;count ++)
			{
				this.AgentList.SetItemChecked(count,true);
			}
		}

		private void UncheckAllButton_Click(object sender, System.EventArgs e)
		{
			for (int count = 0;count < AgentList.Items.Count;count ++)
			{
				this.AgentList.SetItemChecked(count,false);
			}
		}

		private void Reconcile()
		{
			ArrayList reconcileList = new ArrayList();
			
			// Walks the pipeline from last to first and moves each known agent to the top,
			// checked, so the final list starts in pipeline order. Pipeline [X, Y] with list [Y,
			// Z, X] becomes [X, Y, Z] with X and Y checked.
			for (int count = _sourceComponent.ActivationPipeline.Count - 1;count > -1;count --)
			{
				object component = _sourceComponent.ActivationPipeline[count];
				
				if (component is Agent)
				{
					Agent agent       = (Agent)_sourceComponent.ActivationPipeline[count];
					string agentName  = TypeDescriptor.GetComponentName(agent);
					
					if (this.AgentList.Items.Contains(agentName))
					{
						this.AgentList.Items.Remove(agentName);
						this.AgentList.Items.Insert(0,agentName);
						this.AgentList.SetItemChecked(0,true);
					} 
					else {
						// Entries that are not agents, or whose names are not in the list, are
						// collected here and removed from the pipeline after the walk.
						reconcileList.Add(agent);
					}
				} else {
					reconcileList.Add(component);
				}
			}
			
			foreach (object agent in reconcileList)
			{
				_sourceComponent.ActivationPipeline.Remove(agent);
			}

			if (_sourceComponent.workingSet != null)
			{
				// Selects the matching name that GetComponents added to the drop-down list.
				WorkingSetCombo.Text = TypeDescriptor.GetComponentName(_sourceComponent.workingSet);
			}
			
			if (_sourceComponent.Grid != null)
			{	
			  this.GridCombo.Text     = TypeDescriptor.GetComponentName(_sourceComponent.Grid);
		  }
			
			BucketName.Text	= _sourceComponent.BucketName;
			
			// An empty bucket name defaults to the organizer's own site name.
			if (BucketName.Text.Length == 0)
			{
				BucketName.Text	= _sourceComponent.Site.Name;
			}
      
      ControlColumnsName.Text = _sourceComponent.ControlColumnsName;
      RequiredColumnsName.Text = _sourceComponent.RequiredColumnsName;
      // Replaces the empty starting collections; these are the sets passed to the column selectors
      // and assigned back on OK.
      _controlColumns = _sourceComponent.ControlColumns;
      _requiredColumns = _sourceComponent.RequiredColumns;
		}
		
		private void GetComponents()
		{
			// A component matching more than one type is listed only under the first matching
			// branch: grid, then working set, then agent.
			foreach (IComponent component in _sourceComponent.Site.Container.Components)
			{
				if (component is GridDataBoundGrid)
				{
				  GridCombo.Items.Add(TypeDescriptor.GetComponentName(component));		
				}
				else if (component is WorkingSet)
				{	
				  WorkingSetCombo.Items.Add(TypeDescriptor.GetComponentName(component));
				}
				else if (component is Agent)
				{
					this.AgentList.Items.Add(TypeDescriptor.GetComponentName(component));
		
					object[] descriptionAttribute = component.GetType().GetCustomAttributes(typeof(DescriptionAttribute),true);
					string   description          = "No description provided.";
		
					// The attribute lookup includes inherited ones; only exactly one match
					// supplies the text, otherwise the fallback stays.
					if (descriptionAttribute.Length == 1)
					{
						description = ((DescriptionAttribute)descriptionAttribute[0]).Description;
					}
					
					this._agentNameToDescription.Add(TypeDescriptor.GetComponentName(component),description);
				}
			}
		}
	}
}
