using System;
using System.Drawing;

namespace Syncfusion.Windows.Forms.Tools
{
	/// <summary>
	/// SingleLineTabPanelRenderer is responsible for layout and display of the tabs and panel.
	/// </summary>
	public class SingleLineTabPanelRenderer : TabPanelRenderer
	{
		/// <summary>
		/// This is the offset used for drawing tab strip porition, in pixels.
		/// </summary>
		private float m_fScrollOffsetX = 0.0f;

		/// <summary>
		/// This member will cache the total preferred width required for all the tabs.
		/// This is updated often, especially before scroll operations, and things that affect size.
		/// </summary>
		private float m_fLastKnownPreferredWidth = -1;

		#region Implementation
		//note that the scroll offset is horizontal in nature, so when the alignment is up or down,
		//we have to scroll left and right, and when alignment is right or left, we have to scroll
		//top and down.We might have to apply rotation transforms during drawing to make this happen.

		private float padX = 0.0f;

		private float padY = 0.0f;

		/// <summary>
		/// Empty horizontal space. This area is used for making left most tab visible
		/// </summary>
		public float PadX
		{
			set
			{
				padX = value;
			}
			get
			{
				return padX;
			}
		}

		/// <summary>
		/// Anti aliasing space for TabStrip.
		/// </summary>
		public float PadY
		{
			set
			{
				padY = value;
			}
			get
			{
				return padY;
			}
		}
		#endregion


		/// <summary>
		/// Constructor
		/// </summary>
		public SingleLineTabPanelRenderer(ITabControl parent)
		{
			this.parent = parent;
		}


		/// <summary>
		/// Gets the scroll pixel offset value
		/// </summary>
		protected float ScrollOffsetX
		{
			get
			{
				return m_fScrollOffsetX;
			}
		}

		/// <summary>
		/// Gets the last known preferred width. 
		/// </summary>
		/// <value></value>
		protected float LastKnownPreferredWidth
		{
			get 
			{
				// -1 marks the cached width as stale; the base GetPreferredSize is expected to
				// refill it, since this getter returns the field unchanged afterwards.
				if(-1 == m_fLastKnownPreferredWidth)
				{
					GetPreferredSize(parent.GetGraphics());
				}
				return m_fLastKnownPreferredWidth; 
			}
			set 
			{ 
				m_fLastKnownPreferredWidth = value;
			}
		}
		/// <summary>
		/// Determine if this panel type host scrolling
		/// </summary>
		/// <returns>true if it hosts scrolling</returns>
		public override bool ScrollingSupported
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Determines if scrolling towards left is possible
		/// </summary>
		/// <returns>true if scrolling towards left is possible</returns>
		public override bool CanScrollLeft
		{
			get
			{
				bool isMirrored = this.GetIsMirroredForVerticalAlignment();

				if(isMirrored)
				{
					// Mirrored tabs run from the right edge, so "left" means revealing tabs
					// further along the row, the same test CanScrollRight uses unmirrored.
					return (m_fScrollOffsetX+this.tdbounds.Width < LastKnownPreferredWidth);
				}
				else
				{
					return( m_fScrollOffsetX > 0 );
				}
			}
		}

		/// <summary>
		/// Determines if scrolling towards right is possible
		/// </summary>
		/// <returns>true if scrolling towards right is possible</returns>
		public override bool CanScrollRight
		{
			get
			{
				bool isMirrored = this.GetIsMirroredForVerticalAlignment();

				if(isMirrored)
				{
					return (m_fScrollOffsetX > 0);
				}
				else
				{
					return ( m_fScrollOffsetX+ this.tdbounds.Width < LastKnownPreferredWidth);
				}

			}
		}

		/// <summary>
		/// Processes tab panel property changes
		/// </summary>
		/// <param name="sender">the tab panel data</param>
		/// <param name="e">the event args</param>
		protected override void TabPanel_PropertyChanged(ITabPanelData sender, TabPanelPropertyChangedEventArgs e)
		{
			// ShrinkToFit squeezes every tab into view, so any earlier scroll offset would only
			// push tabs off the strip.
			if( e.PropertyName == "SizeMode" && TabPanelData.SizeMode == TabSizeMode.ShrinkToFit)
			{
				this.m_fScrollOffsetX = 0;
			}
			base.TabPanel_PropertyChanged (sender, e);
		}

