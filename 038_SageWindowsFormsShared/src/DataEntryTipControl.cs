/*
 * Shows a 32x32 icon for one of four tip types, with a balloon tip on hover and a help file opened
 * on click. SetTipType stores the type and picks the icon whose image-list index equals the enum's
 * integer value. SetHoverTipText replaces custom tokens in the text and creates the balloon window
 * on first use. The picture's hover handler shows that window, the leave handlers hide it, and a
 * click opens the configured HTML or CHM file through Help.ShowHelp.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;


using Sage.Business.CRE;
using Sage.Configuration;
using Sage.Diagnostics;


using Interop.HoverTool;

namespace Sage.Windows.Forms.Shared
{
  public class DataEntryTipControl : System.Windows.Forms.UserControl
  {
    private System.Windows.Forms.PictureBox pctTipImage;
    private System.ComponentModel.Container components = null;
    private const string CATEGORY_TEXT = "Data Entry Tip Settings";
    private const string CUTCOPYPASTE = " Cut, Copy and Paste";
    private const string DIDYOUKNOW   = "Did you know?";
    private const string IMPINFO      = "Important Information";
    private const string SHOWMEHOW    = "Show me how";
    private System.Windows.Forms.ImageList imgList;

    private string _hoverTipText;
    private ToolTipClass _tipWindow;
    private DataEntryTipType _eDataEntryTip;
    private string _sTipWindowFilePath;
    private string _sTipWindowTopicFile;

    public DataEntryTipControl()
    {
      // This call is required by the Windows.Forms Designer.
      InitializeComponent();
      // Has to run after InitializeComponent, because SetTipImage reads imgList and pctTipImage,
      // which are created there.
      SetTipType(DataEntryTipType.DidYouKnow);
    }

    #region Properties

    [CategoryAttribute(CATEGORY_TEXT),
    Editor(typeof(System.Windows.Forms.Design.FileNameEditor), typeof(UITypeEditor)),
    DescriptionAttribute("Set the full path of the file (html or CHM) to be displayed in Tip window when tip control is clicked.No window will be displayed if path is invalid or property is left empty"),
    RefreshProperties(RefreshProperties.All)]
    public string TipWindowFilePath
    {
      get{ return _sTipWindowFilePath; }
      set{ _sTipWindowFilePath = value; }
    }

    [CategoryAttribute(CATEGORY_TEXT),
    DescriptionAttribute("Specify the html page within a CHM file to be displayed.This is only applicable for CHM files")]
    public string TipWindowHelpPage
    {
      get { return _sTipWindowTopicFile; }
      set { _sTipWindowTopicFile = value; }
    }

    [CategoryAttribute(CATEGORY_TEXT),
    DescriptionAttribute("Set the type of data entry tip.  This will change which icon is displayed for the tip")]
    public DataEntryTipType TipType
    {
      set { SetTipType(value); }
      get { return _eDataEntryTip; }
    }

    public string GetTipTypeDescription()
    {
      // Any value outside the four listed types returns null. The cut/copy/paste text keeps its
      // leading space.
      switch (_eDataEntryTip)
      {
          case DataEntryTipType.CutCopyPasteTip:
          {
            return CUTCOPYPASTE;
          }
          case DataEntryTipType.DidYouKnow:
          {
            return DIDYOUKNOW;
          }
          case DataEntryTipType.ImportantInfo:
          {
            return IMPINFO;
          }
          case DataEntryTipType.ShowMeHow:
          {
            return SHOWMEHOW;
          }
          default:
          {
            return null;
          }
      }
    }
    #endregion Properties

    public void SetTipType(DataEntryTipType eTipType)
    {
      _eDataEntryTip = eTipType;
      SetTipImage();
    }

    private void SetTipImage()
    {
      int imgIndex = (int)_eDataEntryTip;
      // An index at or past the image count leaves the current image unchanged; for example, a
      // type of value 5 with four images shows whatever icon was set before.
      if (imgIndex < imgList.Images.Count)
        pctTipImage.Image = imgList.Images[(int)_eDataEntryTip];
    }

    public void SetHoverTipText(string sHoverTipText)
    {
      // Only this method assigns _hoverTipText, and it also creates the window, so OnHover can
      // assume _tipWindow exists whenever the text is non-blank.
      _hoverTipText = Business.CRE.GlobalUtilities.ReplaceCustomTokens(sHoverTipText);
      CreateTipWindowContainer();
      _tipWindow.SetTip(_hoverTipText);
    }

    private void LaunchTipWindow()
    {
      // A null or blank path skips the help call entirely, so clicking does nothing.
      if ((TipWindowFilePath != null) && TipWindowFilePath.Trim().Length > 0)
      {
        try
        {
          // With no topic, the resolved file opens as a whole; with a topic, HelpNavigator.Topic
          // goes to that page inside a CHM.
          if ((TipWindowHelpPage == null) || (TipWindowHelpPage == String.Empty))
          {
            Help.ShowHelp(this,Sage.Configuration.PathRegistrar.ResolveUrl(TipWindowFilePath));
          }
          else
          {
            Help.ShowHelp(this, Sage.Configuration.PathRegistrar.ResolveUrl(TipWindowFilePath), HelpNavigator.Topic, TipWindowHelpPage);
          }
        }
        catch (Exception ex)
        {
          // A failure to open the file appears as a message box instead of propagating out of the
          // click handler.
          MessageBox.Show(ex.Message);
        }
      }
    }

    /// <summary>
    /// Create the pop up container if it has not been instantiated
    /// </summary>
    private void CreateTipWindowContainer()
    {
      // Created lazily and kept for the life of the control, so later SetHoverTipText calls reuse
      // the same window and only change its text.
      if (_tipWindow == null)
      {
        _tipWindow = new ToolTipClass();
        _tipWindow.BalloonType = BALLOON_TYPE.BALLOON_TYPE_0;
        _tipWindow.IconType = ICON_TYPE.ICON_TYPE_INFO;
      }
    }

    #region Event Handlers
    private void OnHover(object sender, System.EventArgs e)
    {
      if (_hoverTipText != null && _hoverTipText.Trim().Length > 0)
      {
        pctTipImage.Cursor = Cursors.Hand;
        // Show is called only while IsVisible reports 0, so repeated hover events do not re-show a
        // tip that is already open.
        if (_tipWindow.IsVisible() == 0)
        {
          Point thePoint = this.PointToScreen(pctTipImage.Location);
          // The screen point of the picture's top-left corner is shifted 15 pixels right and down,
          // and the picture's window handle is passed as the owner.
          _tipWindow.Show(thePoint.X + 15, thePoint.Y + 15, 0, 0,(int)pctTipImage.Handle);
        }
      }
      else
      {
        pctTipImage.Cursor = Cursors.Default;
      }
    }

    private void OnMouseLeave(object sender, System.EventArgs e)
    {
      // Restore appearance.
      pctTipImage.BorderStyle = BorderStyle.None;
      // The null check covers controls whose hover text was never set, which never created a
      // window.
      if (_tipWindow != null && _tipWindow.IsVisible() == 1)
      {
        _tipWindow.Hide();
      }
    }

    #endregion Event handlers

    /// <summary>
    /// Let the user know that the tip control has been clicked
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void OnClick(object sender, EventArgs e)
    {
      LaunchTipWindow();
    }

    #region Component Designer generated code
    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      // The image list's images are cleared before the list is disposed. Any balloon window in
      // _tipWindow is left alone here.
      if( disposing )
      {
        pctTipImage.Dispose();
        imgList.Images.Clear();
        imgList.Dispose();
        if (components != null)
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
      System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DataEntryTipControl));
      this.pctTipImage = new System.Windows.Forms.PictureBox();
      this.imgList = new System.Windows.Forms.ImageList(this.components);
      this.SuspendLayout();
      // 
      // pctTipImage
      // 
      this.pctTipImage.BackColor = System.Drawing.Color.Transparent;
      this.pctTipImage.Dock = System.Windows.Forms.DockStyle.Fill;
      this.pctTipImage.Location = new System.Drawing.Point(0, 0);
      this.pctTipImage.Name = "pctTipImage";
      this.pctTipImage.Size = new System.Drawing.Size(32, 32);
      this.pctTipImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
      this.pctTipImage.TabIndex = 0;
      this.pctTipImage.TabStop = false;
      this.pctTipImage.Click +=new EventHandler(OnClick);
      this.pctTipImage.MouseHover +=new EventHandler(OnHover);
      this.pctTipImage.MouseLeave +=new EventHandler(this.OnMouseLeave);
      // 
      // imgList
      // 
      this.imgList.ImageSize = new System.Drawing.Size(30, 30);
      this.imgList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgList.ImageStream")));
      this.imgList.TransparentColor = System.Drawing.Color.Transparent;
      // 
      // DataEntryTipControl
      // 
      this.BackColor = System.Drawing.SystemColors.Window;
      this.Controls.Add(this.pctTipImage);
		  this.MouseLeave+=new EventHandler(this.OnMouseLeave);
      this.Cursor = Cursors.Default;
      this.Name = "DataEntryTipControl";
      this.Size = new System.Drawing.Size(32,32);
      this.ResumeLayout(false);
    }
    #endregion
  }
}
