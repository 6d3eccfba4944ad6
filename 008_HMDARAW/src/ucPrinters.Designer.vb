<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPrinters
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnSetUp = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.lsbPrinters = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.AccessibleDescription = "OK button"
        Me.btnOK.AccessibleName = "OK button"
        Me.btnOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(336, 16)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(104, 32)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleDescription = "Cancel Button"
        Me.btnCancel.AccessibleName = "Cancel Button"
        Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(336, 64)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(104, 32)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "&Cancel"
        '
        'btnSetUp
        '
        Me.btnSetUp.AccessibleDescription = "Setup Button"
        Me.btnSetUp.AccessibleName = "Setup Button"
        Me.btnSetUp.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnSetUp.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSetUp.Location = New System.Drawing.Point(336, 248)
        Me.btnSetUp.Name = "btnSetUp"
        Me.btnSetUp.Size = New System.Drawing.Size(104, 32)
        Me.btnSetUp.TabIndex = 4
        Me.btnSetUp.Text = "Setup ..."
        Me.btnSetUp.Visible = False
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = "Printer label"
        Me.Label1.AccessibleName = "Printer label"
        Me.Label1.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(24, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Printer"
        '
        'lsbPrinters
        '
        Me.lsbPrinters.AccessibleDescription = "Printers List Box contains the list of printers"
        Me.lsbPrinters.AccessibleName = "Printers List Box contains the list of printers"
        Me.lsbPrinters.AccessibleRole = System.Windows.Forms.AccessibleRole.List
        Me.lsbPrinters.Location = New System.Drawing.Point(16, 48)
        Me.lsbPrinters.Name = "lsbPrinters"
        Me.lsbPrinters.Size = New System.Drawing.Size(296, 225)
        Me.lsbPrinters.TabIndex = 1
        '
        'ucPrinters
        '
        Me.AccessibleDescription = "Printers window displays the list of available printers"
        Me.AccessibleName = "Printers window"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.Controls.Add(Me.lsbPrinters)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSetUp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Name = "ucPrinters"
        Me.Size = New System.Drawing.Size(456, 320)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSetUp As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lsbPrinters As System.Windows.Forms.ListBox

End Class