		/// <summary>
		/// Scrolls the tabs one step in the direction specified
		/// </summary>
		/// <param name="siIncrement">determines the increment of scrolling </param>
		/// <param name="sdPhysicalDirection">determines the direction of scrolling</param>
		public override void Scroll(ScrollIncrement siIncrement, ScrollDirection sdPhysicalDirection)
		{
			System.Windows.Forms.Control ctl = parent.GetControl();
			// Without a handle or while hidden there are no laid-out bounds to hit-test against,
			// so scrolling is skipped.
			if(!ctl.IsHandleCreated || ctl.Visible == false)
				return;

			ITabPanelData panelData = TabPanelData; 
			TabDataCollection tabCollection = panelData.TabsData; 
			int tabCount = tabCollection.Count; 
			if( 0 == tabCount)
				return;

			float fOldScroll = m_fScrollOffsetX;

			Graphics g = parent.GetGraphics();

			ITabDefaultProperties defaultExtender = TabRendererFactory.GetRegisteredExtender(panelData.TabStyle);
			SizeF overlapSize = defaultExtender.GetOverlapSize(panelData.TabSize);

			//Check if either the first item is the only item or the last item is the 
			//only item. Then scrolling is invalid and the tabs are already partially scrolled
			//so it is a good idea to bring it back so the entire tab is visible
			bool bScrollLastFirst = false;
			bool bScrollFirstFirst = false;
			// Mirroring swaps the logical direction, so every later test compares against
			// scrollDirection, not the physical direction.
			bool isMirrored = this.GetIsMirroredForVerticalAlignment();

			//when mirrored, the logical direction is the opposite of the physical one
			ScrollDirection scrollDirection = sdPhysicalDirection;
			if( isMirrored )
			{
				scrollDirection = ( sdPhysicalDirection != ScrollDirection.Left ) ? ScrollDirection.Left : ScrollDirection.Right;
			}

			// With one tab there is nothing to step to; the tab is just snapped fully into view at
			// one end.
			if(1 == tabCount)
			{
				if( ScrollDirection.Left == scrollDirection )
					bScrollFirstFirst = true;
				else
					bScrollLastFirst = true;
			}

			//Adding overlap size will not work because when the last tab is displayed,
			//actually it does not have an overlap. however, we should make it appear as
			//if there is overlap which makes it look beautiful
			float fbeginPoint = isMirrored ? tdbounds.Right - overlapSize.Width : tdbounds.Left + overlapSize.Width;

			PointF testpt = new PointF(fbeginPoint, tdbounds.Bottom-1);

			//get the leftmost visible tab
			int firstvisible = HitTestTabs(testpt, true);
			// A miss, such as a gap between tabs, falls back to the first tab.
			if( firstvisible == -1 )
				firstvisible = 0;

			//if we didn't hit any tabs, then it find the first tab and
			//scroll the whole first tab into view
			if( !bScrollFirstFirst && !bScrollLastFirst )
			{
				if(scrollDirection == ScrollDirection.Left && firstvisible == 0  )
				{
					bScrollFirstFirst = true;
				}
				if( ScrollDirection.Right == scrollDirection && tabCount - 1 == firstvisible )
				{
					bScrollLastFirst = true;
				}
			}
			// Past this check firstvisible is neither 0 when going left nor the last index when
			// going right, so firstvisible + nMask stays inside tabRenderers.
			if( !bScrollFirstFirst && !bScrollLastFirst )
			{
				if( ScrollIncrement.Step == siIncrement )
				{
					int nMask = ( scrollDirection == ScrollDirection.Left ) ? -1 : 1 ;
					ITabRenderer firstVisibleTabRenderer = (ITabRenderer)tabRenderers[ firstvisible + nMask ];
					RectangleF firstTabSize = firstVisibleTabRenderer.GetCurrentBounds();
					// The offset moves the neighbouring tab's leading edge onto the strip edge;
					// e.g. a tab starting 40 px right of tdbounds.Left adds 40 to the offset.
					float moveOffset = isMirrored ? 
						tdbounds.Right - firstTabSize.Right :
						firstTabSize.Left - tdbounds.Left;
					m_fScrollOffsetX += moveOffset;
				}
				else if( ScrollIncrement.Page == siIncrement )
				{
					if( scrollDirection == ScrollDirection.Left )
					{
						// A page left that would cross zero snaps to the start instead of leaving
						// a partial page.
						if( this.tdbounds.Width < m_fScrollOffsetX ) 
						{
							m_fScrollOffsetX -= this.tdbounds.Width ;
						}
						else
						{
							bScrollFirstFirst = true;
						}
					}
					else
					{
						// The tab under the far edge of the strip becomes the new leading tab;
						// with no hit the last tab is used.
						int nHitTestPageScrollIndex =  
							HitTestTabs(new PointF(isMirrored?tdbounds.Left:tdbounds.Right,tdbounds.Bottom-1), true);

						if( -1 == nHitTestPageScrollIndex )
						{
							nHitTestPageScrollIndex = TabPanelData.TabsData.Count - 1;
						}

						RectangleF lastTabSize = ((ITabRenderer)tabRenderers[nHitTestPageScrollIndex]).GetCurrentBounds();
						float moveOffset = isMirrored ? 
							tdbounds.Right - lastTabSize.Right :
							lastTabSize.Left - tdbounds.Left;
						m_fScrollOffsetX += moveOffset;
					}
				}
			}

			if( bScrollLastFirst )
			{
				// Brings the end of the row flush with the strip's far edge; this can be negative
				// when everything fits and is clamped just below.
				m_fScrollOffsetX = this.LastKnownPreferredWidth - this.tdbounds.Width;
			}
			else if( bScrollFirstFirst)
			{
				//else scroll the whole thing
				m_fScrollOffsetX = 0;
			}

			if( m_fScrollOffsetX < 0 )
				m_fScrollOffsetX = 0;

			//relocate the bounds based on the new scroll offset
			this.ComputeTabPositions( g );
			ValidateScrollOffset( false, false );

			// The Graphics came from the parent for this call only, so it is released here.
			g.Dispose();
			g = null;


			//if scrolling happened, let us notify the parent
			if( fOldScroll != m_fScrollOffsetX )
				parent.OnScrollPositionChanged();

			//redraw the tab strip
			parent.OnRepaint(Bounds);
		}

