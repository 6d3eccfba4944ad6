/*
 * Shows wizard steps as a two-level clickable tree and reports user clicks as link indexes. The
 * host assigns NavigationLinks, which subscribes to each link's status and text changes, then
 * calls CreateNavigationTree to build the nodes and SetActiveLink to highlight the current step.
 * Each leaf node's Tag holds its index in NavigationLinks. That index is the shared key for click
 * handling, hover coloring and link updates, while group nodes carry no Tag. Clicks become
 * LinkClicked calls with an index, or -1 when no single step applies.
 */
namespace Sage.Windows.Forms.Controls.WizardComponent
{
	using Syncfusion.Windows.Forms.Tools;
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using Sage.Business.CRE;

	/// <summary>
	/// Kept out of design-time views and the toolbox.
	/// </summary>
	[DesignTimeVisible(false)]
	[ToolboxItem(false)]
	public sealed class WizardNavigationBar : UserControl
	{
		#region ERROR MSG

		private const string PANEL_CONDITION_FAILED_ERR	= "A Panel type of object is expected, condition failed.";

		#endregion

		#region CONSTANTS

		private const int LINK_TEXT_WIDTH			= 20;
		private const int SUB_LINK_TEXT_WIDTH		= 17;
		private const int LINK_POSITION_OFFSET		= 14;
		private const int SUB_LINK_POSITION_OFFSET	= 4;
		private const int LINK_HEIGHT				= 16;
		private const int SUB_LINK_X_POS			= 9;

		#endregion

		#region VARIABLES

		private Panel		 pnlTopBuffer;
		private Panel		 pnlLeftBuffer;
		private Panel        pnlLinksHost;
		private TreeViewAdv  trvNavigationLinks;
		
		/// <summary>
		/// Index last passed to SetActiveLink; hover and reset coloring leave the leaf with this
		/// Tag untouched.
		/// </summary>
		private int			  _iCurrentSelectedNode;
		private ImageList	 imgList;
		private Panel        pnlBottomBuffer;
		private Panel        pnlRightBuffer;
		private IContainer   components;
		private Label        lblSteps;
		#endregion

		#region Events

		/// <summary>
		/// Raised with an index into NavigationLinks, or with -1 when a click lands off any link,
		/// on a disabled node, or on an already expanded group.
		/// </summary>
		public event WizardNavigationBarEventHandler LinkClicked;

		#endregion

		#region Properties

		private NavigationLinkCollection _lstNavigationLinks	= null;
		private int						 _nLinkWidth			= 0;
		#endregion

		#region CONSTRUCTOR

		public WizardNavigationBar()
		{
			InitializeComponent();

			// Read after InitializeComponent so the panel already has its designer width (231).
			this._nLinkWidth	= this.pnlLinksHost.Width;
		}

		#endregion

		public NavigationLinkCollection	NavigationLinks
		{
			set
			{
				this._lstNavigationLinks = value;
				// Subscribes to every link in the assigned collection so enable and text changes
				// update the tree; Dispose unsubscribes from whichever collection is current at
				// that time.
				this.RegisterUnregisterNavigationObjectEvents(true);
			}
			get
			{
				return this._lstNavigationLinks;
			}
		}

		/// <summary>
		/// Adds top-level nodes in collection order to whatever the tree already holds: each plain
		/// link becomes a leaf, and the first link of a sub-level group becomes a parent node
		/// holding the group's links. Example: links A, B (sub of P), C (sub of P), D give A[0],
		/// P{B[1], C[2]}, D[3], with Tag indexes in brackets.
		/// </summary>
		public void	CreateNavigationTree()
		{
			if (null == this.NavigationLinks)
				return;
			
			String			 strSubLev			= "";
			NavigationLink   navLink			= null;
			bool			 bNestedLink		= false;
            int				 nSize				= this.NavigationLinks.Count;
			TreeNodeAdv		 tnNode;

			for (int iPos = 0; iPos < nSize; ++iPos)
			{
				navLink
					= this.NavigationLinks[ iPos ]; 
				// A new top-level node is needed unless this link continues the group already
				// emitted; in the example, C matches the open group P and is skipped because
				// GenerateSubLinks already added it.
				if ((false == bNestedLink)
					|| (false == navLink.SubLevelElement)
					|| ( strSubLev != navLink.ParentLinkText ))
				{
					// Entering a group records its parent text; a plain link ends the group.
					if (true == (bNestedLink = navLink.SubLevelElement))
						strSubLev = navLink.ParentLinkText;
						
					tnNode
						= new TreeNodeAdv();
					this.trvNavigationLinks.Nodes.Add(tnNode);

					if (navLink.SubLevelElement)
					{
						this.GenerateSubLinks(strSubLev, tnNode);
						tnNode.Text
							= GlobalUtilities.ReplaceCustomTokens(navLink.ParentLinkText);
					}
					else
					{
						tnNode.Text
							= GlobalUtilities.ReplaceCustomTokens(navLink.LinkText);

						// Only leaves get a Tag, which is why the handlers check HasChildren
						// before casting Tag.
						tnNode.Tag
							= iPos;
					}
				
					tnNode.CollapseAll();
				}
			}
		}

