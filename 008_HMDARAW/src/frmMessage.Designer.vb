Partial Public Class frmMessage
#Region " Windows Form Designer generated code "

    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnYes As System.Windows.Forms.Button
    Friend WithEvents btnNo As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents chbxDoNotShowMessage As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnYes = New System.Windows.Forms.Button
        Me.btnNo = New System.Windows.Forms.Button
        Me.lblMessage = New System.Windows.Forms.Label
        Me.chbxDoNotShowMessage = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'btnYes
        '
        Me.btnYes.AccessibleDescription = "Yes button"
        Me.btnYes.AccessibleName = "Yes button"
        Me.btnYes.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnYes.Location = New System.Drawing.Point(120, 72)
        Me.btnYes.Name = "btnYes"
        Me.btnYes.TabIndex = 0
        Me.btnYes.Text = "Yes"
        '
        'btnNo
        '
        Me.btnNo.AccessibleDescription = "No button"
        Me.btnNo.AccessibleName = "No button"
        Me.btnNo.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnNo.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnNo.Location = New System.Drawing.Point(240, 72)
        Me.btnNo.Name = "btnNo"
        Me.btnNo.TabIndex = 1
        Me.btnNo.Text = "No"
        '
        'lblMessage
        '
        Me.lblMessage.AccessibleDescription = "Message Label"
        Me.lblMessage.AccessibleName = "Message Label"
        Me.lblMessage.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblMessage.Location = New System.Drawing.Point(16, 16)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(400, 48)
        Me.lblMessage.TabIndex = 2
        '
        'chbxDoNotShowMessage
        '
        Me.chbxDoNotShowMessage.AccessibleDescription = "Do Not Show Message Again CheckBox"
        Me.chbxDoNotShowMessage.AccessibleName = "Do Not Show Message Again CheckBox"
        Me.chbxDoNotShowMessage.AccessibleRole = System.Windows.Forms.AccessibleRole.CheckButton
        Me.chbxDoNotShowMessage.Location = New System.Drawing.Point(16, 104)
        Me.chbxDoNotShowMessage.Name = "chbxDoNotShowMessage"
        Me.chbxDoNotShowMessage.Size = New System.Drawing.Size(232, 24)
        Me.chbxDoNotShowMessage.TabIndex = 3
        Me.chbxDoNotShowMessage.Text = "Do not show this message again"
        '
        'frmMessage
        '
        Me.AcceptButton = Me.btnYes
        Me.AccessibleDescription = "Message Window"
        Me.AccessibleName = "Message Window"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnNo
        Me.ClientSize = New System.Drawing.Size(432, 138)
        Me.ControlBox = False
        Me.Controls.Add(Me.chbxDoNotShowMessage)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.btnNo)
        Me.Controls.Add(Me.btnYes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMessage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
