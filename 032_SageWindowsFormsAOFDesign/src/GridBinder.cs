/*
 * Binder component that adds a GridControl reference, hidden from the property grid, to
 * BinderBase; GridBinderDesigner supplies its design-time behavior.
 */
using System.ComponentModel;
using System.Windows.Forms;

using Sage.Data;

namespace Sage.Windows.Forms.AOF.Design
{
	[Designer(typeof(GridBinderDesigner))] 
	[ToolboxItem(true)]
	public class GridBinder : Sage.Data.BinderBase
	{
		private IComponent _gridControl = null;
		
		public GridBinder(IContainer container) : base(container)
		{
		}

		public GridBinder()
		{
		}
		
		[BrowsableAttribute(false)]
		public IComponent GridControl
		{
			get{return _gridControl;}
			set{_gridControl = value;}
		}		
	}
}