		/// <summary>
		/// Collapses the whole tree, repaints every leaf through ChangeLinkAppearance and
		/// re-expands only the group containing the match. The index is stored so hover effects do
		/// not recolor that leaf.
		/// </summary>
		public void	SetActiveLink(int nNewLinkIndex)
		{
			bool bUnsetVert		= false;	

			this._iCurrentSelectedNode
				= nNewLinkIndex;

			this.trvNavigationLinks.CollapseAll();
			
			foreach (TreeNodeAdv tnNode in this.trvNavigationLinks.Nodes)
			{
				if (true == tnNode.HasChildren) 
				{
					//need to call twice for opening of parent when
					//child is active using setActiveLink()...
					bUnsetVert
						= false;
					tnNode.LeftImageIndices = new int[]{ 0 }; // Set vertical ^ to v on Step 1 when tree is collapsed
					foreach (TreeNodeAdv node in tnNode.Nodes)
					{
						bUnsetVert
							= this.ChangeLinkAppearance(node, nNewLinkIndex);
						// A group expands when one of its children matched and it is not already
						// open.
						if (true == bUnsetVert && false == tnNode.Expanded)
							tnNode.Expand();
					}
				}
				else
				{
					this.ChangeLinkAppearance(tnNode, nNewLinkIndex);
				}
			}
		}

