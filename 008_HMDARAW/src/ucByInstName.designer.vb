<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucByInstName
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

    Friend WithEvents lblInstName As System.Windows.Forms.Label
    Friend WithEvents lblRID As System.Windows.Forms.Label
    Friend WithEvents txtInstName As System.Windows.Forms.TextBox
    Friend WithEvents txtRID As System.Windows.Forms.TextBox
    Friend WithEvents cbxAgencyCode As System.Windows.Forms.ComboBox
    Friend WithEvents lblAgencyCode As System.Windows.Forms.Label
    Friend WithEvents lblAgency8 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblInstName = New System.Windows.Forms.Label
        Me.lblRID = New System.Windows.Forms.Label
        Me.lblAgencyCode = New System.Windows.Forms.Label
        Me.txtInstName = New System.Windows.Forms.TextBox
        Me.txtRID = New System.Windows.Forms.TextBox
        Me.cbxAgencyCode = New System.Windows.Forms.ComboBox
        Me.lblAgency8 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblInstName
        '
        Me.lblInstName.AccessibleDescription = "Institution Name label"
        Me.lblInstName.AccessibleName = "Institution Name label"
        Me.lblInstName.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblInstName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstName.Location = New System.Drawing.Point(1, 8)
        Me.lblInstName.Name = "lblInstName"
        Me.lblInstName.Size = New System.Drawing.Size(121, 15)
        Me.lblInstName.TabIndex = 0
        Me.lblInstName.Text = "Institution Name:"
        Me.lblInstName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRID
        '
        Me.lblRID.AccessibleDescription = "Respondent ID label"
        Me.lblRID.AccessibleName = "Respondent ID label"
        Me.lblRID.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRID.Location = New System.Drawing.Point(1, 29)
        Me.lblRID.Name = "lblRID"
        Me.lblRID.Size = New System.Drawing.Size(121, 15)
        Me.lblRID.TabIndex = 2
        Me.lblRID.Text = "Respondent ID:"
        Me.lblRID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAgencyCode
        '
        Me.lblAgencyCode.AccessibleDescription = "Agency Code label"
        Me.lblAgencyCode.AccessibleName = "Agency Code label"
        Me.lblAgencyCode.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblAgencyCode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAgencyCode.Location = New System.Drawing.Point(1, 51)
        Me.lblAgencyCode.Name = "lblAgencyCode"
        Me.lblAgencyCode.Size = New System.Drawing.Size(121, 15)
        Me.lblAgencyCode.TabIndex = 4
        Me.lblAgencyCode.Text = "Agency:"
        Me.lblAgencyCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtInstName
        '
        Me.txtInstName.AccessibleDescription = "Institution Name text box"
        Me.txtInstName.AccessibleName = "Institution Name text box"
        Me.txtInstName.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtInstName.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtInstName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInstName.Location = New System.Drawing.Point(126, 5)
        Me.txtInstName.MaxLength = 30
        Me.txtInstName.Name = "txtInstName"
        Me.txtInstName.Size = New System.Drawing.Size(190, 20)
        Me.txtInstName.TabIndex = 1
        '
        'txtRID
        '
        Me.txtRID.AccessibleDescription = "Respondent ID text box"
        Me.txtRID.AccessibleName = "Respondent ID text box"
        Me.txtRID.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtRID.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRID.Location = New System.Drawing.Point(126, 27)
        Me.txtRID.MaxLength = 10
        Me.txtRID.Name = "txtRID"
        Me.txtRID.Size = New System.Drawing.Size(190, 20)
        Me.txtRID.TabIndex = 3
        '
        'cbxAgencyCode
        '
        Me.cbxAgencyCode.AccessibleDescription = "Agency Code text box"
        Me.cbxAgencyCode.AccessibleName = "Agency Code text box"
        Me.cbxAgencyCode.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.cbxAgencyCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxAgencyCode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxAgencyCode.Location = New System.Drawing.Point(126, 49)
        Me.cbxAgencyCode.Name = "cbxAgencyCode"
        Me.cbxAgencyCode.Size = New System.Drawing.Size(193, 22)
        Me.cbxAgencyCode.TabIndex = 5
        Me.cbxAgencyCode.Visible = False
        '
        'lblAgency8
        '
        Me.lblAgency8.AccessibleDescription = "Agency 8 label displays Private Mortgage Insurance Companies"
        Me.lblAgency8.AccessibleName = "Agency 8 label "
        Me.lblAgency8.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblAgency8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAgency8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAgency8.Location = New System.Drawing.Point(126, 49)
        Me.lblAgency8.Name = "lblAgency8"
        Me.lblAgency8.Size = New System.Drawing.Size(226, 20)
        Me.lblAgency8.TabIndex = 0
        Me.lblAgency8.Text = "8 - Private Mortgage Insurance Companies"
        Me.lblAgency8.Visible = False
        '
        'ucByInstName
        '
        Me.AccessibleDescription = "Institution Detail search criteria"
        Me.AccessibleName = "Institution Detail search criteria"
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.cbxAgencyCode)
        Me.Controls.Add(Me.txtRID)
        Me.Controls.Add(Me.txtInstName)
        Me.Controls.Add(Me.lblAgencyCode)
        Me.Controls.Add(Me.lblRID)
        Me.Controls.Add(Me.lblInstName)
        Me.Controls.Add(Me.lblAgency8)
        Me.Name = "ucByInstName"
        Me.Size = New System.Drawing.Size(338, 80)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
