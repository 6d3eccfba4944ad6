/*
 * Supplies a design-time verb for the component this designer is attached to. Choosing the verb
 * opens a modal AddGridHelpDialog built around that component.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel.Design;

namespace Sage.Windows.Forms.AOF.Design
{
	/// <summary>
	/// Summary description for GridHelpDesigner.
	/// </summary>
	public class GridHelpDesigner : System.ComponentModel.Design.ComponentDesigner
	{

		public override DesignerVerbCollection Verbs
		{
			get
			{
				DesignerVerbCollection	verbs;

				// A new collection is built on every read of Verbs, so the verb list is never
				// cached between reads.
				verbs = new DesignerVerbCollection(
					new DesignerVerb[]{
										  new DesignerVerb(StringTable.GetString("AddGridHelp"),
														   new EventHandler(AddGridHelp))
									  });	
				return verbs;
			}
		}
		
		private void AddGridHelp(object sender, EventArgs args)
		{
			AddGridHelpDialog	helpDialog;

			helpDialog = new AddGridHelpDialog(this.Component);
			helpDialog.ShowDialog();
		}	
	}
}