		/// <summary>
		/// Adds as children every sub-level link anywhere in the collection whose ParentLinkText
		/// equals sParentLink, tagging each with its collection index.
		/// </summary>
		private void GenerateSubLinks( string		sParentLink,
									   TreeNodeAdv	trvNode )
		{
			NavigationLink	 navLink				= null;
			int				 nSize					= this.NavigationLinks.Count;
			TreeNodeAdv		 tnSubNode;

			for (int ix = 0; ix < nSize; ++ix)
			{
				navLink
						= this.NavigationLinks[ ix ];   
                        
				if (navLink.ParentLinkText == (sParentLink)
					&& (true == navLink.SubLevelElement))
				{
					tnSubNode
						= new TreeNodeAdv(GlobalUtilities.ReplaceCustomTokens(navLink.LinkText));
					trvNode.Nodes.Add(tnSubNode);
					
					tnSubNode.Tag
						= ix;
				}
			}
		}
		/// <summary>
		/// Hide appearance of popup window
		/// </summary>
		private void HidePopup() 
		{
			try 
			{
				// The popup is hidden only when the tooltip, its host and a showing popup all
				// exist; any exception is swallowed.
				if (null != this.trvNavigationLinks && null != this.trvNavigationLinks.ToolTipControl
					&& null != this.trvNavigationLinks.ToolTipControl.PopupHost && 
					this.trvNavigationLinks.ToolTipControl.PopupHost.IsShowing()) 
				{
					this.trvNavigationLinks.ToolTipControl.PopupHost.HidePopup();
				}
			} 
			catch 
			{

			}
		}
		/// <summary>
		/// RegisterUnregisterNavigationObjectEvents
		/// </summary>
		private void RegisterUnregisterNavigationObjectEvents(bool bRegister)
		{
			// A null collection does nothing. Registering and unregistering use the same handler
			// method, so removal matches the delegates added earlier. Text changes also go to
			// OnLinkStatusChanged, which refreshes both text and enabled state.
			if (null != this.NavigationLinks)
			{
				// Register or Unregister object events in order to manipulate latter.
				for (int iLnkPos = 0; iLnkPos < this.NavigationLinks.Count; ++iLnkPos)
				{
					// Register.
					if (bRegister)
					{
						this.NavigationLinks[iLnkPos].LinkStatusChanged 
							+= new NavigationLinkStatusEventHandler(this.OnLinkStatusChanged);

						this.NavigationLinks[iLnkPos].LinkTextChanged
							+= new NavigationLinkTextChangedEventHandler(this.OnLinkStatusChanged);
					}// IF-THEN (register eventHandlers).
					// Unregister.
					else
					{
						this.NavigationLinks[iLnkPos].LinkStatusChanged 
							-= new NavigationLinkStatusEventHandler(this.OnLinkStatusChanged);

						this.NavigationLinks[iLnkPos].LinkTextChanged
							-= new NavigationLinkTextChangedEventHandler(this.OnLinkStatusChanged);
					}// ELSE (Unregister eventHandlers).
				}// FOR (each link in the NavigationLinks.
			}// IF (we have NavigationLinks).
		}
		/// <summary>
		/// ChangeLinkAppearance
		/// </summary>
		private bool ChangeLinkAppearance(TreeNodeAdv trvNode,
										  int		  nNewLinkIndex)
		{
			// Returns true only when the node's Tag equals nNewLinkIndex; that node turns blue,
			// expands and shows image 1, while any other turns gray with image 0. A missing or
			// non-int Tag throws into the catch and counts as no match.
			int iTgIdx;
			bool bChanged=false;
			
			try
			{
				iTgIdx	= (int)trvNode.Tag;
				if( iTgIdx == nNewLinkIndex)
				{
					trvNode.TextColor = Color.FromArgb(39, 104, 163);
					trvNode.Expand();
					trvNode.LeftImageIndices = new int[]{ 1 }; // Changes v to ^ on expanding tree
					bChanged	= true;
				}
				else
				{
					trvNode.TextColor = (Color.FromArgb(82, 77, 73));
					trvNode.LeftImageIndices = new int[]{ 0 };  // Changes ^ to v on collapsing tree
				}
			}
			catch
			{
				bChanged	= false;
			}

			return bChanged;
		}

		/// <summary>
		/// Restores the default gray on every group node and on every leaf except the selected one,
		/// undoing hover highlighting; any exception is ignored.
		/// </summary>
		private void ResetLinkColor()
		{
			try
			{
				foreach (TreeNodeAdv tnNode in this.trvNavigationLinks.Nodes)
				{
					if (true == tnNode.HasChildren)
					{
						tnNode.TextColor = (Color.FromArgb(82, 77, 73));
						foreach (TreeNodeAdv node in tnNode.Nodes)
						{
							if (this._iCurrentSelectedNode != (int) node.Tag)
								node.TextColor = (Color.FromArgb(82, 77, 73));
						}
					}
					else
					{
						if (this._iCurrentSelectedNode != (int) tnNode.Tag)
							tnNode.TextColor = (Color.FromArgb(82, 77, 73));
					}
				}
			}
			catch (Exception)
			{
			}
		}
		//#################################################################################

		#region Event Handling

