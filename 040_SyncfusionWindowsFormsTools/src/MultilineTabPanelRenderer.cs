using System;
using System.Drawing;
using System.Collections;
using Syncfusion.Collections;

namespace Syncfusion.Windows.Forms.Tools
{
	/// <summary>
	/// Lays out the tabs of a panel in multiple lines.
	/// </summary>
	public class MultilineTabPanelRenderer : TabPanelRenderer
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public MultilineTabPanelRenderer(ITabControl parent)
		{
			this.parent = parent;
		}

		/// <summary>
		/// Both tabs may have moved rows, so the whole panel is repainted rather than the two tabs.
		/// </summary>
		protected override void InvalidateTabs( int tab1 ,int tab2)
		{
			parent.OnRepaint(Bounds);
		}


		/// <summary>
		/// Determines the minimum width required for a multi-line tab panel
		/// </summary>
		/// <param name="g">Graphics object used for calculations</param>
		/// <returns>the minimum width required to acommodate all tabs in this panel</returns>
		protected float GetMinimumWidth(Graphics g)
		{
			float minResult = 0;
			if( tabRenderers.Count > 0 )
			{
				// Get the width of the longest tab
				float width;
				foreach(ITabRenderer tabRenderer in tabRenderers)
				{
					if( ShouldDrawVisible(tabRenderer.TabData) )
					{
						width = tabRenderer.GetPreferredSize(g).Width;
						if( minResult < width)
						{
							minResult = width;
						}
					}
				}
				// One overlap width is added so the widest tab still fits with its overlaps.
				minResult += TabRendererFactory.GetRegisteredExtender( TabPanelData.TabStyle ).GetOverlapSize( TabPanelData.TabSize ).Width;
			}
			return minResult;
		}

