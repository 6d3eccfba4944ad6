<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucByRssdTopHolder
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
        Me.lblRespRssd = New System.Windows.Forms.Label
        Me.lblThName = New System.Windows.Forms.Label
        Me.lblThRssd = New System.Windows.Forms.Label
        Me.txtRespRssd = New System.Windows.Forms.TextBox
        Me.txtThName = New System.Windows.Forms.TextBox
        Me.txtThRssd = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblRespRssd
        '
        Me.lblRespRssd.AccessibleDescription = "Respondent RSSD label"
        Me.lblRespRssd.AccessibleName = "Respondent RSSD label"
        Me.lblRespRssd.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRespRssd.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRespRssd.Location = New System.Drawing.Point(-7, 4)
        Me.lblRespRssd.Name = "lblRespRssd"
        Me.lblRespRssd.Size = New System.Drawing.Size(129, 15)
        Me.lblRespRssd.TabIndex = 0
        Me.lblRespRssd.Text = "Respondent RSSD ID:"
        Me.lblRespRssd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblThName
        '
        Me.lblThName.AccessibleDescription = "Top Holder Name label"
        Me.lblThName.AccessibleName = "Top Holder Name label"
        Me.lblThName.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblThName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblThName.Location = New System.Drawing.Point(-7, 29)
        Me.lblThName.Name = "lblThName"
        Me.lblThName.Size = New System.Drawing.Size(129, 15)
        Me.lblThName.TabIndex = 2
        Me.lblThName.Text = "Top Holder Name:"
        Me.lblThName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblThRssd
        '
        Me.lblThRssd.AccessibleDescription = "Top Holder RSSD label"
        Me.lblThRssd.AccessibleName = "Top Holder RSSD label"
        Me.lblThRssd.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblThRssd.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblThRssd.Location = New System.Drawing.Point(-7, 51)
        Me.lblThRssd.Name = "lblThRssd"
        Me.lblThRssd.Size = New System.Drawing.Size(129, 15)
        Me.lblThRssd.TabIndex = 4
        Me.lblThRssd.Text = "Top Holder RSSD ID:"
        Me.lblThRssd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRespRssd
        '
        Me.txtRespRssd.AccessibleDescription = "Respondent RSSD text box"
        Me.txtRespRssd.AccessibleName = "Respondent RSSD text box"
        Me.txtRespRssd.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtRespRssd.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRespRssd.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRespRssd.Location = New System.Drawing.Point(128, 4)
        Me.txtRespRssd.MaxLength = 30
        Me.txtRespRssd.Name = "txtRespRssd"
        Me.txtRespRssd.Size = New System.Drawing.Size(190, 20)
        Me.txtRespRssd.TabIndex = 1
        '
        'txtThName
        '
        Me.txtThName.AccessibleDescription = "Top Holder Name text box"
        Me.txtThName.AccessibleName = "Top Holder Name text box"
        Me.txtThName.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtThName.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtThName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtThName.Location = New System.Drawing.Point(128, 26)
        Me.txtThName.MaxLength = 30
        Me.txtThName.Name = "txtThName"
        Me.txtThName.Size = New System.Drawing.Size(190, 20)
        Me.txtThName.TabIndex = 3
        '
        'txtThRssd
        '
        Me.txtThRssd.AccessibleDescription = "Top Holder RSSD text box"
        Me.txtThRssd.AccessibleName = "Top Holder RSSD text box"
        Me.txtThRssd.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtThRssd.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtThRssd.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtThRssd.Location = New System.Drawing.Point(128, 48)
        Me.txtThRssd.MaxLength = 10
        Me.txtThRssd.Name = "txtThRssd"
        Me.txtThRssd.Size = New System.Drawing.Size(190, 20)
        Me.txtThRssd.TabIndex = 7
        '
        'ucByRssdTopHolder
        '
        Me.AccessibleDescription = "Institution Detail search criteria"
        Me.AccessibleName = "Institution Detail search criteria"
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.txtThRssd)
        Me.Controls.Add(Me.txtThName)
        Me.Controls.Add(Me.txtRespRssd)
        Me.Controls.Add(Me.lblThRssd)
        Me.Controls.Add(Me.lblThName)
        Me.Controls.Add(Me.lblRespRssd)
        Me.Name = "ucByRssdTopHolder"
        Me.Size = New System.Drawing.Size(338, 80)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRespRssd As System.Windows.Forms.Label
    Friend WithEvents lblThName As System.Windows.Forms.Label
    Friend WithEvents txtRespRssd As System.Windows.Forms.TextBox
    Friend WithEvents txtThName As System.Windows.Forms.TextBox
    Friend WithEvents lblThRssd As System.Windows.Forms.Label
    Friend WithEvents txtThRssd As System.Windows.Forms.TextBox

End Class
