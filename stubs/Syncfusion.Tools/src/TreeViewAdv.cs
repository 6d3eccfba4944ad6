// Stand-in for Syncfusion's TreeViewAdv, TreeNodeAdv and their style and tooltip pieces
// (Syncfusion.Tools), as 035's wizard navigation bar uses them: a Windows Forms TreeView whose
// nodes carry a text colour, an enabled state (a disabled node shows grey) and their left image
// (LeftImageIndices from LeftImageList). PointToNode and LastMousePositionToClient find the node
// under the mouse of the last mouse event. The tree shows no tooltip popups of its own: its
// ToolTipControl and HelpTextControl keep their settings and their popup host shows nothing.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Drawing;

namespace Syncfusion.Windows.Forms.Tools
{
    public class TreeViewAdv : TreeView, ISupportInitialize
    {
        private Point _lastMousePosition;
        private readonly StyleNamePairCollection _baseStylePairs = new StyleNamePairCollection();
        private readonly ToolTipAdv _toolTip = new ToolTipAdv();
        private readonly ToolTipAdv _helpText = new ToolTipAdv();
        private BrushInfo _backgroundColor;

        public TreeViewAdv()
        {
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
        }

        public void BeginInit() {}

        public void EndInit() {}

        public bool AllowKeyboardSearch { get; set; }
        public bool AllowMouseBasedSelection { get; set; }
        public Border3DStyle Border3DStyle { get; set; }
        public Color BorderColor { get; set; }
        public ButtonBorderStyle BorderSingle { get; set; }
        public bool EnableIntelliMouse { get; set; }
        public bool HorizontalThumbTrack { get; set; }
        public bool VerticalThumbTrack { get; set; }
        public BrushInfo InactiveSelectedNodeBackground { get; set; }
        public Color InactiveSelectedNodeForeColor { get; set; }
        public BrushInfo SelectedNodeBackground { get; set; }
        public Color SelectedNodeForeColor { get; set; }
        public bool ShowDragNodeCue { get; set; }
        public bool SmartSizeBox { get; set; }
        public bool TransparentControls { get; set; }
        public int VScrollPos { get; set; }

        /// <summary>
        /// The tree's background: its colour becomes BackColor.
        /// </summary>
        public BrushInfo BackgroundColor
        {
            get { return _backgroundColor; }
            set
            {
                _backgroundColor = value;
                if (value != null)
                {
                    BackColor = value.BackColor;
                }
            }
        }

        /// <summary>
        /// The images the nodes' LeftImageIndices name.
        /// </summary>
        public ImageList LeftImageList
        {
            get { return ImageList; }
            set { ImageList = value; }
        }

        public StyleNamePairCollection BaseStylePairs
        {
            get { return _baseStylePairs; }
        }

        public ToolTipAdv ToolTipControl
        {
            get { return _toolTip; }
        }

        public ToolTipAdv HelpTextControl
        {
            get { return _helpText; }
        }

        /// <summary>
        /// The node at a point of the tree's client area, or null.
        /// </summary>
        public TreeNodeAdv PointToNode(Point point)
        {
            return GetNodeAt(point) as TreeNodeAdv;
        }

        /// <summary>
        /// Where the mouse was, in client coordinates, at the tree's last mouse event.
        /// </summary>
        public Point LastMousePositionToClient()
        {
            return _lastMousePosition;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            _lastMousePosition = e.Location;
            base.OnMouseMove(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            _lastMousePosition = e.Location;
            base.OnMouseDown(e);
        }
    }

    public class TreeNodeAdv : TreeNode
    {
        private bool _enabled = true;
        private Color _textColor = Color.Empty;

        public TreeNodeAdv()
        {
        }

        public TreeNodeAdv(string text) : base(text)
        {
        }

        public bool Enabled
        {
            get { return _enabled; }
            set { _enabled = value; ShowColor(); }
        }

        public Color TextColor
        {
            get { return _textColor; }
            set { _textColor = value; ShowColor(); }
        }

        public bool Expanded
        {
            get { return IsExpanded; }
        }

        public bool HasChildren
        {
            get { return Nodes.Count > 0; }
        }

        /// <summary>
        /// The node's images of LeftImageList; the first shows.
        /// </summary>
        public int[] LeftImageIndices
        {
            get { return new int[] { ImageIndex }; }
            set { ImageIndex = SelectedImageIndex = value != null && value.Length > 0 ? value[0] : -1; }
        }

        /// <summary>
        /// Collapses the node and every node below it.
        /// </summary>
        public void CollapseAll()
        {
            foreach (TreeNode node in Nodes)
            {
                TreeNodeAdv child = node as TreeNodeAdv;
                if (child != null)
                {
                    child.CollapseAll();
                }
            }
            Collapse();
        }

        private void ShowColor()
        {
            ForeColor = _enabled ? _textColor : SystemColors.GrayText;
        }
    }

    public class TreeNodeAdvStyleInfo
    {
        public bool ShowPlusMinus { get; set; }
    }

    public class StyleNamePair
    {
        public StyleNamePair(string name, TreeNodeAdvStyleInfo style)
        {
            Name = name;
            Style = style;
        }

        public string Name { get; private set; }
        public TreeNodeAdvStyleInfo Style { get; private set; }
    }

    public class StyleNamePairCollection : CollectionBase
    {
        public void AddRange(StyleNamePair[] pairs)
        {
            foreach (StyleNamePair pair in pairs)
            {
                List.Add(pair);
            }
        }
    }

    /// <summary>
    /// A tree's tooltip or help text: its settings, and a popup host that shows nothing.
    /// </summary>
    public class ToolTipAdv : Control
    {
        private readonly PopupHost _popupHost = new PopupHost();

        public event EventHandler Popup;

        public BrushInfo BackgroundColor { get; set; }
        public Border3DStyle Border3DStyle { get; set; }
        public ButtonBorderStyle BorderSingle { get; set; }
        public BorderStyle BorderStyle { get; set; }
        public bool IgnoreKeys { get; set; }
        public bool IgnoreMouseMessages { get; set; }
        public int RestrictWidth { get; set; }

        public PopupHost PopupHost
        {
            get { return _popupHost; }
        }
    }

    public class PopupHost
    {
        public Point Location { get; set; }

        public bool IsShowing()
        {
            return false;
        }

        public void HidePopup()
        {
        }
    }
}