		/// <summary>
		/// A link was clicked by the user.
		/// </summary>
		/// <param name="sender">Who invoked the event.</param>
		/// <param name="e">Supplies arguments for generic events.</param>
		private void OnLinkClicked(object sender, EventArgs e)
		{
			// Both the tree's and its tooltip's Click are wired here; only a TreeViewAdv sender
			// proceeds.
			if (sender is TreeViewAdv)
			{
				// Hit-tests the last mouse position; null when the click missed every node.
				TreeNodeAdv tnNode = this.trvNavigationLinks.PointToNode(this.trvNavigationLinks.LastMousePositionToClient());
				if (null != tnNode && tnNode.Enabled)
				{
					if (null != this.LinkClicked)
					{
						int iElementIndex=0;
						// A collapsed group selects its first enabled child; for P{B[1] disabled,
						// C[2]} this raises LinkClicked(2). If no child is enabled, nothing is
						// raised.
						if (true == tnNode.HasChildren)
						{
							if (false == tnNode.Expanded)
							{
								foreach (TreeNodeAdv node in tnNode.Nodes)
								{
									if (true == node.Enabled)
									{
										iElementIndex = (int) node.Tag;
										this.LinkClicked(iElementIndex); // Change selected link.
										break;
									}
								}
							}
							else
							{
								// Clicking an already expanded group reports -1.
								this.LinkClicked(-1);
								return;
							}
						}
						else
						{
							iElementIndex = (int) tnNode.Tag;
							this.LinkClicked(iElementIndex); // Change selected link.
							return;
						}	
					}// IF (we have delegates registered to this event).
				}// IF (We've clicked on a link and it's enable).
				else
				{
					// Empty area and disabled nodes both report -1.
					if (null != this.LinkClicked)
						this.LinkClicked(-1);// We've clicked in the client area but not over a link.	
				}
			}// IF (we've clicked on the tree).
		}
		//#################################################################################
		private void OnMouseHover(object sender, EventArgs e)
		{
			// Clears any earlier highlight before coloring the node now under the pointer.
			this.ResetLinkColor();
			
			TreeNodeAdv tnNode = this.trvNavigationLinks.PointToNode(this.trvNavigationLinks.LastMousePositionToClient());
			bool bSelected = false;
			try
			{
				// Throws when no node is hit or a group node has no Tag; the catch leaves
				// bSelected false.
				bSelected = this._iCurrentSelectedNode == (int)tnNode.Tag;
			}
			catch{}

			if (null != tnNode && tnNode.Enabled && !bSelected)
			{
				// A popup showing another node's text is hidden before this node is highlighted.
				if (tnNode.Text != this.trvNavigationLinks.ToolTipControl.Text) 
				{
					this.HidePopup();
				}
				// Enabled, unselected nodes, group nodes included, turn green with a hand cursor;
				// anything else gets the default cursor.
				tnNode.TextColor = Color.FromArgb(127, 163, 0);
				this.trvNavigationLinks.Cursor = Cursors.Hand;
				return;
			}
			this.trvNavigationLinks.Cursor = Cursors.Default;
		}
		//#################################################################################
		private void OnMouseLeave(object sender, EventArgs e)
		{
			this.ResetLinkColor();
		}

		private void OnPopup(object sender, EventArgs e) 
		{
			Point popupPosition = this.trvNavigationLinks.ToolTipControl.PopupHost.Location;
			// Moves every tooltip popup 19 pixels below the position where it opens.
			this.trvNavigationLinks.ToolTipControl.PopupHost.Location = new Point(popupPosition.X,popupPosition.Y + 19);
		}
		//#################################################################################
		 
		/// <summary>
		/// use for prevent show tooltip above navigation button (move tooltip one row down)
		/// </summary>
		private void OnBuffer_MouseHover(object sender, EventArgs e) 
		{
			this.HidePopup();
		}
		/// <summary>
		/// use for when mouse move over toolstrip area - will hide any showing tooltip's bubbles
		/// </summary>
		private void OnBuffer_MouseLeave(object sender, EventArgs e) 
		{
			this.HidePopup();
		}
		/// <summary>
		/// use for when previouse forms was closed
		/// </summary>
		private void OnVisibleChanged(object sender, EventArgs e) 
		{
			// Hides the popup whenever the tree becomes invisible, so it does not stay on screen.
			if(!this.trvNavigationLinks.Visible) 
				this.HidePopup();
		}
		//#################################################################################
		/// <summary>
		/// A link has been modified.
		/// </summary>
		/// <param name="sender">Event modified.</param>
		private void OnLinkStatusChanged(object sender)
		{
			NavigationLink navLnk		= sender as NavigationLink;
			
			if (null == navLnk)
				return;

			// Nothing to update when the host panel holds no controls.
			if (this.pnlLinksHost.Controls.Count <= 0)
				return;

			// IndexOf gives -1 for a link outside the collection, which matches no Tag, so no node
			// changes.
			int iIdx					= this.NavigationLinks.IndexOf(navLnk);
			bool bEnabled				= (true == navLnk.LinkEnabled)
				?  true : false;
	
			foreach (TreeNodeAdv tnNode in this.trvNavigationLinks.Nodes)
			{
				if (true == tnNode.HasChildren)
				{
					foreach (TreeNodeAdv node in tnNode.Nodes)
					{
						// The first leaf whose Tag equals the link's index receives its enabled
						// state and token-replaced text, and the search stops there.
						if ((int) node.Tag == iIdx)
						{
							node.Enabled		= bEnabled;
							node.Text		
								= GlobalUtilities.ReplaceCustomTokens(navLnk.LinkText);

							return;
						}
					}
				}
				else
				{
					if ((int) tnNode.Tag == iIdx)
					{
						tnNode.Enabled				= bEnabled;
						tnNode.Text					
							= GlobalUtilities.ReplaceCustomTokens(navLnk.LinkText);
						break;
					}
				}
			}
		}
		#endregion