		/// <summary>
		/// Validates scroll offset so that we don't scroll beyond limits, and optionally make the selected
		/// tab visible. Also if the preferred width becomes valid with the new scroll position
		/// it will not change the scrollOffset variable.
		/// </summary>
		/// <param name="makeSelectedTabVisible">if true, then the selected tab is made visibile</param>
		/// <param name="invalidate">if true, then the portion of the tabs scrolled is invalidated </param>
		public override void ValidateScrollOffset(bool makeSelectedTabVisible, bool invalidate)
		{
			// Without a handle layout is only flagged for later; ShrinkToFit never scrolls, so
			// there is no offset to validate.
			if( !parent.GetControl().IsHandleCreated || TabPanelData.SizeMode == TabSizeMode.ShrinkToFit )
			{
				if( !parent.GetControl().IsHandleCreated )
				{
					SetNeedLayout( true );
				}
				return;
			}

			float fOldScroll = m_fScrollOffsetX;
			bool bOffsetsMoved = false;

			//Get this object to compute preferred width;
			Graphics g = parent.GetGraphics();

			// Scrolled past the end leaves empty space on the far side; pulling the offset back
			// fills it. E.g. offset 300, width 200, preferred 450 moves back by 50 to 250.
			if (( m_fScrollOffsetX + tdbounds.Width ) > LastKnownPreferredWidth)
			{
				// Determine by how much to scroll to the right so that all tabs are visible
				float scrollOffsetDelta = ( m_fScrollOffsetX + tdbounds.Width ) - LastKnownPreferredWidth;
				m_fScrollOffsetX -= scrollOffsetDelta;
				if( m_fScrollOffsetX < 0 )
				{
					m_fScrollOffsetX = 0;
				}
				ComputeTabPositions(g);
				bOffsetsMoved = true;
			}
			
			if( makeSelectedTabVisible && TabPanelData.SelectedIndex != -1 )
			{
				ComputeTabPositions(g);
				RectangleF selectedIndexBounds = ((ITabRenderer)tabRenderers[TabPanelData.SelectedIndex]).GetCurrentBounds();
				
				// Up to 10 px of each neighbouring tab is also brought into view so the selected
				// tab does not sit exactly on the edge.
				float trailingOffsetHang = 0.0f;
				float leadingOffsetHang = 0.0f;
				if( tabRenderers.Count >  TabPanelData.SelectedIndex + 1 )
				{
					trailingOffsetHang = ((ITabRenderer)tabRenderers[TabPanelData.SelectedIndex + 1]).GetCurrentBounds().Width;
					trailingOffsetHang = trailingOffsetHang < 10 ? trailingOffsetHang : 10;
				}
				if( TabPanelData.SelectedIndex - 1 >= 0 )
				{
					leadingOffsetHang = ((ITabRenderer)tabRenderers[TabPanelData.SelectedIndex-1]).GetCurrentBounds().Width;
					leadingOffsetHang = leadingOffsetHang < 10 ? leadingOffsetHang : 10;
				}

				bool isMirrored = this.GetIsMirroredForVerticalAlignment();

				if (isMirrored)
				{
					// When mirrored, the next tab lies on the left, so the hangs and later the
					// edge differences trade places.
					ExchangeFloats(ref trailingOffsetHang, ref leadingOffsetHang);
				}
				
				if( !tdbounds.Contains(selectedIndexBounds) )
				{
					// one of the two possible values will be < 0 (we know that)
					float rightDiff = selectedIndexBounds.Right - tdbounds.Right;
					float leftDiff = tdbounds.Left - selectedIndexBounds.Left;

					if (isMirrored)
					{
						ExchangeFloats(ref rightDiff, ref leftDiff);
					}


					bool scrollTowardsRight = true;					
					// The side needing the smaller move wins; a tab as wide as the strip or wider
					// always aligns its leading edge.
					if( Math.Abs(leftDiff) < Math.Abs(rightDiff) || (selectedIndexBounds.Width >= tdbounds.Width)) // scroll towards left.
					{
						scrollTowardsRight = false;
					}
					if( scrollTowardsRight ) // scroll towards right.
					{
						// Scroll offset values can potentially go negative and in such instance
						// we just clamp it to 0
						this.m_fScrollOffsetX += rightDiff + trailingOffsetHang;
					}
					else
					{
						// Scroll offset values can potentially go negative and in such instance
						// we just clamp it to 0
						this.m_fScrollOffsetX -= leftDiff + leadingOffsetHang;
					}

					// Both branches can overshoot past the start when the selected tab is near the
					// first one.
					if( m_fScrollOffsetX < 0 )
					{
						m_fScrollOffsetX = 0;
					}

					ComputeTabPositions(g);
					bOffsetsMoved = true;
				}

			}

			g.Dispose();

			//if scrolling happened, let us notify the parent
			if( fOldScroll != m_fScrollOffsetX )
				parent.OnScrollPositionChanged();

			//if invalidation is requested, and we have actually scrolled, this might not happen,
			//since all tabs are visible or this was called from a scrolling code
			if( invalidate )
			{
			    if(bOffsetsMoved)
			    {
					parent.OnRepaint(Bounds);
			    }
			}
		}

