<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTips
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnNextTip As System.Windows.Forms.Button
    Friend WithEvents chkDoNotShowTips As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lnklblHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents lblTipText As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTips))
        Me.btnClose = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.lnklblHelp = New System.Windows.Forms.LinkLabel
        Me.lblTipText = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnNextTip = New System.Windows.Forms.Button
        Me.chkDoNotShowTips = New System.Windows.Forms.CheckBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.AccessibleDescription = "Close button closes the tips window"
        Me.btnClose.AccessibleName = "Close button"
        Me.btnClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(272, 224)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "&Close"
        '
        'PictureBox1
        '
        Me.PictureBox1.AccessibleDescription = "Light bulb graphic"
        Me.PictureBox1.AccessibleName = "Light bulb graphic"
        Me.PictureBox1.AccessibleRole = System.Windows.Forms.AccessibleRole.Graphic
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(48, 32)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(39, 47)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.AccessibleDescription = "Border for tips window"
        Me.Panel1.AccessibleName = "Border for tips window"
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Location = New System.Drawing.Point(16, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(328, 200)
        Me.Panel1.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.AccessibleDescription = "Border 2 for tips window"
        Me.Panel2.AccessibleName = "Border 2 for tips window"
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.lnklblHelp)
        Me.Panel2.Controls.Add(Me.lblTipText)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(310, 182)
        Me.Panel2.TabIndex = 0
        '
        'lnklblHelp
        '
        Me.lnklblHelp.AutoSize = True
        Me.lnklblHelp.Enabled = False
        Me.lnklblHelp.Location = New System.Drawing.Point(73, 36)
        Me.lnklblHelp.Name = "lnklblHelp"
        Me.lnklblHelp.Size = New System.Drawing.Size(179, 14)
        Me.lnklblHelp.TabIndex = 2
        Me.lnklblHelp.TabStop = True
        Me.lnklblHelp.Text = "View 2011 Changes in the HELP file"
        Me.lnklblHelp.Visible = False
        '
        'lblTipText
        '
        Me.lblTipText.AccessibleDescription = "Text of the tip"
        Me.lblTipText.AccessibleName = "Text of the tip"
        Me.lblTipText.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTipText.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipText.Location = New System.Drawing.Point(16, 80)
        Me.lblTipText.Name = "lblTipText"
        Me.lblTipText.Size = New System.Drawing.Size(288, 80)
        Me.lblTipText.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = "Did you know label"
        Me.Label1.AccessibleName = "Did you know label"
        Me.Label1.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(72, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Did You Know..."
        '
        'btnNextTip
        '
        Me.btnNextTip.AccessibleDescription = "Next tip button displays the next tip"
        Me.btnNextTip.AccessibleName = "Next tip button"
        Me.btnNextTip.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnNextTip.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNextTip.Location = New System.Drawing.Point(192, 224)
        Me.btnNextTip.Name = "btnNextTip"
        Me.btnNextTip.Size = New System.Drawing.Size(75, 23)
        Me.btnNextTip.TabIndex = 2
        Me.btnNextTip.Text = "&Next Tip"
        '
        'chkDoNotShowTips
        '
        Me.chkDoNotShowTips.AccessibleDescription = "Do not show tips on start up checkbox allows the user to toggle showing the tips a" & _
            "t application start up on and off"
        Me.chkDoNotShowTips.AccessibleName = "Do not show tips on start up checkbox"
        Me.chkDoNotShowTips.AccessibleRole = System.Windows.Forms.AccessibleRole.CheckButton
        Me.chkDoNotShowTips.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDoNotShowTips.Location = New System.Drawing.Point(16, 224)
        Me.chkDoNotShowTips.Name = "chkDoNotShowTips"
        Me.chkDoNotShowTips.Size = New System.Drawing.Size(176, 24)
        Me.chkDoNotShowTips.TabIndex = 1
        Me.chkDoNotShowTips.Text = "Do Not Show Tips on Startup"
        '
        'frmTips
        '
        Me.AccessibleDescription = "Tips window displays tips for using the application"
        Me.AccessibleName = "Tips window"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(361, 255)
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.chkDoNotShowTips)
        Me.Controls.Add(Me.btnNextTip)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTips"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Tip of the Day"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
