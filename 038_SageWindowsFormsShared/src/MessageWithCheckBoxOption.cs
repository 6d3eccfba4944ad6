/*
 * Shows a modal Yes/No dialog with an icon, a wrapped message and an optional check box, and fits
 * its height to the text. DisplayDialog collapses the client area and fills in the title, icon and
 * texts. AdjustSize and CalculateHeight then set each text's panel height. The panels stacked from
 * the top are summed into the form height before ShowDialog. OptionChecked reads the check box
 * once the dialog returns.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Sage.Windows.Forms.Shared
{
	public class MessageWithCheckBoxOption : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Panel pnlCommandButtons;
		private System.Windows.Forms.Panel pnlImage;
		private System.Windows.Forms.Panel pnlWarningMessage;
		private System.Windows.Forms.Panel pnlCheckOption;
		private System.Windows.Forms.Label lblWarning;
		private System.Windows.Forms.CheckBox chkOption;
		private System.Windows.Forms.PictureBox pctImage;
		private System.Windows.Forms.Button btnYes;
		private System.Windows.Forms.Button btnNo;
		private System.Windows.Forms.Panel pnlTopBuffer;
		private System.Windows.Forms.Panel pnlMidBuffer;

		private System.ComponentModel.Container components = null;

		public MessageWithCheckBoxOption()
		{
			InitializeComponent();
		}

		public bool OptionChecked
		{
			get
			{
				return chkOption.Checked;
			}
		}

		public int DialogWidth
		{
			get
			{
				return Width;
			}
			set 
			{
				Width = value;
			}
		}

		public DialogResult DisplayDialog(IWin32Window Owner, bool bAllowCheckoption, string sWarning, string sCheckOption, Icon icon, string sTitle)
		{
			//Reset formsize in case reusing the dialog
			ClientSize=new System.Drawing.Size(Width,0);
			// With the client height at zero, Height is only the border and title bar, so the
			// panel heights below are added to it.
			int iHeight=Height;
			Text=sTitle;
			pctImage.Image=icon.ToBitmap();
			pnlCheckOption.Visible=bAllowCheckoption;
			lblWarning.Text=sWarning;
			AdjustSize(lblWarning);
			if(bAllowCheckoption)
			{
				chkOption.Text=sCheckOption;
				AdjustSize(chkOption);
				iHeight+=pnlCheckOption.Height;
			}
			// With the designer sizes, this adds 12 + message height + 17 + 38, plus the check
			// panel when it is shown.
			iHeight+= pnlTopBuffer.Height + pnlWarningMessage.Height+ pnlMidBuffer.Height + pnlCommandButtons.Height;
			Height=iHeight;
			return ShowDialog(Owner);
		}

		private void AdjustSize(System.Windows.Forms.Control ctrl)
		{
			// Empty text collapses the panel to zero instead of measuring it.
			if (ctrl.Text.Length > 0)
				ctrl.Parent.Height = CalculateHeight(ctrl);
			else
				ctrl.Parent.Height = 0;
		}

		private int CalculateHeight(System.Windows.Forms.Control ctrl)
		{
			int iHeight = 0;
			using(System.Drawing.Graphics g = ctrl.CreateGraphics())
			{
				// MeasureString wraps at the control's width, so longer text gives more lines and
				// a taller result. Ceiling rounds the fractional height up so the last line is not
				// clipped.
				iHeight = Convert.ToInt32(Math.Ceiling(g.MeasureString(ctrl.Text, ctrl.Font, ctrl.Width).Height));
			}
			return iHeight;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				pctImage.Dispose();
                if (components != null)
                {
                    components.Dispose();
                }
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.pnlImage = new System.Windows.Forms.Panel();
			this.pctImage = new System.Windows.Forms.PictureBox();
			this.pnlWarningMessage = new System.Windows.Forms.Panel();
			this.lblWarning = new System.Windows.Forms.Label();
			this.pnlCommandButtons = new System.Windows.Forms.Panel();
			this.btnNo = new System.Windows.Forms.Button();
			this.btnYes = new System.Windows.Forms.Button();
			this.pnlCheckOption = new System.Windows.Forms.Panel();
			this.chkOption = new System.Windows.Forms.CheckBox();
			this.pnlTopBuffer = new System.Windows.Forms.Panel();
			this.pnlMidBuffer = new System.Windows.Forms.Panel();
			this.pnlImage.SuspendLayout();
			this.pnlWarningMessage.SuspendLayout();
			this.pnlCommandButtons.SuspendLayout();
			this.pnlCheckOption.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlImage
			// 
			this.pnlImage.Controls.Add(this.pctImage);
			this.pnlImage.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlImage.Location = new System.Drawing.Point(0, 0);
			this.pnlImage.Name = "pnlImage";
			this.pnlImage.Size = new System.Drawing.Size(49, 95);
			this.pnlImage.TabIndex = 0;
			// 
			// pctImage
			// 
			this.pctImage.Location = new System.Drawing.Point(7, 7);
			this.pctImage.Name = "pctImage";
			this.pctImage.Size = new System.Drawing.Size(32, 32);
			this.pctImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctImage.TabIndex = 0;
			this.pctImage.TabStop = false;
			// 
			// pnlWarningMessage
			// 
			this.pnlWarningMessage.Controls.Add(this.lblWarning);
			this.pnlWarningMessage.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlWarningMessage.Location = new System.Drawing.Point(49, 12);
			this.pnlWarningMessage.Name = "pnlWarningMessage";
			this.pnlWarningMessage.Size = new System.Drawing.Size(341, 11);
			this.pnlWarningMessage.TabIndex = 1;
			// 
			// lblWarning
			// 
			this.lblWarning.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblWarning.Location = new System.Drawing.Point(0, 0);
			this.lblWarning.Name = "lblWarning";
			this.lblWarning.Size = new System.Drawing.Size(341, 11);
			this.lblWarning.TabIndex = 0;
			// 
			// pnlCommandButtons
			// 
			this.pnlCommandButtons.Controls.Add(this.btnNo);
			this.pnlCommandButtons.Controls.Add(this.btnYes);
			this.pnlCommandButtons.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlCommandButtons.Location = new System.Drawing.Point(49, 58);
			this.pnlCommandButtons.Name = "pnlCommandButtons";
			this.pnlCommandButtons.Size = new System.Drawing.Size(341, 38);
			this.pnlCommandButtons.TabIndex = 2;
			// 
			// btnNo
			// 
			this.btnNo.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnNo.DialogResult = System.Windows.Forms.DialogResult.No;
			this.btnNo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnNo.Location = new System.Drawing.Point(262, 12);
			this.btnNo.Name = "btnNo";
			this.btnNo.TabIndex = 1;
			this.btnNo.Text = "&No";
			// 
			// btnYes
			// 
			this.btnYes.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnYes.DialogResult = System.Windows.Forms.DialogResult.Yes;
			this.btnYes.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnYes.Location = new System.Drawing.Point(181, 12);
			this.btnYes.Name = "btnYes";
			this.btnYes.TabIndex = 0;
			this.btnYes.Text = "&Yes";
			// 
			// pnlCheckOption
			// 
			this.pnlCheckOption.Controls.Add(this.chkOption);
			this.pnlCheckOption.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlCheckOption.Location = new System.Drawing.Point(49, 40);
			this.pnlCheckOption.Name = "pnlCheckOption";
			this.pnlCheckOption.Size = new System.Drawing.Size(341, 18);
			this.pnlCheckOption.TabIndex = 3;
			// 
			// chkOption
			// 
			this.chkOption.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chkOption.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chkOption.Location = new System.Drawing.Point(0, 0);
			this.chkOption.Name = "chkOption";
			this.chkOption.Size = new System.Drawing.Size(341, 18);
			this.chkOption.TabIndex = 0;
			// 
			// pnlTopBuffer
			// 
			this.pnlTopBuffer.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlTopBuffer.Name = "pnlTopBuffer";
			this.pnlTopBuffer.Location = new System.Drawing.Point(49, 0);
			this.pnlTopBuffer.Size = new System.Drawing.Size(341, 12);
			this.pnlTopBuffer.TabIndex = 1;
			// 
			// pnlMidBuffer
			// 
			this.pnlMidBuffer.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlMidBuffer.Name = "pnlMidBuffer";
			this.pnlMidBuffer.Location = new System.Drawing.Point(49, 23);
			this.pnlMidBuffer.Size = new System.Drawing.Size(341, 17);
			this.pnlMidBuffer.TabIndex = 1;
			// 
			// MessageWithCheckBoxOption
			// 
			this.AcceptButton = this.btnYes;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnNo;
			this.ClientSize = new System.Drawing.Size(390, 95);
			this.Controls.Add(this.pnlCommandButtons);
			this.Controls.Add(this.pnlCheckOption);
			this.Controls.Add(this.pnlMidBuffer);
			this.Controls.Add(this.pnlWarningMessage);
			this.Controls.Add(this.pnlTopBuffer);
			this.Controls.Add(this.pnlImage);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "MessageWithCheckBoxOption";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Title";
			this.pnlImage.ResumeLayout(false);
			this.pnlWarningMessage.ResumeLayout(false);
			this.pnlCommandButtons.ResumeLayout(false);
			this.pnlCheckOption.ResumeLayout(false);
			this.ResumeLayout(false);

		}
	}
}
