/*
 * Adds one designer verb, Configure Grid..., to the grid binder component; choosing it opens a
 * modal BinderForm for the component with a GridBoundComponentGenerator, which creates the grid's
 * bound columns.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF.Design
{
    public class GridBinderDesigner : ComponentDesigner
    {
        protected void ConfigureGrid(object sender, System.EventArgs args)
        {
            BinderForm bf = new BinderForm(Component, new GridBoundComponentGenerator());
            bf.ShowDialog();
        }

        public override DesignerVerbCollection Verbs
        {
            get
        {
                DesignerVerb[] v = new DesignerVerb[1];
                v[0] = new DesignerVerb("Configure Grid...", new System.EventHandler(ConfigureGrid));
                return new DesignerVerbCollection(v);
            }
        }
    }
}