		/// <summary>
		/// Exchanges the given floats
		/// </summary>
		/// <param name="x">first float value to be exchanged</param>
		/// <param name="y">second float value to be exchanged</param>
		private static void ExchangeFloats(ref float x, ref float y)
		{
			float temp1 = y;
			y = x;
			x = temp1;
		}

		/// <summary>
		/// This just invalidates last computed preferred sizes, so that new tab 
		/// positions will be computed when the panel is drawn
		/// </summary>
		protected override void OnBoundsAffected()
		{
			SetNeedLayout( true );
			// Setting -1 makes the next LastKnownPreferredWidth read recompute the total width.
			LastKnownPreferredWidth = -1;
			base.OnBoundsAffected ();
		}

		/// <summary>
		/// Brings the selected tab into view, or defers it until the next layout
		/// </summary>
		protected override void OnSelectionChanged(int previousIndex, int currentIndex)
		{
			base.OnSelectionChanged (previousIndex, currentIndex);
			// During pending layout the bounds are stale, so the selection is only marked to be
			// brought to front later.
			if( NeedLayout )
			{
				this.bringSelectedTabToFront = true;
			}
			else
			{
				ValidateScrollOffset(true, true);
			}
		}

		/// <summary>
		/// Determine the x coordinate of where tabs would be drawn, one after the other. Calculates
		/// the scrolling offset if tab width > available width, and determines if that space is available in the
		/// panel
		/// </summary>
		/// <param name="g">graphics object used for arithmatic.</param>
		public override void ComputeTabPositions( Graphics g )
		{
			if(tabRenderers.Count <=0 )
				return;
			ITabPanelData panelData = TabPanelData; 
		

			bool bNeedsShrinking = false;
			SizeF shrinkSize ;
			if(  panelData.SizeMode == TabSizeMode.ShrinkToFit )
			{
				shrinkSize= GetPreferredSize(g);
				// Shrinking applies only when the row would overflow; otherwise tabs keep their
				// preferred widths.
				if( tdbounds.Width < shrinkSize.Width )
					bNeedsShrinking = true;
			}
			
			int hiddenTabCount =GetHiddenTabsCount();
			SizeF overlapSize = TabRendererFactory.GetRegisteredExtender( panelData.TabStyle ).GetOverlapSize( panelData.TabSize );
			bool isMirrored = this.GetIsMirroredForVerticalAlignment();

			//we will leave an extra half empty space so that the first will not hit the left edge in any case
			//besides the overlap is what matters
			float x = 0;

			if (isMirrored)
			{
				// The first tab starts half an overlap (rounded up) plus padX inside the near
				// edge, shifted back by the scroll offset; when mirrored it is measured from the
				// right edge.
				x = tdbounds.Right - (padX + (float)Math.Ceiling((double) overlapSize.Width/(double)2) - m_fScrollOffsetX);
			}
			else
			{
				x = tdbounds.X + ( padX + (float)Math.Ceiling((double) overlapSize.Width/(double)2) - m_fScrollOffsetX);
			}

			// Tabs are placed on whole pixels to keep edges crisp.
			float renderX = (float)Math.Round(x);
			
			float bottom = tdbounds.Bottom-1;
			//we will always reduce 1 pixel for the anti aliased outline
			float tabHeight = 0;
			if( panelData.SizeMode == TabSizeMode.Normal || panelData.SizeMode == TabSizeMode.FillToRight 
                || panelData.SizeMode == TabSizeMode.ShrinkToFit)
			{
				if( panelData.TabSize == Size.Empty )
				{
					tabHeight+= GetLargestHeight(g) ;
				}
				else
				{
					tabHeight+=panelData.TabSize.Height;
				}
			}
			else
			{
				tabHeight+=panelData.TabSize.Height ;
			}
			foreach(ITabRenderer tabRenderer in tabRenderers)
			{
				if( ShouldDrawVisible(tabRenderer.TabData) )
				{
					SizeF pt = new SizeF(0,0);

					if( panelData.SizeMode == TabSizeMode.Normal || panelData.SizeMode == TabSizeMode.FillToRight 
                         || panelData.SizeMode == TabSizeMode.ShrinkToFit)
					{
						pt= tabRenderer.GetPreferredSize(g);
					}
					else if( panelData.SizeMode == TabSizeMode.Fixed )
					{
						pt = panelData.TabSize;
					}

					float ingap = panelData.TabGap;
					if( bNeedsShrinking )
					{
						int tabCountToUseForComputation = panelData.TabsData.Count - hiddenTabCount;
						//we will get the base division for this many tabs
						//and then we will impose a maximum of 10% space for each tab
						float pieceOfWidth = (tdbounds.Width-padX)/tabCountToUseForComputation;

						//the tab is so wide that the gap is 1/10 of total width
						float pieceOfTab = pieceOfWidth/10;
						// The gap is capped at a tenth of each tab's share; e.g. 500 px for 5 tabs
						// gives 100 px shares and at most a 10 px gap.
						if( pieceOfTab < ingap )
							ingap = pieceOfTab;

						//modify the tab width to match with the total width
						pt.Width = ( tdbounds.Width-padX - ( tabCountToUseForComputation-1) * ingap )/tabCountToUseForComputation - 1;
					}
					tabRenderer.Visible = true;

					//we will leave an extra half empty space so that the first will not hit the left edge in any case
					//besides the overlap is what matters
					if (isMirrored)
					{
						// Mirrored tabs grow leftwards, so the left edge is found by subtracting
						// the width first.
						renderX = renderX - pt.Width;
					}
                    
					// Tabs are bottom-aligned to the strip, one pixel above its bottom for the
					// anti-aliased outline.
					RectangleF temp = new RectangleF( renderX, bottom  - tabHeight + 1 , pt.Width, tabHeight );
					tabRenderer.Bounds = temp;
					tabRenderer.TabAlignment = panelData.Alignment;

					//we leave the tab gap between the tabs
					if (isMirrored)
					{
						renderX = renderX - ingap;
					}
					else
					{
						renderX += pt.Width + ingap;
					}
				}
				else
				{
					tabRenderer.Visible = false;
					tabRenderer.Bounds = RectangleF.Empty;
				}
			}
		}
		
		/// <summary>
		/// get the preferred size of all the tabs, by adding the preferred size of each tab
		/// and adding the empty space between the tabs, and the empty space for the panel
		/// </summary>
		/// <param name="g">the graphics object used for calculation</param>
		/// <returns></returns>
		protected SizeF GetPreferredSize(Graphics g)
		{
			SizeF result = SizeF.Empty;
			GetPreferredSize( g, ref result );
			return result;
		}
	}
}
