/*
 * Adds a "Generate Controls..." designer verb to ControlBinder. The verb opens BinderForm modally
 * for the component, with a ControlComponentGenerator that BinderForm passes to
 * BinderEngine.Update on OK.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using Sage.Data;
using Sage.Windows.Forms.AOF.Design;

namespace Sage.Windows.Forms.AOF.Design
{
	public class ControlBinderDesigner : System.ComponentModel.Design.ComponentDesigner
	{
		public override DesignerVerbCollection Verbs
		{
			get
			{
				// A new collection holding the single verb is built on every read of Verbs.
				DesignerVerb[] verbs = new DesignerVerb[1];
				verbs[0] = new DesignerVerb("Generate Controls...",new EventHandler(GenerateControls));

				return new DesignerVerbCollection(verbs);
			}
		}

		protected void GenerateControls(object sender, EventArgs args)
		{
            BinderForm dlg = new BinderForm(this.Component, new ControlComponentGenerator());
            dlg.ShowDialog();
		}

	}
}
