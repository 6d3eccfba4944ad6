<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSearch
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

    Friend WithEvents btnClearCounty As System.Windows.Forms.Button
    Friend WithEvents lblCounty As System.Windows.Forms.Label
    Friend WithEvents cbxCounty As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearMSA As System.Windows.Forms.Button
    Friend WithEvents lblMSA As System.Windows.Forms.Label
    Friend WithEvents cbxMSA As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearState As System.Windows.Forms.Button
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents cbxState As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearRID As System.Windows.Forms.Button
    Friend WithEvents lblAgencyLabel As System.Windows.Forms.Label
    Friend WithEvents cbxRID As System.Windows.Forms.ComboBox
    Friend WithEvents lblAgencyCode As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblRID As System.Windows.Forms.Label
    Friend WithEvents cbxInstName As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnClearCounty = New System.Windows.Forms.Button()
        Me.lblCounty = New System.Windows.Forms.Label()
        Me.cbxCounty = New System.Windows.Forms.ComboBox()
        Me.btnClearMSA = New System.Windows.Forms.Button()
        Me.lblMSA = New System.Windows.Forms.Label()
        Me.cbxMSA = New System.Windows.Forms.ComboBox()
        Me.btnClearState = New System.Windows.Forms.Button()
        Me.lblState = New System.Windows.Forms.Label()
        Me.cbxState = New System.Windows.Forms.ComboBox()
        Me.btnClearRID = New System.Windows.Forms.Button()
        Me.lblAgencyLabel = New System.Windows.Forms.Label()
        Me.cbxRID = New System.Windows.Forms.ComboBox()
        Me.lblAgencyCode = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblRID = New System.Windows.Forms.Label()
        Me.cbxInstName = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'btnClearCounty
        '
        Me.btnClearCounty.AccessibleDescription = "Clear County button"
        Me.btnClearCounty.AccessibleName = "Clear County button"
        Me.btnClearCounty.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearCounty.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearCounty.ForeColor = System.Drawing.Color.Red
        Me.btnClearCounty.Location = New System.Drawing.Point(551, 89)
        Me.btnClearCounty.Name = "btnClearCounty"
        Me.btnClearCounty.Size = New System.Drawing.Size(16, 22)
        Me.btnClearCounty.TabIndex = 15
        Me.btnClearCounty.Text = "X"
        Me.btnClearCounty.Visible = False
        '
        'lblCounty
        '
        Me.lblCounty.AccessibleDescription = "County label"
        Me.lblCounty.AccessibleName = "County label"
        Me.lblCounty.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCounty.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCounty.Location = New System.Drawing.Point(48, 88)
        Me.lblCounty.Name = "lblCounty"
        Me.lblCounty.Size = New System.Drawing.Size(56, 14)
        Me.lblCounty.TabIndex = 13
        Me.lblCounty.Text = "County:"
        Me.lblCounty.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxCounty
        '
        Me.cbxCounty.AccessibleDescription = "County combobox"
        Me.cbxCounty.AccessibleName = "County combobox"
        Me.cbxCounty.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCounty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCounty.Enabled = False
        Me.cbxCounty.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxCounty.ItemHeight = 14
        Me.cbxCounty.Location = New System.Drawing.Point(112, 88)
        Me.cbxCounty.Name = "cbxCounty"
        Me.cbxCounty.Size = New System.Drawing.Size(436, 22)
        Me.cbxCounty.TabIndex = 14
        '
        'btnClearMSA
        '
        Me.btnClearMSA.AccessibleDescription = "Clear MSA/MD button"
        Me.btnClearMSA.AccessibleName = "Clear MSA/MD button"
        Me.btnClearMSA.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearMSA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearMSA.ForeColor = System.Drawing.Color.Red
        Me.btnClearMSA.Location = New System.Drawing.Point(551, 65)
        Me.btnClearMSA.Name = "btnClearMSA"
        Me.btnClearMSA.Size = New System.Drawing.Size(16, 22)
        Me.btnClearMSA.TabIndex = 12
        Me.btnClearMSA.Text = "X"
        '
        'lblMSA
        '
        Me.lblMSA.AccessibleDescription = "MSA/MD label"
        Me.lblMSA.AccessibleName = "MSA/MD label"
        Me.lblMSA.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblMSA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMSA.Location = New System.Drawing.Point(48, 64)
        Me.lblMSA.Name = "lblMSA"
        Me.lblMSA.Size = New System.Drawing.Size(56, 14)
        Me.lblMSA.TabIndex = 10
        Me.lblMSA.Text = "MSA/MD:"
        Me.lblMSA.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxMSA
        '
        Me.cbxMSA.AccessibleDescription = "MSA/MD combobox"
        Me.cbxMSA.AccessibleName = "MSA/MD combobox"
        Me.cbxMSA.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxMSA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxMSA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxMSA.ItemHeight = 14
        Me.cbxMSA.Location = New System.Drawing.Point(112, 64)
        Me.cbxMSA.Name = "cbxMSA"
        Me.cbxMSA.Size = New System.Drawing.Size(436, 22)
        Me.cbxMSA.TabIndex = 11
        '
        'btnClearState
        '
        Me.btnClearState.AccessibleDescription = "Clear State button"
        Me.btnClearState.AccessibleName = "Clear State button"
        Me.btnClearState.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearState.ForeColor = System.Drawing.Color.Red
        Me.btnClearState.Location = New System.Drawing.Point(551, 41)
        Me.btnClearState.Name = "btnClearState"
        Me.btnClearState.Size = New System.Drawing.Size(16, 22)
        Me.btnClearState.TabIndex = 9
        Me.btnClearState.Text = "X"
        '
        'lblState
        '
        Me.lblState.AccessibleDescription = "State label"
        Me.lblState.AccessibleName = "State label"
        Me.lblState.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblState.Location = New System.Drawing.Point(64, 40)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(40, 14)
        Me.lblState.TabIndex = 7
        Me.lblState.Text = "State:"
        Me.lblState.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxState
        '
        Me.cbxState.AccessibleDescription = "State combobox"
        Me.cbxState.AccessibleName = "State combobox"
        Me.cbxState.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxState.ItemHeight = 14
        Me.cbxState.Location = New System.Drawing.Point(112, 40)
        Me.cbxState.Name = "cbxState"
        Me.cbxState.Size = New System.Drawing.Size(436, 22)
        Me.cbxState.TabIndex = 8
        '
        'btnClearRID
        '
        Me.btnClearRID.AccessibleDescription = "Clear Respondent Information button"
        Me.btnClearRID.AccessibleName = "Clear Respondent Information button"
        Me.btnClearRID.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearRID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearRID.ForeColor = System.Drawing.Color.Red
        Me.btnClearRID.Location = New System.Drawing.Point(551, 17)
        Me.btnClearRID.Name = "btnClearRID"
        Me.btnClearRID.Size = New System.Drawing.Size(16, 22)
        Me.btnClearRID.TabIndex = 6
        Me.btnClearRID.Text = "X"
        '
        'lblAgencyLabel
        '
        Me.lblAgencyLabel.AccessibleDescription = "Agency Code label"
        Me.lblAgencyLabel.AccessibleName = "Agency Code label"
        Me.lblAgencyLabel.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblAgencyLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAgencyLabel.Location = New System.Drawing.Point(488, 0)
        Me.lblAgencyLabel.Name = "lblAgencyLabel"
        Me.lblAgencyLabel.Size = New System.Drawing.Size(77, 14)
        Me.lblAgencyLabel.TabIndex = 4
        Me.lblAgencyLabel.Text = "Agency"
        Me.lblAgencyLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbxRID
        '
        Me.cbxRID.AccessibleDescription = "Respondent ID combobox"
        Me.cbxRID.AccessibleName = "Respondent ID combobox"
        Me.cbxRID.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxRID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxRID.ItemHeight = 14
        Me.cbxRID.Location = New System.Drawing.Point(8, 16)
        Me.cbxRID.MaxLength = 10
        Me.cbxRID.Name = "cbxRID"
        Me.cbxRID.Size = New System.Drawing.Size(96, 22)
        Me.cbxRID.TabIndex = 1
        '
        'lblAgencyCode
        '
        Me.lblAgencyCode.AccessibleDescription = "Agency Code"
        Me.lblAgencyCode.AccessibleName = "Agency Code"
        Me.lblAgencyCode.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblAgencyCode.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAgencyCode.Location = New System.Drawing.Point(488, 16)
        Me.lblAgencyCode.Name = "lblAgencyCode"
        Me.lblAgencyCode.Size = New System.Drawing.Size(58, 22)
        Me.lblAgencyCode.TabIndex = 5
        '
        'lblName
        '
        Me.lblName.AccessibleDescription = "Respondent Name label"
        Me.lblName.AccessibleName = "Respondent Name label"
        Me.lblName.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(113, 0)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(40, 16)
        Me.lblName.TabIndex = 2
        Me.lblName.Text = "Name"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRID
        '
        Me.lblRID.AccessibleDescription = "Respondent ID label"
        Me.lblRID.AccessibleName = "Respondent ID label"
        Me.lblRID.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRID.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRID.Location = New System.Drawing.Point(9, 0)
        Me.lblRID.Name = "lblRID"
        Me.lblRID.Size = New System.Drawing.Size(104, 16)
        Me.lblRID.TabIndex = 0
        Me.lblRID.Text = "Respondent ID"
        '
        'cbxInstName
        '
        Me.cbxInstName.AccessibleDescription = "Respondent Name Combobox"
        Me.cbxInstName.AccessibleName = "Respondent Name Combobox"
        Me.cbxInstName.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxInstName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxInstName.ItemHeight = 14
        Me.cbxInstName.Location = New System.Drawing.Point(112, 16)
        Me.cbxInstName.Name = "cbxInstName"
        Me.cbxInstName.Size = New System.Drawing.Size(374, 22)
        Me.cbxInstName.TabIndex = 3
        '
        'ucSearch
        '
        Me.AccessibleDescription = "Main search criteria"
        Me.AccessibleName = "Main search criteria"
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.btnClearMSA)
        Me.Controls.Add(Me.cbxCounty)
        Me.Controls.Add(Me.lblCounty)
        Me.Controls.Add(Me.btnClearCounty)
        Me.Controls.Add(Me.cbxInstName)
        Me.Controls.Add(Me.lblRID)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblAgencyCode)
        Me.Controls.Add(Me.cbxRID)
        Me.Controls.Add(Me.lblAgencyLabel)
        Me.Controls.Add(Me.btnClearRID)
        Me.Controls.Add(Me.cbxState)
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.btnClearState)
        Me.Controls.Add(Me.cbxMSA)
        Me.Controls.Add(Me.lblMSA)
        Me.Name = "ucSearch"
        Me.Size = New System.Drawing.Size(574, 112)
        Me.ResumeLayout(False)

    End Sub

End Class
