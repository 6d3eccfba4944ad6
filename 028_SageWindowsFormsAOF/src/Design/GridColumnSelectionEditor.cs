/*
 * Edits a column list at design time through ColumnSelector. EditValue collects the mapping names
 * of the grid that FindGrid locates and shows the dialog. It uses the designer's editor service
 * when one is offered, otherwise a plain modal form. It returns the checked names on OK and the
 * old value otherwise.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF.Design
{
	/// <summary>
	/// Edits an agent's list of columns at design time: the ColumnSelector lists the mapping
	/// names of the grid the agent's Grid property names (in the designer's container), those of
	/// the list checked.
	/// </summary>
	public class GridColumnSelectionEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			StringCollection all = new StringCollection();
			GridDataBoundGrid grid = FindGrid(context);
			// Without a grid the dialog still opens, with an empty list.
			if (grid != null)
			{
				foreach (GridBoundColumn column in grid.GridBoundColumns)
				{
					all.Add(column.MappingName);
				}
			}

			// A value that is not a StringCollection becomes null here, so nothing starts checked.
			ColumnSelector selector = new ColumnSelector(value as StringCollection, all, "Check the columns to use.");
			IWindowsFormsEditorService service = provider == null ? null : (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
			DialogResult result = service != null ? service.ShowDialog(selector) : selector.ShowDialog();
			// On OK the designer gets the dialog's new collection, never the old object edited in
			// place.
			return result == DialogResult.OK ? selector.Results : value;
		}

		private static GridDataBoundGrid FindGrid(ITypeDescriptorContext context)
		{
			if (context == null || context.Instance == null || context.Container == null)
			{
				return null;
			}
			// The edited object must expose a Grid property holding a component name as a string.
			// Any missing step (no context, container, property, name or grid of that type) yields
			// null.
			PropertyDescriptor gridName = TypeDescriptor.GetProperties(context.Instance)["Grid"];
			string name = gridName == null ? null : gridName.GetValue(context.Instance) as string;
			return name == null ? null : context.Container.Components[name] as GridDataBoundGrid;
		}
	}
}
