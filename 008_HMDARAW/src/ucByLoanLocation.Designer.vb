<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucByLoanLocation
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

    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents cbxState As System.Windows.Forms.ComboBox
    Friend WithEvents lblMSA As System.Windows.Forms.Label
    Friend WithEvents cbxMSA As System.Windows.forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblState = New System.Windows.Forms.Label
        Me.cbxState = New System.Windows.Forms.ComboBox
        Me.cbxMSA = New System.Windows.Forms.ComboBox
        Me.lblMSA = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblState
        '
        Me.lblState.AccessibleDescription = "State label"
        Me.lblState.AccessibleName = "State label"
        Me.lblState.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblState.Location = New System.Drawing.Point(19, 8)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(50, 15)
        Me.lblState.TabIndex = 0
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
        Me.cbxState.Location = New System.Drawing.Point(72, 8)
        Me.cbxState.Name = "cbxState"
        Me.cbxState.Size = New System.Drawing.Size(243, 22)
        Me.cbxState.TabIndex = 1
        '
        'cbxMSA
        '
        Me.cbxMSA.AccessibleDescription = "MSA/MD combobox"
        Me.cbxMSA.AccessibleName = "MSA/MD combobox"
        Me.cbxMSA.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxMSA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxMSA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxMSA.Location = New System.Drawing.Point(72, 32)
        Me.cbxMSA.Name = "cbxMSA"
        Me.cbxMSA.Size = New System.Drawing.Size(242, 22)
        Me.cbxMSA.TabIndex = 3
        '
        'lblMSA
        '
        Me.lblMSA.AccessibleDescription = "MSA/MD label"
        Me.lblMSA.AccessibleName = "MSA/MD label"
        Me.lblMSA.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblMSA.BackColor = System.Drawing.Color.Silver
        Me.lblMSA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMSA.Location = New System.Drawing.Point(1, 32)
        Me.lblMSA.Name = "lblMSA"
        Me.lblMSA.Size = New System.Drawing.Size(69, 15)
        Me.lblMSA.TabIndex = 2
        Me.lblMSA.Text = "MSA/MD:"
        Me.lblMSA.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ucByLoanLocation
        '
        Me.AccessibleDescription = "Loan Location search criteria"
        Me.AccessibleName = "Loan Location search criteria"
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.lblMSA)
        Me.Controls.Add(Me.cbxMSA)
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.cbxState)
        Me.Name = "ucByLoanLocation"
        Me.Size = New System.Drawing.Size(332, 80)
        Me.ResumeLayout(False)

    End Sub

End Class
