<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucByHomeOfficeLocation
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

    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents cbxState As System.Windows.Forms.ComboBox
    Friend WithEvents lblState As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtCity = New System.Windows.Forms.TextBox
        Me.lblCity = New System.Windows.Forms.Label
        Me.cbxState = New System.Windows.Forms.ComboBox
        Me.lblState = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtCity
        '
        Me.txtCity.AccessibleDescription = "City text box"
        Me.txtCity.AccessibleName = "City text box"
        Me.txtCity.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtCity.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCity.Location = New System.Drawing.Point(71, 7)
        Me.txtCity.MaxLength = 25
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(220, 20)
        Me.txtCity.TabIndex = 1
        Me.txtCity.Text = ""
        '
        'lblCity
        '
        Me.lblCity.AccessibleDescription = "City label"
        Me.lblCity.AccessibleName = "City label"
        Me.lblCity.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCity.Location = New System.Drawing.Point(12, 7)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(52, 15)
        Me.lblCity.TabIndex = 0
        Me.lblCity.Text = "City:"
        Me.lblCity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxState
        '
        Me.cbxState.AccessibleDescription = "State text box"
        Me.cbxState.AccessibleName = "State text box"
        Me.cbxState.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.cbxState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxState.Location = New System.Drawing.Point(71, 29)
        Me.cbxState.Name = "cbxState"
        Me.cbxState.Size = New System.Drawing.Size(221, 22)
        Me.cbxState.TabIndex = 3
        '
        'lblState
        '
        Me.lblState.AccessibleDescription = "State label"
        Me.lblState.AccessibleName = "State label"
        Me.lblState.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblState.Location = New System.Drawing.Point(6, 31)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(58, 15)
        Me.lblState.TabIndex = 2
        Me.lblState.Text = "State:"
        Me.lblState.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ucByHomeOfficeLocation
        '
        Me.AccessibleDescription = "City and State search criteria"
        Me.AccessibleName = "City and State search criteria"
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.cbxState)
        Me.Controls.Add(Me.txtCity)
        Me.Controls.Add(Me.lblCity)
        Me.Name = "ucByHomeOfficeLocation"
        Me.Size = New System.Drawing.Size(332, 80)
        Me.ResumeLayout(False)

    End Sub

End Class
