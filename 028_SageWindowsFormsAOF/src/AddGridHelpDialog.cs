/*
 * A design-time dialog that shows the grid named by a GridFacilitiesAgent and lets the user name a
 * GridHelp component for it. On OK, the typed name is stored on the agent. Then, unless the
 * agent's container already holds a component named with that help name, an underscore and the
 * grid name, it sites a ColumnHelp for each bound column of that grid and adds a new GridHelp
 * holding them to the same container.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Given a grid, this dialog adds a GridHelp object to the container and adds
	/// a ColumnHelp object for each column in the grid.
	/// </summary>
	public class AddGridHelpDialog : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label InstructionsLabel;
		private System.Windows.Forms.Label GridHelpComboInstructionsLabel;
		private System.Windows.Forms.TextBox GridHelpName;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.TextBox GridName;
		private System.Windows.Forms.Button OK_Button;
		private System.Windows.Forms.Button Cancel_button;
		private System.Windows.Forms.Label label1;

		private GridFacilitiesAgent _sourceComponent;



		/// <summary>
		/// Constructor.  Saves reference to the component, whose 
		/// grid property will be used for the grid to help with.
		/// </summary>
		/// <param name="component"></param>
		public AddGridHelpDialog( IComponent component )
		{
			// The cast throws if the component is not a GridFacilitiesAgent.
			this._sourceComponent = (GridFacilitiesAgent)component;
			InitializeComponent();

			// Must follow InitializeComponent, which creates the text boxes.
			this.GridName.Text = _sourceComponent.Grid;
			this.GridHelpName.Text = _sourceComponent.GridHelp;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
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
			this.InstructionsLabel = new System.Windows.Forms.Label();
			this.GridHelpComboInstructionsLabel = new System.Windows.Forms.Label();
			this.OK_Button = new System.Windows.Forms.Button();
			this.Cancel_button = new System.Windows.Forms.Button();
			this.GridHelpName = new System.Windows.Forms.TextBox();
			this.GridName = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// InstructionsLabel
			// 
			this.InstructionsLabel.Location = new System.Drawing.Point(8, 8);
			this.InstructionsLabel.Name = "InstructionsLabel";
			this.InstructionsLabel.Size = new System.Drawing.Size(232, 40);
			this.InstructionsLabel.TabIndex = 0;
			this.InstructionsLabel.Text = "If you don\'t see the name of a grid here, you need to run the agent organizer or" +
				" set the Grid property on this agent.";
			this.InstructionsLabel.Click += new System.EventHandler(this.InstructionsLabel_Click);
			// 
			// GridHelpComboInstructionsLabel
			// 
			this.GridHelpComboInstructionsLabel.Location = new System.Drawing.Point(8, 96);
			this.GridHelpComboInstructionsLabel.Name = "GridHelpComboInstructionsLabel";
			this.GridHelpComboInstructionsLabel.Size = new System.Drawing.Size(231, 48);
			this.GridHelpComboInstructionsLabel.TabIndex = 2;
			this.GridHelpComboInstructionsLabel.Text = "Choose a name for the GridHelp component.  This name will be used in the workingS" +
				"et name and in the variable name.";
			// 
			// OK_Button
			// 
			this.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.OK_Button.Location = new System.Drawing.Point(88, 312);
			this.OK_Button.Name = "OK_Button";
			this.OK_Button.TabIndex = 4;
			this.OK_Button.Text = "OK";
			this.OK_Button.Click += new System.EventHandler(this.OKButton_Click);
			// 
			// Cancel_button
			// 
			this.Cancel_button.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.Cancel_button.Location = new System.Drawing.Point(168, 312);
			this.Cancel_button.Name = "Cancel_button";
			this.Cancel_button.TabIndex = 5;
			this.Cancel_button.Text = "Cancel";
			// 
			// GridHelpName
			// 
			this.GridHelpName.Location = new System.Drawing.Point(8, 152);
			this.GridHelpName.Name = "GridHelpName";
			this.GridHelpName.Size = new System.Drawing.Size(232, 20);
			this.GridHelpName.TabIndex = 6;
			this.GridHelpName.Text = "";
			// 
			// GridName
			// 
			this.GridName.Location = new System.Drawing.Point(8, 64);
			this.GridName.Name = "GridName";
			this.GridName.ReadOnly = true;
			this.GridName.Size = new System.Drawing.Size(232, 20);
			this.GridName.TabIndex = 7;
			this.GridName.Text = "";
			// 
			// label1
			// 
			this.label1.ForeColor = System.Drawing.Color.Red;
			this.label1.Location = new System.Drawing.Point(8, 184);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(232, 112);
			this.label1.TabIndex = 8;
			this.label1.Text = @"You are going to need to add this new GridHelp component to the appropriate workingSet.  If you are using the agent organizer, set DelayActivation to TRUE and Activate the organizer after you've added the GridHelp to the workingset.  Also don't forget to set the helpPages for each of the column help objects and the help file on the GridHelp object.";
			// 
			// AddGridHelpDialog
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(248, 342);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.label1,
																		  this.GridName,
																		  this.GridHelpName,
																		  this.Cancel_button,
																		  this.OK_Button,
																		  this.GridHelpComboInstructionsLabel,
																		  this.InstructionsLabel});
			this.Name = "AddGridHelpDialog";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Add Grid Help";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Adds the GridHelp component and ColumnHelp components to the container
		/// of the agent.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OKButton_Click(object sender, System.EventArgs e)
		{
			// The name is saved on the agent even when nothing is created below.
			this._sourceComponent.GridHelp = this.GridHelpName.Text;

			// Nothing is created when the container already holds a component named with
			// the typed help name followed by the grid name.
			if ( this._sourceComponent.Site.Container.Components[ this.GridHelpName.Text + "_" + this._sourceComponent.Grid ] == null ) 
			{
				GridHelp gridHelp = new GridHelp();
				// The grid is looked up by the name held in the agent's Grid property.
				GridDataBoundGrid grid = (GridDataBoundGrid)this._sourceComponent.Site.Container.Components[ this._sourceComponent.Grid ];
				if ( grid == null )
				{
					// Nothing is added to the container here, but the agent keeps the new GridHelp
					// name.
					return;
				}

				ArrayList arrayList = new ArrayList();
				
				foreach( GridBoundColumn gridColumn in grid.GridBoundColumns )
				{
					ColumnHelp columnHelp = new ColumnHelp();
					columnHelp.ColumnName = gridColumn.MappingName;
					arrayList.Add( columnHelp );
					// For help name "Orders" and column "Qty", the site name is
					// "columnHelp_Orders_Qty".
					this._sourceComponent.Site.Container.Add( columnHelp, "columnHelp_" + this.GridHelpName.Text + "_" + gridColumn.MappingName );
				}

				gridHelp.ColumnHelp.AddRange( (ColumnHelp[])arrayList.ToArray(typeof(ColumnHelp)) );
				// For help name "Orders" and grid "grid1", the component is named "Orders_grid1",
				// which is the name the check above looks for.
				this._sourceComponent.Site.Container.Add( gridHelp,this.GridHelpName.Text + "_" + this._sourceComponent.Grid );
			}
		}

		private void InstructionsLabel_Click(object sender, System.EventArgs e)
		{
		
		}
	}
}
