/*
 * A toolbox binder component whose designer offers a verb that generates bound controls from a
 * database query.
 */
using System.ComponentModel;
using Sage.Data;
using Sage.Windows.Forms.AOF.Design;

namespace Sage.Windows.Forms.AOF.Design
{
	[System.ComponentModel.DesignerAttribute(typeof(ControlBinderDesigner))]
	[System.ComponentModel.ToolboxItem(true)]
	public class ControlBinder : BinderBase
	{					
		public ControlBinder(IContainer container) : base(container)
		{	
		}

		public ControlBinder():base()
		{
		}

	}
}
