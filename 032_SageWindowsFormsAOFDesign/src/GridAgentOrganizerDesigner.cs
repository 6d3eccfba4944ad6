/*
 * Designer for GridAgentOrganizer that adds three context-menu verbs. Two open AgentOrganizerForm
 * and MenuExtractor as modal dialogs on the component being designed, and the third asks the
 * designer loader to reload the design surface so the agent list is rebuilt.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;


namespace Sage.Windows.Forms.AOF.Design
{
	public class GridAgentOrganizerDesigner:  System.ComponentModel.Design.ComponentDesigner
	{
		public override DesignerVerbCollection Verbs
		{
			get
			{
				// A new verb collection is built on every get; no verb state is kept.
				DesignerVerbCollection c = new DesignerVerbCollection(new System.ComponentModel.Design.DesignerVerb[] {						   
																														  new System.ComponentModel.Design.DesignerVerb("Configure Grid...", new System.EventHandler(ConfigureGrid)),
																														  new System.ComponentModel.Design.DesignerVerb("Scan Agents For Commands...", new System.EventHandler(ScanAgents)),
																														  new System.ComponentModel.Design.DesignerVerb("Refresh Agent List...", new System.EventHandler(Refresh))
																													  });
				return c;
			}
		}
		
		protected void ConfigureGrid(object sender, EventArgs args)
		{	
			AgentOrganizerForm organizerDialog = new AgentOrganizerForm(Component);
			organizerDialog.ShowDialog();
		}
		
		protected void ScanAgents(object sender, EventArgs args)
		{
			MenuExtractor extractor = new MenuExtractor(Component);
			extractor.ShowDialog();
		}
		
		protected void Refresh(object sender, EventArgs args)
		{
			// The component must be sited, and the site must provide IDesignerLoaderService.
			IDesignerLoaderService loader = (IDesignerLoaderService) Component.Site.GetService(typeof(IDesignerLoaderService));
			loader.Reload();
		}

	}
}