		#region Component Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// Detaches from the links' events so they no longer call into this disposed bar,
				// then hides any open popup.
				this.RegisterUnregisterNavigationObjectEvents(false);
				this.HidePopup();
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			Syncfusion.Windows.Forms.Tools.TreeNodeAdvStyleInfo treeNodeAdvStyleInfo = new Syncfusion.Windows.Forms.Tools.TreeNodeAdvStyleInfo();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(WizardNavigationBar));
			this.pnlTopBuffer = new System.Windows.Forms.Panel();
			this.pnlLeftBuffer = new System.Windows.Forms.Panel();
			this.pnlLinksHost = new System.Windows.Forms.Panel();
			this.trvNavigationLinks = new Syncfusion.Windows.Forms.Tools.TreeViewAdv();
			this.imgList = new System.Windows.Forms.ImageList(this.components);
			this.pnlBottomBuffer = new System.Windows.Forms.Panel();
			this.pnlRightBuffer = new System.Windows.Forms.Panel();
			this.lblSteps = new System.Windows.Forms.Label();
			this.pnlTopBuffer.SuspendLayout();
			this.pnlLinksHost.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.trvNavigationLinks)).BeginInit();
			this.SuspendLayout();
			// 
			// pnlTopBuffer
			// 
			this.pnlTopBuffer.BackColor = System.Drawing.Color.Transparent;
			this.pnlTopBuffer.Controls.Add(this.lblSteps);
			this.pnlTopBuffer.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlTopBuffer.Location = new System.Drawing.Point(0, 0);
			this.pnlTopBuffer.Name = "pnlTopBuffer";
			this.pnlTopBuffer.Size = new System.Drawing.Size(264, 56);
			this.pnlTopBuffer.TabIndex = 1;
			this.pnlTopBuffer.MouseHover += new System.EventHandler(this.OnBuffer_MouseHover);
			this.pnlTopBuffer.MouseLeave += new System.EventHandler(this.OnBuffer_MouseLeave);
			// 
			// pnlLeftBuffer
			// 
			this.pnlLeftBuffer.BackColor = System.Drawing.Color.Transparent;
			this.pnlLeftBuffer.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlLeftBuffer.Location = new System.Drawing.Point(0, 56);
			this.pnlLeftBuffer.Name = "pnlLeftBuffer";
			this.pnlLeftBuffer.Size = new System.Drawing.Size(17, 344);
			this.pnlLeftBuffer.TabIndex = 2;
			this.pnlLeftBuffer.MouseHover += new System.EventHandler(this.OnBuffer_MouseHover);
			this.pnlLeftBuffer.MouseLeave += new System.EventHandler(this.OnBuffer_MouseLeave);
			// 
			// pnlLinksHost
			// 
			this.pnlLinksHost.BackColor = System.Drawing.Color.Transparent;
			this.pnlLinksHost.Controls.Add(this.trvNavigationLinks);
			this.pnlLinksHost.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlLinksHost.Location = new System.Drawing.Point(17, 56);
			this.pnlLinksHost.Name = "pnlLinksHost";
			this.pnlLinksHost.Size = new System.Drawing.Size(231, 336);
			this.pnlLinksHost.TabIndex = 3;
			// 
			// trvNavigationLinks
			// 
			this.trvNavigationLinks.AllowDrop = true;
			this.trvNavigationLinks.AllowKeyboardSearch = false;
			this.trvNavigationLinks.AllowMouseBasedSelection = true;
			this.trvNavigationLinks.BackColor = System.Drawing.Color.Transparent;
			this.trvNavigationLinks.BackgroundColor = new Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Transparent);
			treeNodeAdvStyleInfo.ShowPlusMinus = false;
			this.trvNavigationLinks.BaseStylePairs.AddRange(new Syncfusion.Windows.Forms.Tools.StyleNamePair[] {
																													new Syncfusion.Windows.Forms.Tools.StyleNamePair("Standard", treeNodeAdvStyleInfo)});
			this.trvNavigationLinks.Border3DStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.trvNavigationLinks.BorderColor = System.Drawing.Color.Transparent;
			this.trvNavigationLinks.BorderSingle = System.Windows.Forms.ButtonBorderStyle.None;
			this.trvNavigationLinks.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.trvNavigationLinks.Cursor = System.Windows.Forms.Cursors.Default;
			this.trvNavigationLinks.Dock = System.Windows.Forms.DockStyle.Fill;
			this.trvNavigationLinks.EnableIntelliMouse = true;
			this.trvNavigationLinks.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.trvNavigationLinks.FullRowSelect = true;
			this.trvNavigationLinks.HelpTextControl.BackgroundColor = new Syncfusion.Drawing.BrushInfo();
			this.trvNavigationLinks.HelpTextControl.Border3DStyle = System.Windows.Forms.Border3DStyle.Sunken;
			this.trvNavigationLinks.HelpTextControl.BorderSingle = System.Windows.Forms.ButtonBorderStyle.Solid;
			this.trvNavigationLinks.HelpTextControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.trvNavigationLinks.HelpTextControl.IgnoreKeys = true;
			this.trvNavigationLinks.HelpTextControl.Location = new System.Drawing.Point(732, 0);
			this.trvNavigationLinks.HelpTextControl.Name = "helpText";
			this.trvNavigationLinks.HelpTextControl.RestrictWidth = 0;
			this.trvNavigationLinks.HelpTextControl.Size = new System.Drawing.Size(50, 17);
			this.trvNavigationLinks.HelpTextControl.TabIndex = 0;
			this.trvNavigationLinks.HelpTextControl.Text = "help text";
			this.trvNavigationLinks.HelpTextControl.Visible = false;
			this.trvNavigationLinks.HorizontalThumbTrack = true;
			this.trvNavigationLinks.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.trvNavigationLinks.InactiveSelectedNodeBackground = new Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Transparent);
			this.trvNavigationLinks.InactiveSelectedNodeForeColor = System.Drawing.Color.Transparent;
			this.trvNavigationLinks.Indent = 0;
			this.trvNavigationLinks.ItemHeight = 24;
			this.trvNavigationLinks.LeftImageList = this.imgList;
			this.trvNavigationLinks.LineColor = System.Drawing.Color.Transparent;
			this.trvNavigationLinks.Location = new System.Drawing.Point(0, 0);
			this.trvNavigationLinks.Name = "trvNavigationLinks";
			this.trvNavigationLinks.SelectedNodeBackground = new Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Transparent);
			this.trvNavigationLinks.SelectedNodeForeColor = System.Drawing.Color.FromArgb(127, 163, 0);
			this.trvNavigationLinks.ShowDragNodeCue = false;
			this.trvNavigationLinks.ShowLines = false;
			this.trvNavigationLinks.ShowPlusMinus = false;
			this.trvNavigationLinks.ShowRootLines = false;
			this.trvNavigationLinks.Size = new System.Drawing.Size(231, 336);
			this.trvNavigationLinks.SmartSizeBox = false;
			this.trvNavigationLinks.TabIndex = 0;
			this.trvNavigationLinks.TabStop = false;
			this.trvNavigationLinks.ToolTipControl.BackColor = System.Drawing.SystemColors.Info;
			this.trvNavigationLinks.ToolTipControl.BackgroundColor = new Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Transparent);
			this.trvNavigationLinks.ToolTipControl.Border3DStyle = System.Windows.Forms.Border3DStyle.RaisedInner;
			this.trvNavigationLinks.ToolTipControl.BorderSingle = System.Windows.Forms.ButtonBorderStyle.Solid;
			this.trvNavigationLinks.ToolTipControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.trvNavigationLinks.ToolTipControl.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.trvNavigationLinks.ToolTipControl.IgnoreKeys = true;
			this.trvNavigationLinks.ToolTipControl.IgnoreMouseMessages = true;
			this.trvNavigationLinks.ToolTipControl.Location = new System.Drawing.Point(642, 0);
			this.trvNavigationLinks.ToolTipControl.Name = "toolTip";
			this.trvNavigationLinks.ToolTipControl.RestrictWidth = 150;
			this.trvNavigationLinks.ToolTipControl.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.trvNavigationLinks.ToolTipControl.Size = new System.Drawing.Size(40, 17);
			this.trvNavigationLinks.ToolTipControl.TabIndex = 1;
			this.trvNavigationLinks.ToolTipControl.Text = "toolTip";
			this.trvNavigationLinks.ToolTipControl.Visible = false;
			this.trvNavigationLinks.ToolTipControl.Click += new System.EventHandler(this.OnLinkClicked);
			this.trvNavigationLinks.ToolTipControl.Popup += new System.EventHandler(this.OnPopup);
			this.trvNavigationLinks.TransparentControls = true;
			this.trvNavigationLinks.VerticalThumbTrack = true;
			this.trvNavigationLinks.VScrollPos = 1;
			this.trvNavigationLinks.Click += new System.EventHandler(this.OnLinkClicked);
			this.trvNavigationLinks.MouseLeave += new System.EventHandler(this.OnMouseLeave);
			this.trvNavigationLinks.MouseHover += new System.EventHandler(this.OnMouseHover);
			this.trvNavigationLinks.VisibleChanged += new System.EventHandler(this.OnVisibleChanged);
			// 
			// imgList
			// 
			this.imgList.ImageSize = new System.Drawing.Size(4, 7);
			this.imgList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgList.ImageStream")));
			this.imgList.TransparentColor = System.Drawing.Color.White;
			// 
			// pnlBottomBuffer
			// 
			this.pnlBottomBuffer.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottomBuffer.Location = new System.Drawing.Point(17, 392);
			this.pnlBottomBuffer.Name = "pnlBottomBuffer";
			this.pnlBottomBuffer.Size = new System.Drawing.Size(247, 8);
			this.pnlBottomBuffer.TabIndex = 4;
			this.pnlBottomBuffer.MouseHover += new System.EventHandler(this.OnBuffer_MouseHover);
			this.pnlBottomBuffer.MouseLeave += new System.EventHandler(this.OnBuffer_MouseLeave);
			// 
			// pnlRightBuffer
			// 
			this.pnlRightBuffer.Dock = System.Windows.Forms.DockStyle.Right;
			this.pnlRightBuffer.Location = new System.Drawing.Point(248, 56);
			this.pnlRightBuffer.Name = "pnlRightBuffer";
			this.pnlRightBuffer.Size = new System.Drawing.Size(16, 336);
			this.pnlRightBuffer.TabIndex = 5;
			this.pnlRightBuffer.MouseHover += new System.EventHandler(this.OnBuffer_MouseHover);
			this.pnlRightBuffer.MouseLeave += new System.EventHandler(this.OnBuffer_MouseLeave);
			// 
			// lblSteps
			// 
			this.lblSteps.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblSteps.Location = new System.Drawing.Point(26, 24);
			this.lblSteps.Name = "lblSteps";
			this.lblSteps.Size = new System.Drawing.Size(216, 23);
			this.lblSteps.TabIndex = 0;
			this.lblSteps.Text = "Steps";
			// 
			// WizardNavigationBar
			// 
			this.AutoScroll = true;
			this.Controls.Add(this.pnlLinksHost);
			this.Controls.Add(this.pnlRightBuffer);
			this.Controls.Add(this.pnlBottomBuffer);
			this.Controls.Add(this.pnlLeftBuffer);
			this.Controls.Add(this.pnlTopBuffer);
			this.Name = "WizardNavigationBar";
			this.Size = new System.Drawing.Size(264, 400);
			this.pnlTopBuffer.ResumeLayout(false);
			this.pnlLinksHost.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.trvNavigationLinks)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
	//####################################################################################
	public delegate void	WizardNavigationBarEventHandler(int nNewLinkIndex);
}