		/// <summary>
		/// Determine the x coordinate of where tabs would be drawn, one after the other. 
		/// Calculates the scrolling offset if tab width > available width, and determines if 
		/// that space is available in the panel
		/// </summary>
		/// <param name="g">graphics object used for arithmatic.</param>
		public override void ComputeTabPositions( Graphics g )
		{
			if( tabRenderers.Count <= 0 )
			{
				return;
			}

			//key is tab renderer object
			//value is rectangle for bounds
			Hashtable boundsList = new Hashtable();
			Syncfusion.Collections.ArrayListExt emptySpaceInEachLine = new ArrayListExt();

			ITabPanelData panelData = TabPanelData; 
			float x, right, bottom;
			SizeF overlapSize = TabRendererFactory.GetRegisteredExtender( panelData.TabStyle ).GetOverlapSize( panelData.TabSize );
			// Half the overlap, rounded up, is kept on each side so edge tabs are not clipped.
			float leftMargin = (float) Math.Ceiling((float)overlapSize.Width/2);
			right = tdbounds.Width - leftMargin;
			x = leftMargin;
			float tabHeight = 0;
			if( panelData.SizeMode == TabSizeMode.Normal || panelData.SizeMode == TabSizeMode.FillToRight )
			{
				if( panelData.TabSize == Size.Empty )
				{
					tabHeight = GetLargestHeight(g) ;
				}
				else
				{
					tabHeight = panelData.TabSize.Height ;
				}
			}
			else
			{
				tabHeight = panelData.TabSize.Height ;
			}
			bottom = tdbounds.Bottom - tabHeight;
			// The first tab is placed before the loop so that a row never starts empty.
			ITabRenderer tabRenderer = (ITabRenderer)tabRenderers[0];
			float width = 0;
			bool isMirrored = this.GetIsMirroredForVerticalAlignment();


			if( ShouldDrawVisible(tabRenderer.TabData) )
			{
				if( panelData.SizeMode == TabSizeMode.Normal || panelData.SizeMode == TabSizeMode.FillToRight )
				{
					width = tabRenderer.GetPreferredSize(g).Width;
				}
				else 
				{
					width = panelData.TabSize.Width;
				}

				float offsetX = tdbounds.Left + x;
				if (isMirrored)
				{
					offsetX = tdbounds.Right - x - width;
				}
 
				boundsList[tabRenderer] = new RectangleF(offsetX,bottom,width, tabHeight);
				x += width;
			}
			else
			{
				boundsList[tabRenderer] = RectangleF.Empty;
			}

            ArrayListExt multiLineTabs = new ArrayListExt();
			multiLineTabs.Add( new ArrayList() );
			int currentLine = 0;
			((ArrayList)(multiLineTabs[currentLine])).Add( tabRenderers[0] );
			
			for(int i = 1;i < tabRenderers.Count;i++)
			{
				tabRenderer = (ITabRenderer)tabRenderers[i];

				if( ShouldDrawVisible(tabRenderer.TabData) )
				{
					if( panelData.SizeMode == TabSizeMode.Normal || panelData.SizeMode == TabSizeMode.FillToRight )
					{
						width = tabRenderer.GetPreferredSize(g).Width;
					}
					else 
					{
						width = panelData.TabSize.Width;
					}

					// A tab that would pass the right margin starts a new row above; its leftover
					// space is recorded per row.
					if( width + x > right )
					{
						((ArrayList)multiLineTabs).Add( new ArrayList() );
						currentLine++;

						// Calculate empty space at right
						emptySpaceInEachLine.Add( right - x);

						// Rows overlap by one pixel so adjacent borders share a line.
						bottom -= tabHeight-1;
						x = leftMargin;
					}

					((ArrayList)(multiLineTabs[currentLine])).Add( tabRenderers[i] );

					float offsetX = tdbounds.Left + x;

					if (isMirrored)
					{
						offsetX = tdbounds.Right - x - width;
					}

					boundsList[tabRenderer] = new RectangleF(offsetX,bottom,width,tabHeight);
					x += width;
				}
				else
				{
					boundsList[tabRenderer] = RectangleF.Empty;
					((ArrayList)(multiLineTabs[currentLine])).Add( tabRenderers[i] );
				}
			}

			// Take care of the remaining empty space for last line of tabs
			emptySpaceInEachLine.Add( right - x );

            ArrayList renderersToPass = tabRenderers;

			// Lets keep the selected tab always in Front and bottom most line
			if( TabPanelData.KeepSelectedTabInFrontRow )
			{
				// The selected row is moved first so it is laid out as the bottom row, next to the
				// panel.
				renderersToPass = AdjustRenderersToMoveSelectedIndexToFront( multiLineTabs, TabPanelData.SelectedIndex, emptySpaceInEachLine );
			}

			int rowCount = 0;
			float maxHeight = tabHeight;
			float maxWidth = tdbounds.Width-leftMargin; 

			x = leftMargin;
			bottom = tdbounds.Bottom - maxHeight;
	
			for(int i = 0;i < renderersToPass.Count;i++)
			{
				tabRenderer = (ITabRenderer)renderersToPass[i];

				if( ShouldDrawVisible(tabRenderer.TabData) )
				{
					width = ((RectangleF)boundsList[tabRenderer]).Width;
					// In FillToRight a single tab wider than the row is cut to the row width.
					if( panelData.SizeMode == TabSizeMode.FillToRight && 
						( width + leftMargin > maxWidth ) ) 
					{
						width = maxWidth-leftMargin;
					}

					// x > leftMargin keeps an over-wide tab on the current row instead of wrapping
					// forever.
					if( x + width > maxWidth && x > leftMargin )
					{
						bottom -= maxHeight - 1;
						x = leftMargin;
						rowCount++;
					}
					
					if( emptySpaceInEachLine.Count > 1 && panelData.SizeMode == TabSizeMode.FillToRight )
					{	
						// Each tab gets its share of the row's leftover space, proportional to its
						// width; e.g. a 100 px tab in a row with 300 px used and 60 px empty grows
						// by 20.
						float emptyWidth = (float) emptySpaceInEachLine[rowCount];
                        if( emptyWidth >= 0 )
                            width += (float) Math.Round(width / ( maxWidth - emptyWidth - leftMargin ) * emptyWidth);
						else
							width = maxWidth-leftMargin;
					} 
					float offsetX = tdbounds.Left + x;
					if (isMirrored)
					{
						offsetX = tdbounds.Right - x - width;
					}
					tabRenderer.Bounds = new RectangleF(offsetX,bottom,width,tabHeight);
					tabRenderer.TabAlignment = panelData.Alignment;

					x += width ;
					tabRenderer.Visible = true;
				}
				else
				{
					tabRenderer.Bounds = RectangleF.Empty;
					tabRenderer.Visible = false;
				}
			}
		}

		/// <summary>
		/// Does some rearrangement to always keep the selected tab in the top-most line
		/// </summary>
		/// <param name="renderers2D">two-dimentional array list containing multiline tab bands</param>
		/// <param name="selectedIndex">selected index of the tab</param>
		/// <returns>flattened single dimentional array list containing all renderers with selected renderer as the first one</returns>
		private ArrayList AdjustRenderersToMoveSelectedIndexToFront( ArrayListExt renderers2D, int selectedIndex, ArrayListExt emptySpaceInEachLine )
		{
			int currentLine = -1;
			bool found = false;
			int total = 0;
			int tabRowToMove = -1;

			// Counts tabs row by row until the running total passes selectedIndex, the row holding
			// the selected tab.
			while( !found || renderers2D.Count <= currentLine )
			{
				currentLine++;

				total += ((ArrayList)renderers2D[currentLine]).Count;
				if( selectedIndex < total )
				{
					found = true;
					tabRowToMove = currentLine ;
					break;
				}
			}

			if( tabRowToMove != -1 )
			{
				if( tabRowToMove == 0 )
				{
					// Already the first row, so the original order is kept.
					return tabRenderers;
				}
				else
				{
					// The row and its empty-space entry move together so the FillToRight space
					// lookup still matches each row.
					renderers2D.Move( tabRowToMove, 0, 1 );
					emptySpaceInEachLine.Move( tabRowToMove, 0, 1 );
					ArrayList linearRenderers = new ArrayList();
					foreach(ArrayList list in renderers2D )
					{
						foreach(ITabRenderer renderer in list )
						{
							linearRenderers.Add( renderer );
						}
					}
					return linearRenderers;
				}
			}
			return null;
		}
	}
}
