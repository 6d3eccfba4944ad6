/*
 * A user control with a header (a title and a small expand/collapse button) above a body panel
 * that holds one child control, framed by 1-pixel border panels. Clicking the button flips
 * ExpandedState. Its setter calls UpdateControlState, which resizes the control to the header
 * alone or to the header plus the remembered body height, swaps the button image and passes the
 * new height to ExpandCollapseButtonClicked.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
	
namespace Sage.Windows.Forms.Shared
{
	public class CollapsableContainerControl : System.Windows.Forms.UserControl
	{
		#region UI setup

		#region resource definitions
		private System.Windows.Forms.Panel pnlHeader;
		private System.Windows.Forms.Panel pnlBody;
		private System.Windows.Forms.Button btnExpandCollapse;
		private System.Windows.Forms.Panel pnlHdrTopBuffer;
		private System.Windows.Forms.Panel pnlHdrBottomBuffer;
		private System.Windows.Forms.Panel pnlHdrLeftBuffer;
		private System.Windows.Forms.Label lblTitle;
		private System.Windows.Forms.Panel pnlShowHideButton;
		private System.Windows.Forms.Panel pnlHdrRightBuffer;
		private System.Windows.Forms.ImageList imgList;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Panel pnlLeftBorder;
		private System.Windows.Forms.Panel pnlBottomBorder;
		private System.Windows.Forms.Panel pnlRightBorder;
		private System.Windows.Forms.Panel pnlTopBorder;
		#endregion
		#endregion

		#region  private declarations
		private const string CONTROL_SETTINGS_CATEGORY = "Collapsable Container Control Settings";
		/// <summary>
		/// The height to restore on expanding: the body plus the top and bottom borders. It stays 0
		/// until UpdateControlState sees a body taller than zero.
		/// </summary>
		private int _nBodyHeight = 0;
		private bool _bExpanded = true;
		#endregion


		public CollapsableContainerControl()
		{
			InitializeComponent();			
		}

		#region  UI Constructor code

		[RefreshProperties(RefreshProperties.All), Category(CONTROL_SETTINGS_CATEGORY)]
		[Localizable(true), DescriptionAttribute("Type the title to be displayed in the header part of the Container control")]
		public string HeaderTitle {	
			get {return lblTitle.Text;}					
			set {lblTitle.Text = value;}				
		}

		[RefreshProperties(RefreshProperties.All), Category(CONTROL_SETTINGS_CATEGORY)]
		[Localizable(true), DescriptionAttribute("Select true if control should to be displayed expanded initially, false otherwise.")]
		public bool ExpandedState {	
			set 
			{				
				// Every set, even to the same value, reruns UpdateControlState and raises the
				// callback.
				_bExpanded = value;
				this.UpdateControlState();				
			}
			get 
			{return _bExpanded;}					
		}

		#endregion

		#region private methods

		public void SetControlInContainer(Control ctrl) {			
			if (ctrl!=null)
			{
				// Only one hosted control is kept. Earlier content is removed, so the new control
				// becomes Controls[0] and fills the body. A null argument leaves the body as it
				// was.
				pnlBody.Controls.Clear();
				pnlBody.Controls.Add(ctrl);
				pnlBody.Controls[0].Dock = DockStyle.Fill; 
				ctrl.Parent=pnlBody;				
			}
		}

		private void UpdateControlState() {

			// Only a positive body height is stored, so a body with no height never overwrites the
			// remembered size. With the designer sizes, 229 + 1 + 1 = 231, and expanding gives 25
			// + 231 = 256, the control's designed height.
			if (pnlBody.Height>0) {
				_nBodyHeight = pnlBody.Height + this.pnlTopBorder.Height + this.pnlBottomBorder.Height;
			}
			if(_bExpanded) {				
				pnlBody.Visible = true;
				this.Height = pnlHeader.Height + _nBodyHeight;
				this.btnExpandCollapse.ImageIndex = 0;
			} else {				
				pnlBody.Visible = false;
				this.Height = pnlHeader.Height;
				this.btnExpandCollapse.ImageIndex = 1;
			} 

			if (ExpandCollapseButtonClicked!=null) 
			{
				// Raised after the resize with the new height, whether the state was changed by a
				// click or by code.
				ExpandCollapseButtonClicked(this.Height);
			}
				
		}

		#endregion

		#region  Methods ----

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CollapsableContainerControl));
            this.pnlHeader = new System.Windows.Forms.Panel();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pnlShowHideButton = new System.Windows.Forms.Panel();
            this.btnExpandCollapse = new System.Windows.Forms.Button();
            this.imgList = new System.Windows.Forms.ImageList(this.components);
            this.pnlHdrBottomBuffer = new System.Windows.Forms.Panel();
            this.pnlHdrTopBuffer = new System.Windows.Forms.Panel();
            this.pnlHdrRightBuffer = new System.Windows.Forms.Panel();
            this.pnlHdrLeftBuffer = new System.Windows.Forms.Panel();
            this.pnlLeftBorder = new System.Windows.Forms.Panel();
            this.pnlRightBorder = new System.Windows.Forms.Panel();
            this.pnlTopBorder = new System.Windows.Forms.Panel();
            this.pnlBottomBorder = new System.Windows.Forms.Panel();
            this.pnlBody = new System.Windows.Forms.Panel();
            this.pnlHeader.SuspendLayout();
            this.pnlShowHideButton.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlHeader
            // 
            this.pnlHeader.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(111)), ((System.Byte)(141)), ((System.Byte)(185)));
            this.pnlHeader.Controls.Add(this.lblTitle);
            this.pnlHeader.Controls.Add(this.pnlShowHideButton);
            this.pnlHeader.Controls.Add(this.pnlHdrBottomBuffer);
            this.pnlHeader.Controls.Add(this.pnlHdrTopBuffer);
            this.pnlHeader.Controls.Add(this.pnlHdrRightBuffer);
            this.pnlHeader.Controls.Add(this.pnlHdrLeftBuffer);
            this.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHeader.Location = new System.Drawing.Point(1, 1);
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Size = new System.Drawing.Size(273, 25);
            this.pnlHeader.TabIndex = 0;
            // 
            // lblTitle
            // 
            this.lblTitle.BackColor = System.Drawing.Color.Transparent;
            this.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblTitle.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblTitle.ForeColor = System.Drawing.Color.White;
            this.lblTitle.Location = new System.Drawing.Point(12, 6);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(242, 13);
            this.lblTitle.TabIndex = 5;
            this.lblTitle.Text = "<Your Title Here>";
            // 
            // pnlShowHideButton
            // 
            this.pnlShowHideButton.Controls.Add(this.btnExpandCollapse);
            this.pnlShowHideButton.Dock = System.Windows.Forms.DockStyle.Right;
            this.pnlShowHideButton.Location = new System.Drawing.Point(254, 6);
            this.pnlShowHideButton.Name = "pnlShowHideButton";
            this.pnlShowHideButton.Size = new System.Drawing.Size(13, 13);
            this.pnlShowHideButton.TabIndex = 6;
            // 
            // btnExpandCollapse
            // 
            this.btnExpandCollapse.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(223)), ((System.Byte)(219)), ((System.Byte)(217)));
            this.btnExpandCollapse.Dock = System.Windows.Forms.DockStyle.Fill;
            this.btnExpandCollapse.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnExpandCollapse.ImageIndex = 0;
            this.btnExpandCollapse.ImageList = this.imgList;
            this.btnExpandCollapse.Location = new System.Drawing.Point(0, 0);
            this.btnExpandCollapse.Name = "btnExpandCollapse";
            this.btnExpandCollapse.Size = new System.Drawing.Size(13, 13);
            this.btnExpandCollapse.TabIndex = 0;
            this.btnExpandCollapse.Click += new System.EventHandler(this.OnClick_btnExpandCollapse);
            // 
            // imgList
            // 
            this.imgList.ImageSize = new System.Drawing.Size(13, 13);
            this.imgList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgList.ImageStream")));
            this.imgList.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // pnlHdrBottomBuffer
            // 
            this.pnlHdrBottomBuffer.BackColor = System.Drawing.Color.Transparent;
            this.pnlHdrBottomBuffer.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlHdrBottomBuffer.Location = new System.Drawing.Point(12, 19);
            this.pnlHdrBottomBuffer.Name = "pnlHdrBottomBuffer";
            this.pnlHdrBottomBuffer.Size = new System.Drawing.Size(255, 6);
            this.pnlHdrBottomBuffer.TabIndex = 4;
            // 
            // pnlHdrTopBuffer
            // 
            this.pnlHdrTopBuffer.BackColor = System.Drawing.Color.Transparent;
            this.pnlHdrTopBuffer.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHdrTopBuffer.Location = new System.Drawing.Point(12, 0);
            this.pnlHdrTopBuffer.Name = "pnlHdrTopBuffer";
            this.pnlHdrTopBuffer.Size = new System.Drawing.Size(255, 6);
            this.pnlHdrTopBuffer.TabIndex = 3;
            // 
            // pnlHdrRightBuffer
            // 
            this.pnlHdrRightBuffer.Dock = System.Windows.Forms.DockStyle.Right;
            this.pnlHdrRightBuffer.Location = new System.Drawing.Point(267, 0);
            this.pnlHdrRightBuffer.Name = "pnlHdrRightBuffer";
            this.pnlHdrRightBuffer.Size = new System.Drawing.Size(6, 25);
            this.pnlHdrRightBuffer.TabIndex = 7;
            // 
            // pnlHdrLeftBuffer
            // 
            this.pnlHdrLeftBuffer.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlHdrLeftBuffer.Location = new System.Drawing.Point(0, 0);
            this.pnlHdrLeftBuffer.Name = "pnlHdrLeftBuffer";
            this.pnlHdrLeftBuffer.Size = new System.Drawing.Size(12, 25);
            this.pnlHdrLeftBuffer.TabIndex = 8;
            // 
            // pnlLeftBorder
            // 
            this.pnlLeftBorder.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(158)), ((System.Byte)(148)), ((System.Byte)(141)));
            this.pnlLeftBorder.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlLeftBorder.Location = new System.Drawing.Point(0, 0);
            this.pnlLeftBorder.Name = "pnlLeftBorder";
            this.pnlLeftBorder.Size = new System.Drawing.Size(1, 256);
            this.pnlLeftBorder.TabIndex = 2;
            // 
            // pnlRightBorder
            // 
            this.pnlRightBorder.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(158)), ((System.Byte)(148)), ((System.Byte)(141)));
            this.pnlRightBorder.Dock = System.Windows.Forms.DockStyle.Right;
            this.pnlRightBorder.Location = new System.Drawing.Point(274, 0);
            this.pnlRightBorder.Name = "pnlRightBorder";
            this.pnlRightBorder.Size = new System.Drawing.Size(1, 256);
            this.pnlRightBorder.TabIndex = 7;
            // 
            // pnlTopBorder
            // 
            this.pnlTopBorder.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(158)), ((System.Byte)(148)), ((System.Byte)(141)));
            this.pnlTopBorder.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTopBorder.Location = new System.Drawing.Point(1, 0);
            this.pnlTopBorder.Name = "pnlTopBorder";
            this.pnlTopBorder.Size = new System.Drawing.Size(273, 1);
            this.pnlTopBorder.TabIndex = 2;
            // 
            // pnlBottomBorder
            // 
            this.pnlBottomBorder.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(158)), ((System.Byte)(148)), ((System.Byte)(141)));
            this.pnlBottomBorder.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottomBorder.Location = new System.Drawing.Point(1, 255);
            this.pnlBottomBorder.Name = "pnlBottomBorder";
            this.pnlBottomBorder.Size = new System.Drawing.Size(273, 1);
            this.pnlBottomBorder.TabIndex = 2;
            // 
            // pnlBody
            // 
            this.pnlBody.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(223)), ((System.Byte)(219)), ((System.Byte)(217)));
            this.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlBody.Location = new System.Drawing.Point(1, 26);
            this.pnlBody.Name = "pnlBody";
            this.pnlBody.Size = new System.Drawing.Size(273, 229);
            this.pnlBody.TabIndex = 1;
            // 
            // CollapsableContainerControl
            // 
            this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(223)), ((System.Byte)(219)), ((System.Byte)(217)));
            this.Controls.Add(this.pnlBody);
            this.Controls.Add(this.pnlHeader);
            this.Controls.Add(this.pnlBottomBorder);
            this.Controls.Add(this.pnlTopBorder);
            this.Controls.Add(this.pnlRightBorder);
            this.Controls.Add(this.pnlLeftBorder);
            this.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.Name = "CollapsableContainerControl";
            this.Size = new System.Drawing.Size(275, 256);
            this.pnlHeader.ResumeLayout(false);
            this.pnlShowHideButton.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion	
		#endregion

		#region events manipulation
		/// <summary>
		/// This is a public delegate field, not an event, so assigning with = replaces any handler
		/// already attached.
		/// </summary>
		public CollapsibleContainerControlEventHandler ExpandCollapseButtonClicked;
		private void OnClick_btnExpandCollapse(object sender, System.EventArgs e)
		{			
			// Going through the property makes the resize and the callback run.
			ExpandedState=!(_bExpanded);
		}
		#endregion

	}
}
