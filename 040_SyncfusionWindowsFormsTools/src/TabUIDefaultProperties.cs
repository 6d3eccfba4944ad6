using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Syncfusion.Windows.Forms.Tools
{
	/// <summary>
	/// this class defines the defaults for the Normal Tab Style
	/// </summary>
	public class TabUIDefaultProperties : ITabDefaultProperties
	{
		/// <summary>
		/// determines if the tab is drawn using left to right ( as in normal whidbey drawing )
		/// 
		/// Console version of whidbey draws top to bottom instead of left to right.
		/// </summary>
		public virtual bool DrawLeftToRight
		{
			get { return true; }
		}

		/// <summary>
		/// gets the default tab panel background color for this tab style
		/// </summary>
		/// <param name="panelData">the tab panel data</param>
		/// <param name="tabControl">the tab control containing the panel</param>
		/// <returns>the default tab panel background color for this tab style</returns>
		public virtual Color DefaultTabPanelBackgroundColor(ITabPanelData panelData, ITabControl tabControl)
		{
			return tabControl.GetControl().BackColor;
		}

		/// <summary>
		/// the default tab foreground color for this tab style
		/// </summary>
		/// <param name="panelData">the tab panel data</param>
		/// <param name="tabControl">the tab control containing the panel</param>
		/// <returns>the default tab foreground color for this tab style</returns>
		public virtual Color DefaultTabForeColor(ITabPanelData panelData, ITabControl tabControl)
		{
			return SystemColors.WindowText;
		}

		/// <summary>
		/// the default active tab color for this tab style
		/// </summary>
		/// <param name="panelData">the tab panel data</param>
		/// <param name="tabControl">the tab control containing the panel</param>
		/// <returns>the default active tab color for this tab style</returns>
		public virtual Color DefaultActiveTabColor(ITabPanelData panelData, ITabControl tabControl)
		{
			return tabControl.GetControl().BackColor;
		}

		/// <summary>
		/// the default inactive tab color for this tab style
		/// </summary>
		/// <param name="panelData">the tab panel data</param>
		/// <param name="tabControl">the tab control containing the panel</param>
		/// <returns>the default inactive tab color for this tab style</returns>
		public virtual Color DefaultInactiveTabColor(ITabPanelData panelData, ITabControl tabControl)
		{
			return tabControl.GetControl().BackColor;
		}

		/// <summary>
		/// the default border color for the fixed single border style
		/// </summary>
		/// <param name="panelData">the tab panel data</param>
		/// <param name="tabControl">the tab control containing the panel</param>
		/// <returns>the default border color for the fixed single border style</returns>
		public virtual Color DefaultFixedSingleBorderColor(ITabPanelData panelData, ITabControl tabControl)
		{
			return SystemColors.WindowText;
		}

		/// <summary>
		/// the default font for the tab
		/// </summary>
		/// <param name="panelData">the tab panel data</param>
		/// <param name="tabControl">the tab control containing the panel</param>
		/// <returns>the default font for the tab</returns>
		public virtual Font DefaultTabPanelFont(ITabPanelData panelData, ITabControl tabControl)
		{
			return tabControl.GetControl().Font;
		}

		/// <summary>
		/// gets the default inactive tab font for the tab
		/// </summary>
		/// <param name="panelData">the tab panel data</param>
		/// <param name="tabControl">the tab control containing the panel</param>
		/// <returns></returns>
		public virtual Font DefaultInactiveTabFont(ITabPanelData panelData, ITabControl tabControl)
		{
			// A font set on the panel wins over the control's font.
			if( panelData.Font != null )
			{
				return panelData.Font;
			}

			return DefaultTabPanelFont( panelData,tabControl);
		}

		/// <summary>
		/// gets the default active tab font for the tab
		/// </summary>
		/// <param name="panelData">the tab panel data</param>
		/// <param name="tabControl">the tab control containing the panel</param>
		/// <returns>the default active tab font for the tab</returns>
		public virtual Font DefaultActiveTabFont(ITabPanelData panelData, ITabControl tabControl)
		{
			// Active and inactive tabs share a font in this style.
			return DefaultInactiveTabFont( panelData,tabControl);
		}

		/// <summary>
		/// gets the overlap size
		/// </summary>
		/// <param name="tabSize">the size of the tab</param>
		/// <returns>the overlap size by default</returns>
		public virtual SizeF GetOverlapSize(SizeF tabSize)
		{
			// The plain style draws tabs side by side with no overlap.
			return new SizeF(0,0);
		}

		/// <summary>
		/// determines if this tab style show in the design mode of control
		/// </summary>
		public virtual bool ShowInDesignMode
		{
			get {return true;}
		}

		/// <summary>
		/// Paints the background of panel.if the BackColor is different from the design BackColor
		/// Then Fill it with new BackColor.
		/// </summary>
		/// <param name="tabControl">The tab control containing the panel</param>
		/// <param name="g">the Graphics class</param>
		/// <param name="bgColor">the background color</param>
		/// <param name="bounds">the bounds of the panel</param>
		public virtual void OnPaintPanelBackground(ITabControl tabControl, Graphics g,Color bgColor, Rectangle bounds)
		{
			// Only a colour differing from the control's BackColor is filled; otherwise the
			// control's own background is left as is.
			if(tabControl.GetControl().BackColor != bgColor)
			{
				g.FillRectangle(new SolidBrush(bgColor),bounds);
			}
		}
		/// <summary>
		/// Determines the colors for painting the panel
		/// </summary>
		/// <returns>True , if the background is solid.</returns>
		public virtual bool IsBackgroundSolid()
		{
			return true;
		}
	}
}
