using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Sage.Windows.Forms;


namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// This class is used to handle the sizing of panels that have had a maximum
	/// width property set.  If a maxwidth has been defined, then, whenever the parent
	/// control is sized or laid out, the panel will be checked to see if its size has been
	/// maxed out or modified due to sizing.
	/// </summary>
	[ProvideProperty("MaxWidth", typeof(System.Windows.Forms.Panel))]
	public class PanelExtender : System.ComponentModel.Component, System.ComponentModel.IExtenderProvider
	{
		private System.ComponentModel.Container components = null;
		private System.Collections.Hashtable _panelMaxWidths = new Hashtable();  // Map panel references to their max width property values (when positive integers are specified for MaxWidth)

		/// <summary>
		/// Constructor that adds this extender to the given container.
		/// </summary>
		/// <param name="container">Container to which this extender control will be added.</param>
		public PanelExtender(System.ComponentModel.IContainer container)
		{
			container.Add(this);
			InitializeComponent();
		}
		
		/// <summary>
		/// Default constructor.
		/// </summary>
		public PanelExtender()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			try
			{
				if( disposing && components != null )
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose( disposing );
			}
		}

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		#region IExtenderProvider implementation

		/// <summary>
		/// Determines if an object can be extended.
		/// </summary>
		/// <param name="extendee">Control that is a candidate for this extender.</param>
		/// <returns>True if the object can be extended, false otherwise.</returns>
		public bool CanExtend(object extendee)
		{
			if (extendee is Panel)
				return true; 
			else					
				return false;
		}

		/// <summary>
		/// Retrieves the max width to which the given panel has been sized.
		/// </summary>
		/// <param name="extendee">Panel candidate which has been sized.</param>
		/// <returns>The max width to which the panel has been sized.</returns>
		public int GetMaxWidth(object extendee)
		{
			// -1 is returned for any panel with no positive MaxWidth stored, so callers cannot
			// tell "never set" from "cleared by a value of zero or less".
			int maxwidth = -1;
			if (_panelMaxWidths.Contains(extendee))
				maxwidth = (int)_panelMaxWidths[extendee];
			return maxwidth;
		}

		/// <summary>
		/// Sets the max width property for a panel and specifies the panel's parent
		/// control as the listener for sizing evetns.
		/// </summary>
		/// <param name="extendee">The panel on which the property value should be set.</param>
		/// <param name="width">The width that the panel should be</param>
		public void SetMaxWidth(object extendee, int width)
		{
			// Zero or a negative width clears the cap; the panel's event hookups are left in place
			// but SetPanelWidth ignores a panel that is no longer in the table.
			if (width <= 0)
			{
				if (_panelMaxWidths.Contains(extendee))
					_panelMaxWidths.Remove(extendee);
			}
			else
			{
				// The cast throws InvalidCastException for a non-Panel, which CanExtend keeps the
				// designer from passing.
				Panel panel = (Panel)extendee;
				// A panel without a parent yet waits for ParentChanged; hooking now would have no
				// parent to listen to.
				if (panel.Parent == null)
				{
					// Add a listener for when the parent has been specified. (It hasn't been 
					// when the property is being initialized at design-time.)
					panel.ParentChanged += new EventHandler(Panel_ParentChanged);
				}
				else
				{
					// Each call with a positive width adds another pair of handlers to the parent,
					// so setting MaxWidth twice makes the parent resize the panel twice per event.
					ConnectToParentSizingEvents(panel);
				}

				// Stored after hooking events; a layout raised during hookup does not yet see this
				// panel in the table.
				_panelMaxWidths[extendee] = width;
			}
		}

		#endregion

		#region Private helper member functions

		/// <summary>
		/// Sets the panel's width according to the logic below.
		/// If exists, the appropriate max width property of the panel is retrieved.
		/// The panel's width is then set to 
		///		- the larger of the parent's width and the parent's auto scroll min size width,
		///		  if the parent is a scrollable control, or
		///		- the parent's width otherwise,
		///	and is finally limited to the max width.
		/// </summary>
		/// <param name="p">Panel whose size needs to be updated.</param>
		private void SetPanelWidth(Panel p)
		{
			if (_panelMaxWidths.Contains(p))
			{
				int currentWidth = p.Width;
				if (p.Parent != null)
				{
					if (p.Parent is ScrollableControl)
					{
						// A scrollable parent can be narrower than its scroll area; taking the
						// larger keeps the panel as wide as the scrolled content, e.g. a parent of
						// 300 with AutoScrollMinSize 500 gives 500 before the cap.
						p.Width = Math.Max(p.Parent.Width, ((ScrollableControl)p.Parent).AutoScrollMinSize.Width);
					}
					else
					{
						p.Width = p.Parent.Width;
					}
				}

				// The cap is applied last, so with a 500 width and MaxWidth 400 the panel ends at
				// 400.
				if (p.Width > (int)_panelMaxWidths[p])
					p.Width = (int)_panelMaxWidths[p];

				// Invalidate the parent so that the panel's contents (for instance a grid's
				// right border) are fully redrawn.

				if (p.Width != currentWidth)
					if (p.Parent != null)
						p.Parent.Invalidate();
			}
		}

		/// <summary>
		/// Hooks a given panel into the parent's sizing events.
		/// </summary>
		/// <param name="p">Panel object whose sizing is to be driven by the parent's sizing events.</param>
		private void ConnectToParentSizingEvents(Panel p)
		{
			if (p != null && p.Parent != null)
			{
				p.Parent.SizeChanged += new EventHandler(PanelParent_SizeChanged);
				p.Parent.Layout += new LayoutEventHandler(PanelParent_Layout);
			}
		}
		#endregion

		#region Event handlers

		/// <summary>
		/// This handler will get hit whenever the parent for a panel has been set.
		/// It will be specified as a listener for the sizing events of the
		/// parent.
		/// </summary>
		/// <param name="sender">Panel whose parent has just been set.</param>
		/// <param name="e">System's event args.</param>
		private void Panel_ParentChanged(object sender, EventArgs e)
		{
			ConnectToParentSizingEvents(sender as Panel);
		}

		/// <summary>
		/// Event handler that will be hooked up to a control's size-changed events.
		/// Goes through _panelMaxWidths, and goes through sizing all panels whose 
		/// max widths have been set and whose parent has been set to the sizing control
		/// passed in as 'sender'.
		/// </summary>
		/// <param name="sender">Control whose size has just changed.</param>
		/// <param name="e">System's event args.</param>
		private void PanelParent_SizeChanged(object sender, EventArgs e)
		{
			SizePanels(sender as Control);
		}

		/// <summary>
		/// Event handler that will be hooked up to a control's layout events.
		/// Goes through _panelMaxWidths, and goes through sizing all panels whose 
		/// max widths have been set and whose parent has been set to the layout 
		/// control passed in as 'sender'.
		/// </summary>
		/// <param name="sender">Control whose layout has just changed.</param>
		/// <param name="e">System's event args.</param>
		private void PanelParent_Layout(object sender, LayoutEventArgs e)
		{
			SizePanels(sender as Control);
		}

		/// <summary>
		/// Resizes panels whose max widths have been set and whose parent control
		/// is to the given distinguished parent control.
		/// </summary>
		/// <param name="parentControl">Control whose child containees are the ones we want to resize.</param>
		private void SizePanels(Control parentControl)
		{
			// Every capped panel is scanned on each event and only those whose parent is the
			// sender are resized, so one parent handler serves all of its capped panels.
			foreach (Panel p in _panelMaxWidths.Keys)
			{
				if (p.Parent == parentControl)
					SetPanelWidth(p);
			}
		}
		#endregion
	}
}
