<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucByOtherDetails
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

    Friend WithEvents txtTaxID As System.Windows.Forms.TextBox
    Friend WithEvents lblTaxID As System.Windows.Forms.Label
    Friend WithEvents lblAssets As System.Windows.Forms.Label
    Friend WithEvents txtAssets As Syncfusion.Windows.Forms.Tools.CurrencyTextBox
    Friend WithEvents cbxAssetsOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblOLC As System.Windows.Forms.Label
    Friend WithEvents cbxOLC As System.Windows.Forms.ComboBox
    Friend WithEvents lblOLCDescription As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtTaxID = New System.Windows.Forms.TextBox()
        Me.lblTaxID = New System.Windows.Forms.Label()
        Me.lblAssets = New System.Windows.Forms.Label()
        Me.txtAssets = New Syncfusion.Windows.Forms.Tools.CurrencyTextBox()
        Me.cbxAssetsOperator = New System.Windows.Forms.ComboBox()
        Me.cbxOLC = New System.Windows.Forms.ComboBox()
        Me.lblOLC = New System.Windows.Forms.Label()
        Me.lblOLCDescription = New System.Windows.Forms.Label()
        CType(Me.txtAssets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtTaxID
        '
        Me.txtTaxID.AccessibleDescription = "Tax ID text box"
        Me.txtTaxID.AccessibleName = "Tax ID text box"
        Me.txtTaxID.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtTaxID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTaxID.Location = New System.Drawing.Point(90, 5)
        Me.txtTaxID.MaxLength = 10
        Me.txtTaxID.Name = "txtTaxID"
        Me.txtTaxID.Size = New System.Drawing.Size(221, 20)
        Me.txtTaxID.TabIndex = 1
        '
        'lblTaxID
        '
        Me.lblTaxID.AccessibleDescription = "Tax ID label"
        Me.lblTaxID.AccessibleName = "Tax ID label"
        Me.lblTaxID.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTaxID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTaxID.Location = New System.Drawing.Point(29, 5)
        Me.lblTaxID.Name = "lblTaxID"
        Me.lblTaxID.Size = New System.Drawing.Size(58, 15)
        Me.lblTaxID.TabIndex = 0
        Me.lblTaxID.Text = "Tax ID:"
        Me.lblTaxID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAssets
        '
        Me.lblAssets.AccessibleDescription = "Assets label"
        Me.lblAssets.AccessibleName = "Assets label"
        Me.lblAssets.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblAssets.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAssets.Location = New System.Drawing.Point(-3, 31)
        Me.lblAssets.Name = "lblAssets"
        Me.lblAssets.Size = New System.Drawing.Size(90, 15)
        Me.lblAssets.TabIndex = 2
        Me.lblAssets.Text = "Assets (000s):"
        Me.lblAssets.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAssets
        '
        Me.txtAssets.AccessibleDescription = "Assets text box"
        Me.txtAssets.AccessibleName = "Assets text box"
        Me.txtAssets.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtAssets.BackGroundColor = System.Drawing.SystemColors.Window
        Me.txtAssets.CurrencyDecimalDigits = 0
        Me.txtAssets.CurrencyGroupSeparator = ""
        Me.txtAssets.CurrencySymbol = ""
        Me.txtAssets.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtAssets.DecimalValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtAssets.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAssets.Location = New System.Drawing.Point(138, 28)
        Me.txtAssets.MaxValue = New Decimal(New Integer() {999999999, 0, 0, 0})
        Me.txtAssets.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtAssets.Name = "txtAssets"
        Me.txtAssets.NullString = "0"
        Me.txtAssets.Size = New System.Drawing.Size(173, 20)
        Me.txtAssets.TabIndex = 4
        Me.txtAssets.Text = "0"
        '
        'cbxAssetsOperator
        '
        Me.cbxAssetsOperator.AccessibleDescription = "Assets Operator Combobox"
        Me.cbxAssetsOperator.AccessibleName = "Assets Operator Combobox"
        Me.cbxAssetsOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxAssetsOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxAssetsOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxAssetsOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxAssetsOperator.Location = New System.Drawing.Point(90, 28)
        Me.cbxAssetsOperator.Name = "cbxAssetsOperator"
        Me.cbxAssetsOperator.Size = New System.Drawing.Size(48, 22)
        Me.cbxAssetsOperator.TabIndex = 3
        '
        'cbxOLC
        '
        Me.cbxOLC.AccessibleDescription = "OLC combobox"
        Me.cbxOLC.AccessibleName = "OLC combobox"
        Me.cbxOLC.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxOLC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxOLC.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxOLC.ForeColor = System.Drawing.Color.Black
        Me.cbxOLC.Location = New System.Drawing.Point(90, 51)
        Me.cbxOLC.Name = "cbxOLC"
        Me.cbxOLC.Size = New System.Drawing.Size(221, 22)
        Me.cbxOLC.TabIndex = 6
        Me.cbxOLC.Visible = False
        '
        'lblOLC
        '
        Me.lblOLC.AccessibleDescription = "OLC label"
        Me.lblOLC.AccessibleName = "OLC label"
        Me.lblOLC.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblOLC.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOLC.Location = New System.Drawing.Point(29, 51)
        Me.lblOLC.Name = "lblOLC"
        Me.lblOLC.Size = New System.Drawing.Size(58, 15)
        Me.lblOLC.TabIndex = 5
        Me.lblOLC.Text = "OLC:"
        Me.lblOLC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOLCDescription
        '
        Me.lblOLCDescription.AccessibleDescription = "OLC 4 - Mortgage Insurance Company"
        Me.lblOLCDescription.AccessibleName = "OLC"
        Me.lblOLCDescription.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOLCDescription.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOLCDescription.Location = New System.Drawing.Point(92, 53)
        Me.lblOLCDescription.Name = "lblOLCDescription"
        Me.lblOLCDescription.Size = New System.Drawing.Size(219, 20)
        Me.lblOLCDescription.TabIndex = 7
        Me.lblOLCDescription.Text = "4 - Mortgage Insurance Company"
        Me.lblOLCDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblOLCDescription.Visible = False
        '
        'ucByOtherDetails
        '
        Me.AccessibleDescription = "Other Institution Details search criteria"
        Me.AccessibleName = "Other Institution Details search criteria"
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.lblOLC)
        Me.Controls.Add(Me.cbxOLC)
        Me.Controls.Add(Me.cbxAssetsOperator)
        Me.Controls.Add(Me.txtAssets)
        Me.Controls.Add(Me.lblAssets)
        Me.Controls.Add(Me.txtTaxID)
        Me.Controls.Add(Me.lblTaxID)
        Me.Controls.Add(Me.lblOLCDescription)
        Me.Name = "ucByOtherDetails"
        Me.Size = New System.Drawing.Size(332, 80)
        CType(Me.txtAssets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
