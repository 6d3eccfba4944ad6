<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSnapShotMainCriteria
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

    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents label6 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents label5 As System.Windows.Forms.Label
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents lblMSA As System.Windows.Forms.Label
    Friend WithEvents lblCounty As System.Windows.Forms.Label
    Friend WithEvents lblRID As System.Windows.Forms.Label
    Friend WithEvents lblAgencyCode As System.Windows.Forms.Label
    Friend WithEvents lblInstName As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.label1 = New System.Windows.Forms.Label
        Me.label6 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.label5 = New System.Windows.Forms.Label
        Me.lblState = New System.Windows.Forms.Label
        Me.lblInstName = New System.Windows.Forms.Label
        Me.lblMSA = New System.Windows.Forms.Label
        Me.lblCounty = New System.Windows.Forms.Label
        Me.lblRID = New System.Windows.Forms.Label
        Me.lblAgencyCode = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'label1
        '
        Me.label1.AccessibleDescription = "Respondent ID label"
        Me.label1.AccessibleName = "Respondent ID label"
        Me.label1.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.Location = New System.Drawing.Point(8, 2)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(88, 16)
        Me.label1.TabIndex = 0
        Me.label1.Text = "Respondent ID:"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label6
        '
        Me.label6.AccessibleDescription = "County label"
        Me.label6.AccessibleName = "County label"
        Me.label6.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label6.Location = New System.Drawing.Point(8, 91)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(56, 14)
        Me.label6.TabIndex = 10
        Me.label6.Text = "County:"
        Me.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label3
        '
        Me.label3.AccessibleDescription = "Respondent Name label"
        Me.label3.AccessibleName = "Respondent Name label"
        Me.label3.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label3.Location = New System.Drawing.Point(9, 25)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(40, 16)
        Me.label3.TabIndex = 4
        Me.label3.Text = "Name:"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label2
        '
        Me.label2.AccessibleDescription = "Agency Code label"
        Me.label2.AccessibleName = "Agency Code label"
        Me.label2.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label2.Location = New System.Drawing.Point(254, 3)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(58, 14)
        Me.label2.TabIndex = 2
        Me.label2.Text = "Agency:"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label4
        '
        Me.label4.AccessibleDescription = "State label"
        Me.label4.AccessibleName = "State label"
        Me.label4.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label4.Location = New System.Drawing.Point(9, 48)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(40, 14)
        Me.label4.TabIndex = 6
        Me.label4.Text = "State:"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label5
        '
        Me.label5.AccessibleDescription = "MSA/MD label"
        Me.label5.AccessibleName = "MSA/MD label"
        Me.label5.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label5.Location = New System.Drawing.Point(8, 72)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(56, 14)
        Me.label5.TabIndex = 8
        Me.label5.Text = "MSA/MD:"
        Me.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblState
        '
        Me.lblState.AccessibleDescription = "State"
        Me.lblState.AccessibleName = "State"
        Me.lblState.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblState.BackColor = System.Drawing.Color.White
        Me.lblState.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblState.Location = New System.Drawing.Point(62, 46)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(391, 19)
        Me.lblState.TabIndex = 7
        Me.lblState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInstName
        '
        Me.lblInstName.AccessibleDescription = "Respondent Name"
        Me.lblInstName.AccessibleName = "Respondent Name"
        Me.lblInstName.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblInstName.BackColor = System.Drawing.Color.White
        Me.lblInstName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInstName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstName.Location = New System.Drawing.Point(62, 24)
        Me.lblInstName.Name = "lblInstName"
        Me.lblInstName.Size = New System.Drawing.Size(391, 19)
        Me.lblInstName.TabIndex = 5
        Me.lblInstName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMSA
        '
        Me.lblMSA.AccessibleDescription = "MSA/MD"
        Me.lblMSA.AccessibleName = "MSA/MD"
        Me.lblMSA.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblMSA.BackColor = System.Drawing.Color.White
        Me.lblMSA.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMSA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMSA.Location = New System.Drawing.Point(62, 68)
        Me.lblMSA.Name = "lblMSA"
        Me.lblMSA.Size = New System.Drawing.Size(391, 19)
        Me.lblMSA.TabIndex = 9
        Me.lblMSA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCounty
        '
        Me.lblCounty.AccessibleDescription = "County"
        Me.lblCounty.AccessibleName = "County"
        Me.lblCounty.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCounty.BackColor = System.Drawing.Color.White
        Me.lblCounty.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCounty.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCounty.Location = New System.Drawing.Point(62, 89)
        Me.lblCounty.Name = "lblCounty"
        Me.lblCounty.Size = New System.Drawing.Size(391, 19)
        Me.lblCounty.TabIndex = 11
        Me.lblCounty.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRID
        '
        Me.lblRID.AccessibleDescription = "Respondent ID"
        Me.lblRID.AccessibleName = "Respondent ID"
        Me.lblRID.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRID.BackColor = System.Drawing.Color.White
        Me.lblRID.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRID.Location = New System.Drawing.Point(100, 3)
        Me.lblRID.Name = "lblRID"
        Me.lblRID.Size = New System.Drawing.Size(86, 19)
        Me.lblRID.TabIndex = 1
        Me.lblRID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAgencyCode
        '
        Me.lblAgencyCode.AccessibleDescription = "Agency Code"
        Me.lblAgencyCode.AccessibleName = "Agency Code"
        Me.lblAgencyCode.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblAgencyCode.BackColor = System.Drawing.Color.White
        Me.lblAgencyCode.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAgencyCode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAgencyCode.Location = New System.Drawing.Point(318, 2)
        Me.lblAgencyCode.Name = "lblAgencyCode"
        Me.lblAgencyCode.Size = New System.Drawing.Size(135, 19)
        Me.lblAgencyCode.TabIndex = 3
        Me.lblAgencyCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucSnapShotMainCriteria
        '
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.lblAgencyCode)
        Me.Controls.Add(Me.lblRID)
        Me.Controls.Add(Me.lblCounty)
        Me.Controls.Add(Me.lblMSA)
        Me.Controls.Add(Me.lblInstName)
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label5)
        Me.ForeColor = System.Drawing.Color.Black
        Me.Name = "ucSnapShotMainCriteria"
        Me.Size = New System.Drawing.Size(458, 112)
        Me.ResumeLayout(False)

    End Sub

End Class
