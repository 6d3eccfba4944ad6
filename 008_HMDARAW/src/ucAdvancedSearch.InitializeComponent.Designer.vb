Partial Class ucAdvancedSearch
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbxOccupancy = New System.Windows.Forms.ComboBox
        Me.cbxPropertyType = New System.Windows.Forms.ComboBox
        Me.cbxLoanPurpose = New System.Windows.Forms.ComboBox
        Me.btnClearPropertyType = New System.Windows.Forms.Button
        Me.cbxPropertyTypeOperator = New System.Windows.Forms.ComboBox
        Me.lblPropertyType = New System.Windows.Forms.Label
        Me.btnClearOccupancy = New System.Windows.Forms.Button
        Me.cbxOccupancyOperator = New System.Windows.Forms.ComboBox
        Me.lblOccupancy = New System.Windows.Forms.Label
        Me.btnClearLoanPurpose = New System.Windows.Forms.Button
        Me.cbxLoanPurposeOperator = New System.Windows.Forms.ComboBox
        Me.lblLoanPurpose = New System.Windows.Forms.Label
        Me.btnClearLoanType = New System.Windows.Forms.Button
        Me.cbxLoanTypeOperator = New System.Windows.Forms.ComboBox
        Me.lblLoanType = New System.Windows.Forms.Label
        Me.cbxLoanType = New System.Windows.Forms.ComboBox
        Me.btnClearApplicantRace3 = New System.Windows.Forms.Button
        Me.cbxApplicantRace3 = New System.Windows.Forms.ComboBox
        Me.btnClearApplicantRace2 = New System.Windows.Forms.Button
        Me.cbxApplicantRace2 = New System.Windows.Forms.ComboBox
        Me.btnClearApplicantRace1 = New System.Windows.Forms.Button
        Me.lblApplicantRace = New System.Windows.Forms.Label
        Me.cbxApplicantRace1 = New System.Windows.Forms.ComboBox
        Me.btnClearCoapplicantEthnicity = New System.Windows.Forms.Button
        Me.cbxCoapplicantEthnicityOperator = New System.Windows.Forms.ComboBox
        Me.lblCoapplicantEthnicity = New System.Windows.Forms.Label
        Me.cbxCoapplicantEthnicity = New System.Windows.Forms.ComboBox
        Me.btnClearApplicantEthnicity = New System.Windows.Forms.Button
        Me.cbxApplicantEthnicityOperator = New System.Windows.Forms.ComboBox
        Me.lblApplicantEthnicity = New System.Windows.Forms.Label
        Me.cbxApplicantEthnicity = New System.Windows.Forms.ComboBox
        Me.btnClearTract = New System.Windows.Forms.Button
        Me.cbxTractOperator = New System.Windows.Forms.ComboBox
        Me.lblTract = New System.Windows.Forms.Label
        Me.btnClearPreapprovals = New System.Windows.Forms.Button
        Me.cbxPreapprovalsOperator = New System.Windows.Forms.ComboBox
        Me.lblPreapprovals = New System.Windows.Forms.Label
        Me.cbxPreapprovals = New System.Windows.Forms.ComboBox
        Me.btnClearActionType = New System.Windows.Forms.Button
        Me.cbxActionTypeOperator = New System.Windows.Forms.ComboBox
        Me.lblActionType = New System.Windows.Forms.Label
        Me.cbxActionType = New System.Windows.Forms.ComboBox
        Me.btnClearLoanAmount = New System.Windows.Forms.Button
        Me.cbxLoanAmountOperator = New System.Windows.Forms.ComboBox
        Me.lblLoanAmount = New System.Windows.Forms.Label
        Me.btnClearCoapplicantRace5 = New System.Windows.Forms.Button
        Me.cbxCoapplicantRace5 = New System.Windows.Forms.ComboBox
        Me.btnClearCoapplicantRace4 = New System.Windows.Forms.Button
        Me.cbxCoapplicantRace4 = New System.Windows.Forms.ComboBox
        Me.btnClearCoapplicantRace3 = New System.Windows.Forms.Button
        Me.cbxCoapplicantRace3 = New System.Windows.Forms.ComboBox
        Me.btnClearCoapplicantRace2 = New System.Windows.Forms.Button
        Me.cbxCoapplicantRace2 = New System.Windows.Forms.ComboBox
        Me.btnClearApplicantRace5 = New System.Windows.Forms.Button
        Me.cbxApplicantRace5 = New System.Windows.Forms.ComboBox
        Me.btnClearApplicantRace4 = New System.Windows.Forms.Button
        Me.cbxApplicantRace4 = New System.Windows.Forms.ComboBox
        Me.btnClearApplicantSex = New System.Windows.Forms.Button
        Me.cbxApplicantSexOperator = New System.Windows.Forms.ComboBox
        Me.lblApplicantSex = New System.Windows.Forms.Label
        Me.cbxApplicantSex = New System.Windows.Forms.ComboBox
        Me.btnClearCoapplicantRace1 = New System.Windows.Forms.Button
        Me.cbxCoapplicantRace1 = New System.Windows.Forms.ComboBox
        Me.btnClearHOEPA = New System.Windows.Forms.Button
        Me.cbxHOEPAOperator = New System.Windows.Forms.ComboBox
        Me.lblHOEPA = New System.Windows.Forms.Label
        Me.cbxHOEPA = New System.Windows.Forms.ComboBox
        Me.btnClearRateSpread = New System.Windows.Forms.Button
        Me.cbxRateSpreadOperator = New System.Windows.Forms.ComboBox
        Me.lblRateSpread = New System.Windows.Forms.Label
        Me.btnClearDenialReason = New System.Windows.Forms.Button
        Me.cbxDenialReason = New System.Windows.Forms.ComboBox
        Me.btnClearPurchaserType = New System.Windows.Forms.Button
        Me.cbxPurchaserTypeOperator = New System.Windows.Forms.ComboBox
        Me.lblPurchaserType = New System.Windows.Forms.Label
        Me.cbxPurchaserType = New System.Windows.Forms.ComboBox
        Me.btnClearApplicantIncome = New System.Windows.Forms.Button
        Me.cbxApplicantIncomeOperator = New System.Windows.Forms.ComboBox
        Me.lblApplicantIncome = New System.Windows.Forms.Label
        Me.btnClearCoapplicantSex = New System.Windows.Forms.Button
        Me.cbxCoapplicantSexOperator = New System.Windows.Forms.ComboBox
        Me.lblCoapplicantSex = New System.Windows.Forms.Label
        Me.cbxCoapplicantSex = New System.Windows.Forms.ComboBox
        Me.btnClearEditStatus = New System.Windows.Forms.Button
        Me.cbxEditStatusOperator = New System.Windows.Forms.ComboBox
        Me.lblEditStatus = New System.Windows.Forms.Label
        Me.cbxEditStatus = New System.Windows.Forms.ComboBox
        Me.btnClearLien = New System.Windows.Forms.Button
        Me.cbxLienOperator = New System.Windows.Forms.ComboBox
        Me.lblLien = New System.Windows.Forms.Label
        Me.cbxLien = New System.Windows.Forms.ComboBox
        Me.btnClearApplicationDatePre2004 = New System.Windows.Forms.Button
        Me.cbxApplicationDatePre2004Operator = New System.Windows.Forms.ComboBox
        Me.lblApplicationDatePre2004 = New System.Windows.Forms.Label
        Me.cbxApplicationDatePre2004 = New System.Windows.Forms.ComboBox
        Me.txtLoanAmount = New Syncfusion.Windows.Forms.Tools.CurrencyTextBox
        Me.txtApplicantIncome = New Syncfusion.Windows.Forms.Tools.CurrencyTextBox
        Me.txtTract = New Syncfusion.Windows.Forms.Tools.CurrencyTextBox
        Me.txtRateSpread = New Syncfusion.Windows.Forms.Tools.CurrencyTextBox
        Me.lblCoapplicant = New System.Windows.Forms.Label
        Me.lblDenialReason = New System.Windows.Forms.Label
        Me.cbxDenialReasonOperator = New System.Windows.Forms.ComboBox
        Me.lblCoapplicantRace1 = New System.Windows.Forms.Label
        Me.lblApplicantRace1 = New System.Windows.Forms.Label
        Me.lblCoapplicantRace5 = New System.Windows.Forms.Label
        Me.lblCoapplicantRace4 = New System.Windows.Forms.Label
        Me.lblCoapplicantRace3 = New System.Windows.Forms.Label
        Me.lblCoapplicantRace2 = New System.Windows.Forms.Label
        Me.lblApplicantRace5 = New System.Windows.Forms.Label
        Me.lblApplicantRace4 = New System.Windows.Forms.Label
        Me.lblApplicantRace3 = New System.Windows.Forms.Label
        Me.lblApplicantRace2 = New System.Windows.Forms.Label
        Me.btnBuildTractList = New System.Windows.Forms.Button
        Me.txtTractList = New System.Windows.Forms.TextBox
        CType(Me.txtLoanAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApplicantIncome, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTract, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRateSpread, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbxOccupancy
        '
        Me.cbxOccupancy.AccessibleDescription = "Occupany combobox"
        Me.cbxOccupancy.AccessibleName = "Occupany combobox"
        Me.cbxOccupancy.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxOccupancy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxOccupancy.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxOccupancy.ItemHeight = 14
        Me.cbxOccupancy.Location = New System.Drawing.Point(184, 72)
        Me.cbxOccupancy.Name = "cbxOccupancy"
        Me.cbxOccupancy.Size = New System.Drawing.Size(380, 22)
        Me.cbxOccupancy.TabIndex = 14
        '
        'cbxPropertyType
        '
        Me.cbxPropertyType.AccessibleDescription = "Property Type combobox"
        Me.cbxPropertyType.AccessibleName = "Property Type combobox"
        Me.cbxPropertyType.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxPropertyType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPropertyType.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxPropertyType.ItemHeight = 14
        Me.cbxPropertyType.Location = New System.Drawing.Point(184, 24)
        Me.cbxPropertyType.Name = "cbxPropertyType"
        Me.cbxPropertyType.Size = New System.Drawing.Size(380, 22)
        Me.cbxPropertyType.TabIndex = 6
        '
        'cbxLoanPurpose
        '
        Me.cbxLoanPurpose.AccessibleDescription = "Loan Purpose combobox"
        Me.cbxLoanPurpose.AccessibleName = "Loan Purpose combobox"
        Me.cbxLoanPurpose.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxLoanPurpose.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLoanPurpose.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxLoanPurpose.ItemHeight = 14
        Me.cbxLoanPurpose.Location = New System.Drawing.Point(184, 48)
        Me.cbxLoanPurpose.Name = "cbxLoanPurpose"
        Me.cbxLoanPurpose.Size = New System.Drawing.Size(380, 22)
        Me.cbxLoanPurpose.TabIndex = 10
        '
        'btnClearPropertyType
        '
        Me.btnClearPropertyType.AccessibleDescription = "Clear Property Type button"
        Me.btnClearPropertyType.AccessibleName = "Clear Property Type button"
        Me.btnClearPropertyType.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearPropertyType.BackColor = System.Drawing.Color.Silver
        Me.btnClearPropertyType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearPropertyType.ForeColor = System.Drawing.Color.Red
        Me.btnClearPropertyType.Location = New System.Drawing.Point(567, 24)
        Me.btnClearPropertyType.Name = "btnClearPropertyType"
        Me.btnClearPropertyType.Size = New System.Drawing.Size(16, 22)
        Me.btnClearPropertyType.TabIndex = 7
        Me.btnClearPropertyType.Text = "X"
        Me.btnClearPropertyType.UseVisualStyleBackColor = False
        '
        'cbxPropertyTypeOperator
        '
        Me.cbxPropertyTypeOperator.AccessibleDescription = "Property Type Operator combobox"
        Me.cbxPropertyTypeOperator.AccessibleName = "Property Type Operator combobox"
        Me.cbxPropertyTypeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxPropertyTypeOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPropertyTypeOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxPropertyTypeOperator.ItemHeight = 14
        Me.cbxPropertyTypeOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxPropertyTypeOperator.Location = New System.Drawing.Point(128, 24)
        Me.cbxPropertyTypeOperator.Name = "cbxPropertyTypeOperator"
        Me.cbxPropertyTypeOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxPropertyTypeOperator.TabIndex = 5
        '
        'lblPropertyType
        '
        Me.lblPropertyType.AccessibleDescription = "Property Type label"
        Me.lblPropertyType.AccessibleName = "Property Type label"
        Me.lblPropertyType.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPropertyType.BackColor = System.Drawing.Color.Silver
        Me.lblPropertyType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPropertyType.Location = New System.Drawing.Point(25, 24)
        Me.lblPropertyType.Name = "lblPropertyType"
        Me.lblPropertyType.Size = New System.Drawing.Size(103, 16)
        Me.lblPropertyType.TabIndex = 4
        Me.lblPropertyType.Text = "Property Type:"
        Me.lblPropertyType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnClearOccupancy
        '
        Me.btnClearOccupancy.AccessibleDescription = "Clear Occupancy button"
        Me.btnClearOccupancy.AccessibleName = "Clear Occupancy button"
        Me.btnClearOccupancy.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearOccupancy.BackColor = System.Drawing.Color.Silver
        Me.btnClearOccupancy.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearOccupancy.ForeColor = System.Drawing.Color.Red
        Me.btnClearOccupancy.Location = New System.Drawing.Point(567, 72)
        Me.btnClearOccupancy.Name = "btnClearOccupancy"
        Me.btnClearOccupancy.Size = New System.Drawing.Size(16, 22)
        Me.btnClearOccupancy.TabIndex = 15
        Me.btnClearOccupancy.Text = "X"
        Me.btnClearOccupancy.UseVisualStyleBackColor = False
        '
        'cbxOccupancyOperator
        '
        Me.cbxOccupancyOperator.AccessibleDescription = "Occupany Operator combobox"
        Me.cbxOccupancyOperator.AccessibleName = "Occupany Operator combobox"
        Me.cbxOccupancyOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxOccupancyOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxOccupancyOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxOccupancyOperator.ItemHeight = 14
        Me.cbxOccupancyOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxOccupancyOperator.Location = New System.Drawing.Point(128, 72)
        Me.cbxOccupancyOperator.Name = "cbxOccupancyOperator"
        Me.cbxOccupancyOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxOccupancyOperator.TabIndex = 13
        '
        'lblOccupancy
        '
        Me.lblOccupancy.AccessibleDescription = "Occupancy label"
        Me.lblOccupancy.AccessibleName = "Occupancy label"
        Me.lblOccupancy.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblOccupancy.BackColor = System.Drawing.Color.Silver
        Me.lblOccupancy.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOccupancy.Location = New System.Drawing.Point(28, 72)
        Me.lblOccupancy.Name = "lblOccupancy"
        Me.lblOccupancy.Size = New System.Drawing.Size(100, 16)
        Me.lblOccupancy.TabIndex = 12
        Me.lblOccupancy.Text = "Occupancy:"
        Me.lblOccupancy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnClearLoanPurpose
        '
        Me.btnClearLoanPurpose.AccessibleDescription = "Clear Loan Purpose button"
        Me.btnClearLoanPurpose.AccessibleName = "Clear Loan Purpose button"
        Me.btnClearLoanPurpose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearLoanPurpose.BackColor = System.Drawing.Color.Silver
        Me.btnClearLoanPurpose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearLoanPurpose.ForeColor = System.Drawing.Color.Red
        Me.btnClearLoanPurpose.Location = New System.Drawing.Point(567, 48)
        Me.btnClearLoanPurpose.Name = "btnClearLoanPurpose"
        Me.btnClearLoanPurpose.Size = New System.Drawing.Size(16, 22)
        Me.btnClearLoanPurpose.TabIndex = 11
        Me.btnClearLoanPurpose.Text = "X"
        Me.btnClearLoanPurpose.UseVisualStyleBackColor = False
        '
        'cbxLoanPurposeOperator
        '
        Me.cbxLoanPurposeOperator.AccessibleDescription = "Loan Purpose Operator combobox"
        Me.cbxLoanPurposeOperator.AccessibleName = "Loan Purpose Operator combobox"
        Me.cbxLoanPurposeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxLoanPurposeOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLoanPurposeOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxLoanPurposeOperator.ItemHeight = 14
        Me.cbxLoanPurposeOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxLoanPurposeOperator.Location = New System.Drawing.Point(128, 48)
        Me.cbxLoanPurposeOperator.Name = "cbxLoanPurposeOperator"
        Me.cbxLoanPurposeOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxLoanPurposeOperator.TabIndex = 9
        '
        'lblLoanPurpose
        '
        Me.lblLoanPurpose.AccessibleDescription = "Loan Purpose label"
        Me.lblLoanPurpose.AccessibleName = "Loan Purpose label"
        Me.lblLoanPurpose.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLoanPurpose.BackColor = System.Drawing.Color.Silver
        Me.lblLoanPurpose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoanPurpose.Location = New System.Drawing.Point(25, 48)
        Me.lblLoanPurpose.Name = "lblLoanPurpose"
        Me.lblLoanPurpose.Size = New System.Drawing.Size(103, 16)
        Me.lblLoanPurpose.TabIndex = 8
        Me.lblLoanPurpose.Text = "Loan Purpose:"
        Me.lblLoanPurpose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnClearLoanType
        '
        Me.btnClearLoanType.AccessibleDescription = "Clear Loan Type button"
        Me.btnClearLoanType.AccessibleName = "Clear Loan Type button"
        Me.btnClearLoanType.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearLoanType.BackColor = System.Drawing.Color.Silver
        Me.btnClearLoanType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearLoanType.ForeColor = System.Drawing.Color.Red
        Me.btnClearLoanType.Location = New System.Drawing.Point(567, 0)
        Me.btnClearLoanType.Name = "btnClearLoanType"
        Me.btnClearLoanType.Size = New System.Drawing.Size(16, 22)
        Me.btnClearLoanType.TabIndex = 3
        Me.btnClearLoanType.Text = "X"
        Me.btnClearLoanType.UseVisualStyleBackColor = False
        '
        'cbxLoanTypeOperator
        '
        Me.cbxLoanTypeOperator.AccessibleDescription = "Loan Type Operator combobox"
        Me.cbxLoanTypeOperator.AccessibleName = "Loan Type Operator combobox"
        Me.cbxLoanTypeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxLoanTypeOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLoanTypeOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxLoanTypeOperator.ItemHeight = 14
        Me.cbxLoanTypeOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxLoanTypeOperator.Location = New System.Drawing.Point(128, 0)
        Me.cbxLoanTypeOperator.Name = "cbxLoanTypeOperator"
        Me.cbxLoanTypeOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxLoanTypeOperator.TabIndex = 1
        '
        'lblLoanType
        '
        Me.lblLoanType.AccessibleDescription = "Loan Type label"
        Me.lblLoanType.AccessibleName = "Loan Type label"
        Me.lblLoanType.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLoanType.BackColor = System.Drawing.Color.Silver
        Me.lblLoanType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoanType.Location = New System.Drawing.Point(29, 0)
        Me.lblLoanType.Name = "lblLoanType"
        Me.lblLoanType.Size = New System.Drawing.Size(99, 16)
        Me.lblLoanType.TabIndex = 0
        Me.lblLoanType.Text = "Loan Type:"
        Me.lblLoanType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxLoanType
        '
        Me.cbxLoanType.AccessibleDescription = "Loan Type combobox"
        Me.cbxLoanType.AccessibleName = "Loan Type combobox"
        Me.cbxLoanType.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxLoanType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLoanType.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxLoanType.ItemHeight = 14
        Me.cbxLoanType.Location = New System.Drawing.Point(184, 0)
        Me.cbxLoanType.Name = "cbxLoanType"
        Me.cbxLoanType.Size = New System.Drawing.Size(380, 22)
        Me.cbxLoanType.TabIndex = 2
        '
        'btnClearApplicantRace3
        '
        Me.btnClearApplicantRace3.AccessibleDescription = "Clear Applicant Race 3 button"
        Me.btnClearApplicantRace3.AccessibleName = "Clear Applicant Race 3 button"
        Me.btnClearApplicantRace3.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearApplicantRace3.BackColor = System.Drawing.Color.Silver
        Me.btnClearApplicantRace3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearApplicantRace3.ForeColor = System.Drawing.Color.Red
        Me.btnClearApplicantRace3.Location = New System.Drawing.Point(567, 288)
        Me.btnClearApplicantRace3.Name = "btnClearApplicantRace3"
        Me.btnClearApplicantRace3.Size = New System.Drawing.Size(16, 22)
        Me.btnClearApplicantRace3.TabIndex = 50
        Me.btnClearApplicantRace3.Text = "X"
        Me.btnClearApplicantRace3.UseVisualStyleBackColor = False
        '
        'cbxApplicantRace3
        '
        Me.cbxApplicantRace3.AccessibleDescription = "Applicant Race 3 combobox"
        Me.cbxApplicantRace3.AccessibleName = "Applicant Race 3 combobox"
        Me.cbxApplicantRace3.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantRace3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantRace3.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantRace3.ItemHeight = 14
        Me.cbxApplicantRace3.Location = New System.Drawing.Point(184, 288)
        Me.cbxApplicantRace3.Name = "cbxApplicantRace3"
        Me.cbxApplicantRace3.Size = New System.Drawing.Size(380, 22)
        Me.cbxApplicantRace3.TabIndex = 49
        '
        'btnClearApplicantRace2
        '
        Me.btnClearApplicantRace2.AccessibleDescription = "Clear Applicant Race 2 button"
        Me.btnClearApplicantRace2.AccessibleName = "Clear Applicant Race 2 button"
        Me.btnClearApplicantRace2.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearApplicantRace2.BackColor = System.Drawing.Color.Silver
        Me.btnClearApplicantRace2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearApplicantRace2.ForeColor = System.Drawing.Color.Red
        Me.btnClearApplicantRace2.Location = New System.Drawing.Point(567, 264)
        Me.btnClearApplicantRace2.Name = "btnClearApplicantRace2"
        Me.btnClearApplicantRace2.Size = New System.Drawing.Size(16, 22)
        Me.btnClearApplicantRace2.TabIndex = 47
        Me.btnClearApplicantRace2.Text = "X"
        Me.btnClearApplicantRace2.UseVisualStyleBackColor = False
        '
        'cbxApplicantRace2
        '
        Me.cbxApplicantRace2.AccessibleDescription = "Applicant Race 2 combobox"
        Me.cbxApplicantRace2.AccessibleName = "Applicant Race 2 combobox"
        Me.cbxApplicantRace2.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantRace2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantRace2.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantRace2.ItemHeight = 14
        Me.cbxApplicantRace2.Location = New System.Drawing.Point(184, 264)
        Me.cbxApplicantRace2.Name = "cbxApplicantRace2"
        Me.cbxApplicantRace2.Size = New System.Drawing.Size(380, 22)
        Me.cbxApplicantRace2.TabIndex = 46
        '
        'btnClearApplicantRace1
        '
        Me.btnClearApplicantRace1.AccessibleDescription = "Clear Applicant Race 1 button"
        Me.btnClearApplicantRace1.AccessibleName = "Clear Applicant Race 1 button"
        Me.btnClearApplicantRace1.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearApplicantRace1.BackColor = System.Drawing.Color.Silver
        Me.btnClearApplicantRace1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearApplicantRace1.ForeColor = System.Drawing.Color.Red
        Me.btnClearApplicantRace1.Location = New System.Drawing.Point(567, 240)
        Me.btnClearApplicantRace1.Name = "btnClearApplicantRace1"
        Me.btnClearApplicantRace1.Size = New System.Drawing.Size(16, 22)
        Me.btnClearApplicantRace1.TabIndex = 44
        Me.btnClearApplicantRace1.Text = "X"
        Me.btnClearApplicantRace1.UseVisualStyleBackColor = False
        '
        'lblApplicantRace
        '
        Me.lblApplicantRace.AccessibleDescription = "Applicant Race label"
        Me.lblApplicantRace.AccessibleName = "Applicant Race label"
        Me.lblApplicantRace.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace.BackColor = System.Drawing.Color.Silver
        Me.lblApplicantRace.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace.Location = New System.Drawing.Point(38, 256)
        Me.lblApplicantRace.Name = "lblApplicantRace"
        Me.lblApplicantRace.Size = New System.Drawing.Size(82, 80)
        Me.lblApplicantRace.TabIndex = 41
        Me.lblApplicantRace.Text = "Applicant Race:  (Select up to 5 criteria in any order)"
        Me.lblApplicantRace.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxApplicantRace1
        '
        Me.cbxApplicantRace1.AccessibleDescription = "Applicant Race 1 combobox"
        Me.cbxApplicantRace1.AccessibleName = "Applicant Race 1 combobox"
        Me.cbxApplicantRace1.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantRace1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantRace1.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantRace1.ItemHeight = 14
        Me.cbxApplicantRace1.Location = New System.Drawing.Point(184, 240)
        Me.cbxApplicantRace1.Name = "cbxApplicantRace1"
        Me.cbxApplicantRace1.Size = New System.Drawing.Size(380, 22)
        Me.cbxApplicantRace1.TabIndex = 43
        '
        'btnClearCoapplicantEthnicity
        '
        Me.btnClearCoapplicantEthnicity.AccessibleDescription = "Clear Coapplicant Ethnicity button"
        Me.btnClearCoapplicantEthnicity.AccessibleName = "Clear Coapplicant Ethnicity button"
        Me.btnClearCoapplicantEthnicity.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearCoapplicantEthnicity.BackColor = System.Drawing.Color.Silver
        Me.btnClearCoapplicantEthnicity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearCoapplicantEthnicity.ForeColor = System.Drawing.Color.Red
        Me.btnClearCoapplicantEthnicity.Location = New System.Drawing.Point(567, 216)
        Me.btnClearCoapplicantEthnicity.Name = "btnClearCoapplicantEthnicity"
        Me.btnClearCoapplicantEthnicity.Size = New System.Drawing.Size(16, 22)
        Me.btnClearCoapplicantEthnicity.TabIndex = 40
        Me.btnClearCoapplicantEthnicity.Text = "X"
        Me.btnClearCoapplicantEthnicity.UseVisualStyleBackColor = False
        '
        'cbxCoapplicantEthnicityOperator
        '
        Me.cbxCoapplicantEthnicityOperator.AccessibleDescription = "Coapplicant Ethnicity Operator combobox"
        Me.cbxCoapplicantEthnicityOperator.AccessibleName = "Coapplicant Ethnicity Operator combobox"
        Me.cbxCoapplicantEthnicityOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCoapplicantEthnicityOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCoapplicantEthnicityOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxCoapplicantEthnicityOperator.ItemHeight = 14
        Me.cbxCoapplicantEthnicityOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxCoapplicantEthnicityOperator.Location = New System.Drawing.Point(128, 216)
        Me.cbxCoapplicantEthnicityOperator.Name = "cbxCoapplicantEthnicityOperator"
        Me.cbxCoapplicantEthnicityOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxCoapplicantEthnicityOperator.TabIndex = 38
        '
        'lblCoapplicantEthnicity
        '
        Me.lblCoapplicantEthnicity.AccessibleDescription = "Coapplicant Ethnicity label"
        Me.lblCoapplicantEthnicity.AccessibleName = "Coapplicant Ethnicity label"
        Me.lblCoapplicantEthnicity.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantEthnicity.BackColor = System.Drawing.Color.Silver
        Me.lblCoapplicantEthnicity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantEthnicity.Location = New System.Drawing.Point(8, 216)
        Me.lblCoapplicantEthnicity.Name = "lblCoapplicantEthnicity"
        Me.lblCoapplicantEthnicity.Size = New System.Drawing.Size(120, 16)
        Me.lblCoapplicantEthnicity.TabIndex = 37
        Me.lblCoapplicantEthnicity.Text = "Co-applicant Ethnicity:"
        Me.lblCoapplicantEthnicity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxCoapplicantEthnicity
        '
        Me.cbxCoapplicantEthnicity.AccessibleDescription = "Coapplicant Ethnicity combobox"
        Me.cbxCoapplicantEthnicity.AccessibleName = "Coapplicant Ethnicity combobox"
        Me.cbxCoapplicantEthnicity.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCoapplicantEthnicity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCoapplicantEthnicity.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxCoapplicantEthnicity.ItemHeight = 14
        Me.cbxCoapplicantEthnicity.Location = New System.Drawing.Point(184, 216)
        Me.cbxCoapplicantEthnicity.Name = "cbxCoapplicantEthnicity"
        Me.cbxCoapplicantEthnicity.Size = New System.Drawing.Size(380, 22)
        Me.cbxCoapplicantEthnicity.TabIndex = 39
        '
        'btnClearApplicantEthnicity
        '
        Me.btnClearApplicantEthnicity.AccessibleDescription = "Clear Applicant Ethnicity button"
        Me.btnClearApplicantEthnicity.AccessibleName = "Clear Applicant Ethnicity button"
        Me.btnClearApplicantEthnicity.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearApplicantEthnicity.BackColor = System.Drawing.Color.Silver
        Me.btnClearApplicantEthnicity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearApplicantEthnicity.ForeColor = System.Drawing.Color.Red
        Me.btnClearApplicantEthnicity.Location = New System.Drawing.Point(567, 192)
        Me.btnClearApplicantEthnicity.Name = "btnClearApplicantEthnicity"
        Me.btnClearApplicantEthnicity.Size = New System.Drawing.Size(16, 22)
        Me.btnClearApplicantEthnicity.TabIndex = 36
        Me.btnClearApplicantEthnicity.Text = "X"
        Me.btnClearApplicantEthnicity.UseVisualStyleBackColor = False
        '
        'cbxApplicantEthnicityOperator
        '
        Me.cbxApplicantEthnicityOperator.AccessibleDescription = "Applicant Ethnicity Operator combobox"
        Me.cbxApplicantEthnicityOperator.AccessibleName = "Applicant Ethnicity Operator Combobox"
        Me.cbxApplicantEthnicityOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantEthnicityOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantEthnicityOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantEthnicityOperator.ItemHeight = 14
        Me.cbxApplicantEthnicityOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxApplicantEthnicityOperator.Location = New System.Drawing.Point(128, 192)
        Me.cbxApplicantEthnicityOperator.Name = "cbxApplicantEthnicityOperator"
        Me.cbxApplicantEthnicityOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxApplicantEthnicityOperator.TabIndex = 34
        '
        'lblApplicantEthnicity
        '
        Me.lblApplicantEthnicity.AccessibleDescription = "Applicant Ethnicity label"
        Me.lblApplicantEthnicity.AccessibleName = "Applicant Ethnicity label"
        Me.lblApplicantEthnicity.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantEthnicity.BackColor = System.Drawing.Color.Silver
        Me.lblApplicantEthnicity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantEthnicity.Location = New System.Drawing.Point(16, 192)
        Me.lblApplicantEthnicity.Name = "lblApplicantEthnicity"
        Me.lblApplicantEthnicity.Size = New System.Drawing.Size(112, 16)
        Me.lblApplicantEthnicity.TabIndex = 33
        Me.lblApplicantEthnicity.Text = "Applicant Ethnicity:"
        Me.lblApplicantEthnicity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxApplicantEthnicity
        '
        Me.cbxApplicantEthnicity.AccessibleDescription = "Applicant Ethnicity combobox"
        Me.cbxApplicantEthnicity.AccessibleName = "Applicant Ethnicity combobox"
        Me.cbxApplicantEthnicity.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantEthnicity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantEthnicity.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantEthnicity.ItemHeight = 14
        Me.cbxApplicantEthnicity.Location = New System.Drawing.Point(184, 192)
        Me.cbxApplicantEthnicity.Name = "cbxApplicantEthnicity"
        Me.cbxApplicantEthnicity.Size = New System.Drawing.Size(380, 22)
        Me.cbxApplicantEthnicity.TabIndex = 35
        '
        'btnClearTract
        '
        Me.btnClearTract.AccessibleDescription = "Clear Tract button"
        Me.btnClearTract.AccessibleName = "Clear Tract button"
        Me.btnClearTract.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearTract.BackColor = System.Drawing.Color.Silver
        Me.btnClearTract.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearTract.ForeColor = System.Drawing.Color.Red
        Me.btnClearTract.Location = New System.Drawing.Point(567, 168)
        Me.btnClearTract.Name = "btnClearTract"
        Me.btnClearTract.Size = New System.Drawing.Size(16, 22)
        Me.btnClearTract.TabIndex = 32
        Me.btnClearTract.Text = "X"
        Me.btnClearTract.UseVisualStyleBackColor = False
        '
        'cbxTractOperator
        '
        Me.cbxTractOperator.AccessibleDescription = "Tract Operator combobox"
        Me.cbxTractOperator.AccessibleName = "Tract Operator combobox"
        Me.cbxTractOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxTractOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTractOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxTractOperator.ItemHeight = 14
        Me.cbxTractOperator.Items.AddRange(New Object() {">=", "=", "<=", "= NA", "List..."})
        Me.cbxTractOperator.Location = New System.Drawing.Point(128, 168)
        Me.cbxTractOperator.Name = "cbxTractOperator"
        Me.cbxTractOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxTractOperator.TabIndex = 29
        '
        'lblTract
        '
        Me.lblTract.AccessibleDescription = "Tract label"
        Me.lblTract.AccessibleName = "Tract label"
        Me.lblTract.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTract.BackColor = System.Drawing.Color.Silver
        Me.lblTract.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTract.Location = New System.Drawing.Point(16, 168)
        Me.lblTract.Name = "lblTract"
        Me.lblTract.Size = New System.Drawing.Size(104, 16)
        Me.lblTract.TabIndex = 28
        Me.lblTract.Text = "Census Tract #:"
        Me.lblTract.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnClearPreapprovals
        '
        Me.btnClearPreapprovals.AccessibleDescription = "Clear Preapprovals button"
        Me.btnClearPreapprovals.AccessibleName = "Clear Preapprovals button"
        Me.btnClearPreapprovals.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearPreapprovals.BackColor = System.Drawing.Color.Silver
        Me.btnClearPreapprovals.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearPreapprovals.ForeColor = System.Drawing.Color.Red
        Me.btnClearPreapprovals.Location = New System.Drawing.Point(567, 120)
        Me.btnClearPreapprovals.Name = "btnClearPreapprovals"
        Me.btnClearPreapprovals.Size = New System.Drawing.Size(16, 22)
        Me.btnClearPreapprovals.TabIndex = 23
        Me.btnClearPreapprovals.Text = "X"
        Me.btnClearPreapprovals.UseVisualStyleBackColor = False
        '
        'cbxPreapprovalsOperator
        '
        Me.cbxPreapprovalsOperator.AccessibleDescription = "Preapprovals Operator combobox"
        Me.cbxPreapprovalsOperator.AccessibleName = "Preapprovals Operator combobox"
        Me.cbxPreapprovalsOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxPreapprovalsOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPreapprovalsOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxPreapprovalsOperator.ItemHeight = 14
        Me.cbxPreapprovalsOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxPreapprovalsOperator.Location = New System.Drawing.Point(128, 120)
        Me.cbxPreapprovalsOperator.Name = "cbxPreapprovalsOperator"
        Me.cbxPreapprovalsOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxPreapprovalsOperator.TabIndex = 21
        '
        'lblPreapprovals
        '
        Me.lblPreapprovals.AccessibleDescription = "Preapproval label"
        Me.lblPreapprovals.AccessibleName = "Preapproval label"
        Me.lblPreapprovals.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPreapprovals.BackColor = System.Drawing.Color.Silver
        Me.lblPreapprovals.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreapprovals.Location = New System.Drawing.Point(23, 120)
        Me.lblPreapprovals.Name = "lblPreapprovals"
        Me.lblPreapprovals.Size = New System.Drawing.Size(105, 16)
        Me.lblPreapprovals.TabIndex = 20
        Me.lblPreapprovals.Text = "Preapproval:"
        Me.lblPreapprovals.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxPreapprovals
        '
        Me.cbxPreapprovals.AccessibleDescription = "Preapprovals combobox"
        Me.cbxPreapprovals.AccessibleName = "Preapprovals combobox"
        Me.cbxPreapprovals.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxPreapprovals.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPreapprovals.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxPreapprovals.ItemHeight = 14
        Me.cbxPreapprovals.Location = New System.Drawing.Point(184, 120)
        Me.cbxPreapprovals.Name = "cbxPreapprovals"
        Me.cbxPreapprovals.Size = New System.Drawing.Size(380, 22)
        Me.cbxPreapprovals.TabIndex = 22
        '
        'btnClearActionType
        '
        Me.btnClearActionType.AccessibleDescription = "Clear Action Type button"
        Me.btnClearActionType.AccessibleName = "Clear Action Type button"
        Me.btnClearActionType.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearActionType.BackColor = System.Drawing.Color.Silver
        Me.btnClearActionType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearActionType.ForeColor = System.Drawing.Color.Red
        Me.btnClearActionType.Location = New System.Drawing.Point(567, 144)
        Me.btnClearActionType.Name = "btnClearActionType"
        Me.btnClearActionType.Size = New System.Drawing.Size(16, 22)
        Me.btnClearActionType.TabIndex = 27
        Me.btnClearActionType.Text = "X"
        Me.btnClearActionType.UseVisualStyleBackColor = False
        '
        'cbxActionTypeOperator
        '
        Me.cbxActionTypeOperator.AccessibleDescription = "Action Type Operator combobox"
        Me.cbxActionTypeOperator.AccessibleName = "Action Type Operator combobox"
        Me.cbxActionTypeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxActionTypeOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxActionTypeOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxActionTypeOperator.ItemHeight = 14
        Me.cbxActionTypeOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxActionTypeOperator.Location = New System.Drawing.Point(128, 144)
        Me.cbxActionTypeOperator.Name = "cbxActionTypeOperator"
        Me.cbxActionTypeOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxActionTypeOperator.TabIndex = 25
        '
        'lblActionType
        '
        Me.lblActionType.AccessibleDescription = "Action Type label"
        Me.lblActionType.AccessibleName = "Action Type label"
        Me.lblActionType.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblActionType.BackColor = System.Drawing.Color.Silver
        Me.lblActionType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActionType.Location = New System.Drawing.Point(17, 144)
        Me.lblActionType.Name = "lblActionType"
        Me.lblActionType.Size = New System.Drawing.Size(111, 16)
        Me.lblActionType.TabIndex = 24
        Me.lblActionType.Text = "Action Type:"
        Me.lblActionType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxActionType
        '
        Me.cbxActionType.AccessibleDescription = "Action Type combobox"
        Me.cbxActionType.AccessibleName = "Action Type combobox"
        Me.cbxActionType.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxActionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxActionType.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxActionType.ItemHeight = 14
        Me.cbxActionType.Location = New System.Drawing.Point(184, 144)
        Me.cbxActionType.Name = "cbxActionType"
        Me.cbxActionType.Size = New System.Drawing.Size(380, 22)
        Me.cbxActionType.TabIndex = 26
        '
        'btnClearLoanAmount
        '
        Me.btnClearLoanAmount.AccessibleDescription = "Clear Loan Amount button"
        Me.btnClearLoanAmount.AccessibleName = "Clear Loan Amount button"
        Me.btnClearLoanAmount.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearLoanAmount.BackColor = System.Drawing.Color.Silver
        Me.btnClearLoanAmount.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearLoanAmount.ForeColor = System.Drawing.Color.Red
        Me.btnClearLoanAmount.Location = New System.Drawing.Point(567, 96)
        Me.btnClearLoanAmount.Name = "btnClearLoanAmount"
        Me.btnClearLoanAmount.Size = New System.Drawing.Size(16, 22)
        Me.btnClearLoanAmount.TabIndex = 19
        Me.btnClearLoanAmount.Text = "X"
        Me.btnClearLoanAmount.UseVisualStyleBackColor = False
        '
        'cbxLoanAmountOperator
        '
        Me.cbxLoanAmountOperator.AccessibleDescription = "Loan Amount Operator combobox"
        Me.cbxLoanAmountOperator.AccessibleName = "Loan Amount Operator combobox"
        Me.cbxLoanAmountOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxLoanAmountOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLoanAmountOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxLoanAmountOperator.ItemHeight = 14
        Me.cbxLoanAmountOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxLoanAmountOperator.Location = New System.Drawing.Point(128, 96)
        Me.cbxLoanAmountOperator.Name = "cbxLoanAmountOperator"
        Me.cbxLoanAmountOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxLoanAmountOperator.TabIndex = 17
        '
        'lblLoanAmount
        '
        Me.lblLoanAmount.AccessibleDescription = "Loan Amount label"
        Me.lblLoanAmount.AccessibleName = "Loan Amount label"
        Me.lblLoanAmount.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLoanAmount.BackColor = System.Drawing.Color.Silver
        Me.lblLoanAmount.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoanAmount.Location = New System.Drawing.Point(13, 96)
        Me.lblLoanAmount.Name = "lblLoanAmount"
        Me.lblLoanAmount.Size = New System.Drawing.Size(115, 16)
        Me.lblLoanAmount.TabIndex = 16
        Me.lblLoanAmount.Text = "Loan Amount (000s):"
        Me.lblLoanAmount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnClearCoapplicantRace5
        '
        Me.btnClearCoapplicantRace5.AccessibleDescription = "Clear Coapplicant Race 5 button"
        Me.btnClearCoapplicantRace5.AccessibleName = "Clear Coapplicant Race 5 button"
        Me.btnClearCoapplicantRace5.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearCoapplicantRace5.BackColor = System.Drawing.Color.Silver
        Me.btnClearCoapplicantRace5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearCoapplicantRace5.ForeColor = System.Drawing.Color.Red
        Me.btnClearCoapplicantRace5.Location = New System.Drawing.Point(567, 456)
        Me.btnClearCoapplicantRace5.Name = "btnClearCoapplicantRace5"
        Me.btnClearCoapplicantRace5.Size = New System.Drawing.Size(16, 22)
        Me.btnClearCoapplicantRace5.TabIndex = 72
        Me.btnClearCoapplicantRace5.Text = "X"
        Me.btnClearCoapplicantRace5.UseVisualStyleBackColor = False
        '
        'cbxCoapplicantRace5
        '
        Me.cbxCoapplicantRace5.AccessibleDescription = "Coapplicant Race 5 combobox"
        Me.cbxCoapplicantRace5.AccessibleName = "Coapplicant Race 5 combobox"
        Me.cbxCoapplicantRace5.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCoapplicantRace5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCoapplicantRace5.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxCoapplicantRace5.ItemHeight = 14
        Me.cbxCoapplicantRace5.Location = New System.Drawing.Point(184, 456)
        Me.cbxCoapplicantRace5.Name = "cbxCoapplicantRace5"
        Me.cbxCoapplicantRace5.Size = New System.Drawing.Size(380, 22)
        Me.cbxCoapplicantRace5.TabIndex = 71
        '
        'btnClearCoapplicantRace4
        '
        Me.btnClearCoapplicantRace4.AccessibleDescription = "Clear Coapplicant Race 4 button"
        Me.btnClearCoapplicantRace4.AccessibleName = "Clear Coapplicant Race 4 button"
        Me.btnClearCoapplicantRace4.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearCoapplicantRace4.BackColor = System.Drawing.Color.Silver
        Me.btnClearCoapplicantRace4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearCoapplicantRace4.ForeColor = System.Drawing.Color.Red
        Me.btnClearCoapplicantRace4.Location = New System.Drawing.Point(567, 432)
        Me.btnClearCoapplicantRace4.Name = "btnClearCoapplicantRace4"
        Me.btnClearCoapplicantRace4.Size = New System.Drawing.Size(16, 22)
        Me.btnClearCoapplicantRace4.TabIndex = 69
        Me.btnClearCoapplicantRace4.Text = "X"
        Me.btnClearCoapplicantRace4.UseVisualStyleBackColor = False
        '
        'cbxCoapplicantRace4
        '
        Me.cbxCoapplicantRace4.AccessibleDescription = "Coapplicant Race 4 combobox"
        Me.cbxCoapplicantRace4.AccessibleName = "Coapplicant Race 4 combobox"
        Me.cbxCoapplicantRace4.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCoapplicantRace4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCoapplicantRace4.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxCoapplicantRace4.ItemHeight = 14
        Me.cbxCoapplicantRace4.Location = New System.Drawing.Point(184, 432)
        Me.cbxCoapplicantRace4.Name = "cbxCoapplicantRace4"
        Me.cbxCoapplicantRace4.Size = New System.Drawing.Size(380, 22)
        Me.cbxCoapplicantRace4.TabIndex = 68
        '
        'btnClearCoapplicantRace3
        '
        Me.btnClearCoapplicantRace3.AccessibleDescription = "Clear Coapplicant Race 3 button"
        Me.btnClearCoapplicantRace3.AccessibleName = "Clear Coapplicant Race 3 button"
        Me.btnClearCoapplicantRace3.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearCoapplicantRace3.BackColor = System.Drawing.Color.Silver
        Me.btnClearCoapplicantRace3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearCoapplicantRace3.ForeColor = System.Drawing.Color.Red
        Me.btnClearCoapplicantRace3.Location = New System.Drawing.Point(567, 408)
        Me.btnClearCoapplicantRace3.Name = "btnClearCoapplicantRace3"
        Me.btnClearCoapplicantRace3.Size = New System.Drawing.Size(16, 22)
        Me.btnClearCoapplicantRace3.TabIndex = 66
        Me.btnClearCoapplicantRace3.Text = "X"
        Me.btnClearCoapplicantRace3.UseVisualStyleBackColor = False
        '
        'cbxCoapplicantRace3
        '
        Me.cbxCoapplicantRace3.AccessibleDescription = "Coapplicant Race 3 combobox"
        Me.cbxCoapplicantRace3.AccessibleName = "Coapplicant Race 3 combobox"
        Me.cbxCoapplicantRace3.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCoapplicantRace3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCoapplicantRace3.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxCoapplicantRace3.ItemHeight = 14
        Me.cbxCoapplicantRace3.Location = New System.Drawing.Point(184, 408)
        Me.cbxCoapplicantRace3.Name = "cbxCoapplicantRace3"
        Me.cbxCoapplicantRace3.Size = New System.Drawing.Size(380, 22)
        Me.cbxCoapplicantRace3.TabIndex = 65
        '
        'btnClearCoapplicantRace2
        '
        Me.btnClearCoapplicantRace2.AccessibleDescription = "Clear Coapplicant Race 2 button"
        Me.btnClearCoapplicantRace2.AccessibleName = "Clear Coapplicant Race 2 button"
        Me.btnClearCoapplicantRace2.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearCoapplicantRace2.BackColor = System.Drawing.Color.Silver
        Me.btnClearCoapplicantRace2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearCoapplicantRace2.ForeColor = System.Drawing.Color.Red
        Me.btnClearCoapplicantRace2.Location = New System.Drawing.Point(567, 384)
        Me.btnClearCoapplicantRace2.Name = "btnClearCoapplicantRace2"
        Me.btnClearCoapplicantRace2.Size = New System.Drawing.Size(16, 22)
        Me.btnClearCoapplicantRace2.TabIndex = 63
        Me.btnClearCoapplicantRace2.Text = "X"
        Me.btnClearCoapplicantRace2.UseVisualStyleBackColor = False
        '
        'cbxCoapplicantRace2
        '
        Me.cbxCoapplicantRace2.AccessibleDescription = "Coapplicant Race 2 combobox"
        Me.cbxCoapplicantRace2.AccessibleName = "Coapplicant Race 2 combobox"
        Me.cbxCoapplicantRace2.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCoapplicantRace2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCoapplicantRace2.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxCoapplicantRace2.ItemHeight = 14
        Me.cbxCoapplicantRace2.Location = New System.Drawing.Point(184, 384)
        Me.cbxCoapplicantRace2.Name = "cbxCoapplicantRace2"
        Me.cbxCoapplicantRace2.Size = New System.Drawing.Size(380, 22)
        Me.cbxCoapplicantRace2.TabIndex = 62
        '
        'btnClearApplicantRace5
        '
        Me.btnClearApplicantRace5.AccessibleDescription = "Clear Applicant Race 5 button"
        Me.btnClearApplicantRace5.AccessibleName = "Clear Applicant Race 5 button"
        Me.btnClearApplicantRace5.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearApplicantRace5.BackColor = System.Drawing.Color.Silver
        Me.btnClearApplicantRace5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearApplicantRace5.ForeColor = System.Drawing.Color.Red
        Me.btnClearApplicantRace5.Location = New System.Drawing.Point(567, 336)
        Me.btnClearApplicantRace5.Name = "btnClearApplicantRace5"
        Me.btnClearApplicantRace5.Size = New System.Drawing.Size(16, 22)
        Me.btnClearApplicantRace5.TabIndex = 56
        Me.btnClearApplicantRace5.Text = "X"
        Me.btnClearApplicantRace5.UseVisualStyleBackColor = False
        '
        'cbxApplicantRace5
        '
        Me.cbxApplicantRace5.AccessibleDescription = "Applicant Race 5 combobox"
        Me.cbxApplicantRace5.AccessibleName = "Applicant Race 5 combobox"
        Me.cbxApplicantRace5.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantRace5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantRace5.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantRace5.ItemHeight = 14
        Me.cbxApplicantRace5.Location = New System.Drawing.Point(184, 336)
        Me.cbxApplicantRace5.Name = "cbxApplicantRace5"
        Me.cbxApplicantRace5.Size = New System.Drawing.Size(380, 22)
        Me.cbxApplicantRace5.TabIndex = 55
        '
        'btnClearApplicantRace4
        '
        Me.btnClearApplicantRace4.AccessibleDescription = "Clear Applicant Race 4 button"
        Me.btnClearApplicantRace4.AccessibleName = "Clear Applicant Race 4 button"
        Me.btnClearApplicantRace4.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearApplicantRace4.BackColor = System.Drawing.Color.Silver
        Me.btnClearApplicantRace4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearApplicantRace4.ForeColor = System.Drawing.Color.Red
        Me.btnClearApplicantRace4.Location = New System.Drawing.Point(567, 312)
        Me.btnClearApplicantRace4.Name = "btnClearApplicantRace4"
        Me.btnClearApplicantRace4.Size = New System.Drawing.Size(16, 22)
        Me.btnClearApplicantRace4.TabIndex = 53
        Me.btnClearApplicantRace4.Text = "X"
        Me.btnClearApplicantRace4.UseVisualStyleBackColor = False
        '
        'cbxApplicantRace4
        '
        Me.cbxApplicantRace4.AccessibleDescription = "Applicant Race 4 combobox"
        Me.cbxApplicantRace4.AccessibleName = "Applicant Race 4 combobox"
        Me.cbxApplicantRace4.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantRace4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantRace4.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantRace4.ItemHeight = 14
        Me.cbxApplicantRace4.Location = New System.Drawing.Point(184, 312)
        Me.cbxApplicantRace4.Name = "cbxApplicantRace4"
        Me.cbxApplicantRace4.Size = New System.Drawing.Size(380, 22)
        Me.cbxApplicantRace4.TabIndex = 52
        '
        'btnClearApplicantSex
        '
        Me.btnClearApplicantSex.AccessibleDescription = "Clear Applicant Sex button"
        Me.btnClearApplicantSex.AccessibleName = "Clear Applicant Sex button"
        Me.btnClearApplicantSex.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearApplicantSex.BackColor = System.Drawing.Color.Silver
        Me.btnClearApplicantSex.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearApplicantSex.ForeColor = System.Drawing.Color.Red
        Me.btnClearApplicantSex.Location = New System.Drawing.Point(567, 480)
        Me.btnClearApplicantSex.Name = "btnClearApplicantSex"
        Me.btnClearApplicantSex.Size = New System.Drawing.Size(16, 22)
        Me.btnClearApplicantSex.TabIndex = 76
        Me.btnClearApplicantSex.Text = "X"
        Me.btnClearApplicantSex.UseVisualStyleBackColor = False
        '
        'cbxApplicantSexOperator
        '
        Me.cbxApplicantSexOperator.AccessibleDescription = "Applicant Sex Operator combobox"
        Me.cbxApplicantSexOperator.AccessibleName = "Applicant Sex Operator combobox"
        Me.cbxApplicantSexOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantSexOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantSexOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantSexOperator.ItemHeight = 14
        Me.cbxApplicantSexOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxApplicantSexOperator.Location = New System.Drawing.Point(128, 480)
        Me.cbxApplicantSexOperator.Name = "cbxApplicantSexOperator"
        Me.cbxApplicantSexOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxApplicantSexOperator.TabIndex = 74
        '
        'lblApplicantSex
        '
        Me.lblApplicantSex.AccessibleDescription = "Applicant Sex label"
        Me.lblApplicantSex.AccessibleName = "Applicant Sex label"
        Me.lblApplicantSex.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantSex.BackColor = System.Drawing.Color.Silver
        Me.lblApplicantSex.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantSex.Location = New System.Drawing.Point(16, 480)
        Me.lblApplicantSex.Name = "lblApplicantSex"
        Me.lblApplicantSex.Size = New System.Drawing.Size(112, 16)
        Me.lblApplicantSex.TabIndex = 73
        Me.lblApplicantSex.Text = "Applicant Sex:"
        Me.lblApplicantSex.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxApplicantSex
        '
        Me.cbxApplicantSex.AccessibleDescription = "Applicant Sex combobox"
        Me.cbxApplicantSex.AccessibleName = "Applicant Sex combobox"
        Me.cbxApplicantSex.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantSex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantSex.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantSex.ItemHeight = 14
        Me.cbxApplicantSex.Location = New System.Drawing.Point(184, 480)
        Me.cbxApplicantSex.Name = "cbxApplicantSex"
        Me.cbxApplicantSex.Size = New System.Drawing.Size(380, 22)
        Me.cbxApplicantSex.TabIndex = 75
        '
        'btnClearCoapplicantRace1
        '
        Me.btnClearCoapplicantRace1.AccessibleDescription = "Clear Coapplicant Race 1 button"
        Me.btnClearCoapplicantRace1.AccessibleName = "Clear Coapplicant Race 1 button"
        Me.btnClearCoapplicantRace1.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearCoapplicantRace1.BackColor = System.Drawing.Color.Silver
        Me.btnClearCoapplicantRace1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearCoapplicantRace1.ForeColor = System.Drawing.Color.Red
        Me.btnClearCoapplicantRace1.Location = New System.Drawing.Point(567, 360)
        Me.btnClearCoapplicantRace1.Name = "btnClearCoapplicantRace1"
        Me.btnClearCoapplicantRace1.Size = New System.Drawing.Size(16, 22)
        Me.btnClearCoapplicantRace1.TabIndex = 60
        Me.btnClearCoapplicantRace1.Text = "X"
        Me.btnClearCoapplicantRace1.UseVisualStyleBackColor = False
        '
        'cbxCoapplicantRace1
        '
        Me.cbxCoapplicantRace1.AccessibleDescription = "Coapplicant Race 1 combobox"
        Me.cbxCoapplicantRace1.AccessibleName = "Coapplicant Race 1 combobox"
        Me.cbxCoapplicantRace1.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCoapplicantRace1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCoapplicantRace1.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxCoapplicantRace1.ItemHeight = 14
        Me.cbxCoapplicantRace1.Location = New System.Drawing.Point(184, 360)
        Me.cbxCoapplicantRace1.Name = "cbxCoapplicantRace1"
        Me.cbxCoapplicantRace1.Size = New System.Drawing.Size(380, 22)
        Me.cbxCoapplicantRace1.TabIndex = 59
        '
        'btnClearHOEPA
        '
        Me.btnClearHOEPA.AccessibleDescription = "Clear HOEPA Status button"
        Me.btnClearHOEPA.AccessibleName = "Clear HOEPA Status button"
        Me.btnClearHOEPA.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearHOEPA.BackColor = System.Drawing.Color.Silver
        Me.btnClearHOEPA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearHOEPA.ForeColor = System.Drawing.Color.Red
        Me.btnClearHOEPA.Location = New System.Drawing.Point(567, 624)
        Me.btnClearHOEPA.Name = "btnClearHOEPA"
        Me.btnClearHOEPA.Size = New System.Drawing.Size(16, 22)
        Me.btnClearHOEPA.TabIndex = 100
        Me.btnClearHOEPA.Text = "X"
        Me.btnClearHOEPA.UseVisualStyleBackColor = False
        '
        'cbxHOEPAOperator
        '
        Me.cbxHOEPAOperator.AccessibleDescription = "HOEPA Status Operator combobox"
        Me.cbxHOEPAOperator.AccessibleName = "HOEPA Status Operator combobox"
        Me.cbxHOEPAOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxHOEPAOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxHOEPAOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxHOEPAOperator.ItemHeight = 14
        Me.cbxHOEPAOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxHOEPAOperator.Location = New System.Drawing.Point(128, 624)
        Me.cbxHOEPAOperator.Name = "cbxHOEPAOperator"
        Me.cbxHOEPAOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxHOEPAOperator.TabIndex = 98
        '
        'lblHOEPA
        '
        Me.lblHOEPA.AccessibleDescription = "HOEPA Status label"
        Me.lblHOEPA.AccessibleName = "HOEPA Status label"
        Me.lblHOEPA.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblHOEPA.BackColor = System.Drawing.Color.Silver
        Me.lblHOEPA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHOEPA.Location = New System.Drawing.Point(10, 624)
        Me.lblHOEPA.Name = "lblHOEPA"
        Me.lblHOEPA.Size = New System.Drawing.Size(118, 16)
        Me.lblHOEPA.TabIndex = 97
        Me.lblHOEPA.Text = "HOEPA Status:"
        Me.lblHOEPA.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxHOEPA
        '
        Me.cbxHOEPA.AccessibleDescription = "HOEPA Status combobox"
        Me.cbxHOEPA.AccessibleName = "HOEPA Status combobox"
        Me.cbxHOEPA.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxHOEPA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxHOEPA.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxHOEPA.ItemHeight = 14
        Me.cbxHOEPA.Location = New System.Drawing.Point(184, 624)
        Me.cbxHOEPA.Name = "cbxHOEPA"
        Me.cbxHOEPA.Size = New System.Drawing.Size(380, 22)
        Me.cbxHOEPA.TabIndex = 99
        '
        'btnClearRateSpread
        '
        Me.btnClearRateSpread.AccessibleDescription = "Clear Ratespread button"
        Me.btnClearRateSpread.AccessibleName = "Clear Ratespread button"
        Me.btnClearRateSpread.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearRateSpread.BackColor = System.Drawing.Color.Silver
        Me.btnClearRateSpread.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearRateSpread.ForeColor = System.Drawing.Color.Red
        Me.btnClearRateSpread.Location = New System.Drawing.Point(567, 600)
        Me.btnClearRateSpread.Name = "btnClearRateSpread"
        Me.btnClearRateSpread.Size = New System.Drawing.Size(16, 22)
        Me.btnClearRateSpread.TabIndex = 96
        Me.btnClearRateSpread.Text = "X"
        Me.btnClearRateSpread.UseVisualStyleBackColor = False
        '
        'cbxRateSpreadOperator
        '
        Me.cbxRateSpreadOperator.AccessibleDescription = "Ratespread Operator combobox"
        Me.cbxRateSpreadOperator.AccessibleName = "Ratespread Operator combobox"
        Me.cbxRateSpreadOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxRateSpreadOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxRateSpreadOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxRateSpreadOperator.ItemHeight = 14
        Me.cbxRateSpreadOperator.Items.AddRange(New Object() {">=", "=", "<=", "= NA"})
        Me.cbxRateSpreadOperator.Location = New System.Drawing.Point(128, 600)
        Me.cbxRateSpreadOperator.Name = "cbxRateSpreadOperator"
        Me.cbxRateSpreadOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxRateSpreadOperator.TabIndex = 94
        '
        'lblRateSpread
        '
        Me.lblRateSpread.AccessibleDescription = "Ratespread label"
        Me.lblRateSpread.AccessibleName = "Ratespread label"
        Me.lblRateSpread.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRateSpread.BackColor = System.Drawing.Color.Silver
        Me.lblRateSpread.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRateSpread.Location = New System.Drawing.Point(8, 600)
        Me.lblRateSpread.Name = "lblRateSpread"
        Me.lblRateSpread.Size = New System.Drawing.Size(120, 16)
        Me.lblRateSpread.TabIndex = 93
        Me.lblRateSpread.Text = "Rate Spread:"
        Me.lblRateSpread.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnClearDenialReason
        '
        Me.btnClearDenialReason.AccessibleDescription = "Clear Denial Reason button"
        Me.btnClearDenialReason.AccessibleName = "Clear Denial Reason button"
        Me.btnClearDenialReason.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearDenialReason.BackColor = System.Drawing.Color.Silver
        Me.btnClearDenialReason.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearDenialReason.ForeColor = System.Drawing.Color.Red
        Me.btnClearDenialReason.Location = New System.Drawing.Point(567, 576)
        Me.btnClearDenialReason.Name = "btnClearDenialReason"
        Me.btnClearDenialReason.Size = New System.Drawing.Size(16, 22)
        Me.btnClearDenialReason.TabIndex = 92
        Me.btnClearDenialReason.Text = "X"
        Me.btnClearDenialReason.UseVisualStyleBackColor = False
        '
        'cbxDenialReason
        '
        Me.cbxDenialReason.AccessibleDescription = "Denial Reason combobox"
        Me.cbxDenialReason.AccessibleName = "Denial Reason combobox"
        Me.cbxDenialReason.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxDenialReason.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxDenialReason.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxDenialReason.ItemHeight = 14
        Me.cbxDenialReason.Location = New System.Drawing.Point(184, 576)
        Me.cbxDenialReason.Name = "cbxDenialReason"
        Me.cbxDenialReason.Size = New System.Drawing.Size(380, 22)
        Me.cbxDenialReason.TabIndex = 91
        '
        'btnClearPurchaserType
        '
        Me.btnClearPurchaserType.AccessibleDescription = "Clear Purchaser Type button"
        Me.btnClearPurchaserType.AccessibleName = "Clear Purchaser Type button"
        Me.btnClearPurchaserType.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearPurchaserType.BackColor = System.Drawing.Color.Silver
        Me.btnClearPurchaserType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearPurchaserType.ForeColor = System.Drawing.Color.Red
        Me.btnClearPurchaserType.Location = New System.Drawing.Point(567, 552)
        Me.btnClearPurchaserType.Name = "btnClearPurchaserType"
        Me.btnClearPurchaserType.Size = New System.Drawing.Size(16, 22)
        Me.btnClearPurchaserType.TabIndex = 88
        Me.btnClearPurchaserType.Text = "X"
        Me.btnClearPurchaserType.UseVisualStyleBackColor = False
        '
        'cbxPurchaserTypeOperator
        '
        Me.cbxPurchaserTypeOperator.AccessibleDescription = "Purchaser Type Operator Combobox"
        Me.cbxPurchaserTypeOperator.AccessibleName = "Purchaser Type Operator Combobox"
        Me.cbxPurchaserTypeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxPurchaserTypeOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPurchaserTypeOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxPurchaserTypeOperator.ItemHeight = 14
        Me.cbxPurchaserTypeOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxPurchaserTypeOperator.Location = New System.Drawing.Point(128, 552)
        Me.cbxPurchaserTypeOperator.Name = "cbxPurchaserTypeOperator"
        Me.cbxPurchaserTypeOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxPurchaserTypeOperator.TabIndex = 86
        '
        'lblPurchaserType
        '
        Me.lblPurchaserType.AccessibleDescription = "Purchaser Type label"
        Me.lblPurchaserType.AccessibleName = "Purchaser Type label"
        Me.lblPurchaserType.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPurchaserType.BackColor = System.Drawing.Color.Silver
        Me.lblPurchaserType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPurchaserType.Location = New System.Drawing.Point(8, 552)
        Me.lblPurchaserType.Name = "lblPurchaserType"
        Me.lblPurchaserType.Size = New System.Drawing.Size(120, 16)
        Me.lblPurchaserType.TabIndex = 85
        Me.lblPurchaserType.Text = "Purchaser Type:"
        Me.lblPurchaserType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxPurchaserType
        '
        Me.cbxPurchaserType.AccessibleDescription = "Purchaser Type Combobox"
        Me.cbxPurchaserType.AccessibleName = "Purchaser Type Combobox"
        Me.cbxPurchaserType.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxPurchaserType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPurchaserType.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxPurchaserType.ItemHeight = 14
        Me.cbxPurchaserType.Location = New System.Drawing.Point(184, 552)
        Me.cbxPurchaserType.Name = "cbxPurchaserType"
        Me.cbxPurchaserType.Size = New System.Drawing.Size(380, 22)
        Me.cbxPurchaserType.TabIndex = 87
        '
        'btnClearApplicantIncome
        '
        Me.btnClearApplicantIncome.AccessibleDescription = "Clear Applicant Income button"
        Me.btnClearApplicantIncome.AccessibleName = "Clear Applicant Income button"
        Me.btnClearApplicantIncome.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearApplicantIncome.BackColor = System.Drawing.Color.Silver
        Me.btnClearApplicantIncome.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearApplicantIncome.ForeColor = System.Drawing.Color.Red
        Me.btnClearApplicantIncome.Location = New System.Drawing.Point(567, 528)
        Me.btnClearApplicantIncome.Name = "btnClearApplicantIncome"
        Me.btnClearApplicantIncome.Size = New System.Drawing.Size(16, 22)
        Me.btnClearApplicantIncome.TabIndex = 84
        Me.btnClearApplicantIncome.Text = "X"
        Me.btnClearApplicantIncome.UseVisualStyleBackColor = False
        '
        'cbxApplicantIncomeOperator
        '
        Me.cbxApplicantIncomeOperator.AccessibleDescription = "Applicant Income Operator combobox"
        Me.cbxApplicantIncomeOperator.AccessibleName = "Applicant Income Operator combobox"
        Me.cbxApplicantIncomeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicantIncomeOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicantIncomeOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicantIncomeOperator.ItemHeight = 14
        Me.cbxApplicantIncomeOperator.Items.AddRange(New Object() {">=", "=", "<=", "= NA"})
        Me.cbxApplicantIncomeOperator.Location = New System.Drawing.Point(128, 528)
        Me.cbxApplicantIncomeOperator.Name = "cbxApplicantIncomeOperator"
        Me.cbxApplicantIncomeOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxApplicantIncomeOperator.TabIndex = 82
        '
        'lblApplicantIncome
        '
        Me.lblApplicantIncome.AccessibleDescription = "Applicant Income label"
        Me.lblApplicantIncome.AccessibleName = "Applicant Income label"
        Me.lblApplicantIncome.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantIncome.BackColor = System.Drawing.Color.Silver
        Me.lblApplicantIncome.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantIncome.Location = New System.Drawing.Point(-3, 528)
        Me.lblApplicantIncome.Name = "lblApplicantIncome"
        Me.lblApplicantIncome.Size = New System.Drawing.Size(131, 16)
        Me.lblApplicantIncome.TabIndex = 81
        Me.lblApplicantIncome.Text = "Applicant Income (000s):"
        Me.lblApplicantIncome.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnClearCoapplicantSex
        '
        Me.btnClearCoapplicantSex.AccessibleDescription = "Clear Coapplicant Sex button"
        Me.btnClearCoapplicantSex.AccessibleName = "Clear Coapplicant Sex button"
        Me.btnClearCoapplicantSex.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearCoapplicantSex.BackColor = System.Drawing.Color.Silver
        Me.btnClearCoapplicantSex.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearCoapplicantSex.ForeColor = System.Drawing.Color.Red
        Me.btnClearCoapplicantSex.Location = New System.Drawing.Point(567, 504)
        Me.btnClearCoapplicantSex.Name = "btnClearCoapplicantSex"
        Me.btnClearCoapplicantSex.Size = New System.Drawing.Size(16, 22)
        Me.btnClearCoapplicantSex.TabIndex = 80
        Me.btnClearCoapplicantSex.Text = "X"
        Me.btnClearCoapplicantSex.UseVisualStyleBackColor = False
        '
        'cbxCoapplicantSexOperator
        '
        Me.cbxCoapplicantSexOperator.AccessibleDescription = "Coapplicant Sex Operator combobox"
        Me.cbxCoapplicantSexOperator.AccessibleName = "Coapplicant Sex Operator combobox"
        Me.cbxCoapplicantSexOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCoapplicantSexOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCoapplicantSexOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxCoapplicantSexOperator.ItemHeight = 14
        Me.cbxCoapplicantSexOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxCoapplicantSexOperator.Location = New System.Drawing.Point(128, 504)
        Me.cbxCoapplicantSexOperator.Name = "cbxCoapplicantSexOperator"
        Me.cbxCoapplicantSexOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxCoapplicantSexOperator.TabIndex = 78
        '
        'lblCoapplicantSex
        '
        Me.lblCoapplicantSex.AccessibleDescription = "Coapplicant Sex label"
        Me.lblCoapplicantSex.AccessibleName = "Coapplicant Sex label"
        Me.lblCoapplicantSex.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantSex.BackColor = System.Drawing.Color.Silver
        Me.lblCoapplicantSex.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantSex.Location = New System.Drawing.Point(18, 504)
        Me.lblCoapplicantSex.Name = "lblCoapplicantSex"
        Me.lblCoapplicantSex.Size = New System.Drawing.Size(110, 16)
        Me.lblCoapplicantSex.TabIndex = 77
        Me.lblCoapplicantSex.Text = "Co-applicant Sex:"
        Me.lblCoapplicantSex.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxCoapplicantSex
        '
        Me.cbxCoapplicantSex.AccessibleDescription = "Coapplicant Sex combobox"
        Me.cbxCoapplicantSex.AccessibleName = "Coapplicant Sex combobox"
        Me.cbxCoapplicantSex.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxCoapplicantSex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCoapplicantSex.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxCoapplicantSex.ItemHeight = 14
        Me.cbxCoapplicantSex.Location = New System.Drawing.Point(184, 504)
        Me.cbxCoapplicantSex.Name = "cbxCoapplicantSex"
        Me.cbxCoapplicantSex.Size = New System.Drawing.Size(380, 22)
        Me.cbxCoapplicantSex.TabIndex = 79
        '
        'btnClearEditStatus
        '
        Me.btnClearEditStatus.AccessibleDescription = "Clear Edit Status button"
        Me.btnClearEditStatus.AccessibleName = "Clear Edit Status button"
        Me.btnClearEditStatus.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearEditStatus.BackColor = System.Drawing.Color.Silver
        Me.btnClearEditStatus.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearEditStatus.ForeColor = System.Drawing.Color.Red
        Me.btnClearEditStatus.Location = New System.Drawing.Point(567, 672)
        Me.btnClearEditStatus.Name = "btnClearEditStatus"
        Me.btnClearEditStatus.Size = New System.Drawing.Size(16, 22)
        Me.btnClearEditStatus.TabIndex = 108
        Me.btnClearEditStatus.Text = "X"
        Me.btnClearEditStatus.UseVisualStyleBackColor = False
        '
        'cbxEditStatusOperator
        '
        Me.cbxEditStatusOperator.AccessibleDescription = "Edit Status Operator combobox"
        Me.cbxEditStatusOperator.AccessibleName = "Edit Status Operator combobox"
        Me.cbxEditStatusOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxEditStatusOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxEditStatusOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxEditStatusOperator.ItemHeight = 14
        Me.cbxEditStatusOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxEditStatusOperator.Location = New System.Drawing.Point(128, 672)
        Me.cbxEditStatusOperator.Name = "cbxEditStatusOperator"
        Me.cbxEditStatusOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxEditStatusOperator.TabIndex = 106
        '
        'lblEditStatus
        '
        Me.lblEditStatus.AccessibleDescription = "Edit Status label"
        Me.lblEditStatus.AccessibleName = "Edit Status label"
        Me.lblEditStatus.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblEditStatus.BackColor = System.Drawing.Color.Silver
        Me.lblEditStatus.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEditStatus.Location = New System.Drawing.Point(9, 672)
        Me.lblEditStatus.Name = "lblEditStatus"
        Me.lblEditStatus.Size = New System.Drawing.Size(119, 16)
        Me.lblEditStatus.TabIndex = 105
        Me.lblEditStatus.Text = "Edit Status:"
        Me.lblEditStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxEditStatus
        '
        Me.cbxEditStatus.AccessibleDescription = "Edit Status combobox"
        Me.cbxEditStatus.AccessibleName = "Edit Status combobox"
        Me.cbxEditStatus.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxEditStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxEditStatus.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxEditStatus.ItemHeight = 14
        Me.cbxEditStatus.Location = New System.Drawing.Point(184, 672)
        Me.cbxEditStatus.Name = "cbxEditStatus"
        Me.cbxEditStatus.Size = New System.Drawing.Size(380, 22)
        Me.cbxEditStatus.TabIndex = 107
        '
        'btnClearLien
        '
        Me.btnClearLien.AccessibleDescription = "Clear Lien Status button"
        Me.btnClearLien.AccessibleName = "Clear Lien Status button"
        Me.btnClearLien.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearLien.BackColor = System.Drawing.Color.Silver
        Me.btnClearLien.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearLien.ForeColor = System.Drawing.Color.Red
        Me.btnClearLien.Location = New System.Drawing.Point(567, 648)
        Me.btnClearLien.Name = "btnClearLien"
        Me.btnClearLien.Size = New System.Drawing.Size(16, 22)
        Me.btnClearLien.TabIndex = 104
        Me.btnClearLien.Text = "X"
        Me.btnClearLien.UseVisualStyleBackColor = False
        '
        'cbxLienOperator
        '
        Me.cbxLienOperator.AccessibleDescription = "Lien Status Operator combobox"
        Me.cbxLienOperator.AccessibleName = "Lien Status Operator combobox"
        Me.cbxLienOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxLienOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLienOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxLienOperator.ItemHeight = 14
        Me.cbxLienOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxLienOperator.Location = New System.Drawing.Point(128, 648)
        Me.cbxLienOperator.Name = "cbxLienOperator"
        Me.cbxLienOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxLienOperator.TabIndex = 102
        '
        'lblLien
        '
        Me.lblLien.AccessibleDescription = "Lien Status label"
        Me.lblLien.AccessibleName = "Lien Status label"
        Me.lblLien.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLien.BackColor = System.Drawing.Color.Silver
        Me.lblLien.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLien.Location = New System.Drawing.Point(8, 648)
        Me.lblLien.Name = "lblLien"
        Me.lblLien.Size = New System.Drawing.Size(120, 16)
        Me.lblLien.TabIndex = 101
        Me.lblLien.Text = "Lien Status:"
        Me.lblLien.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxLien
        '
        Me.cbxLien.AccessibleDescription = "Lien Status combobox"
        Me.cbxLien.AccessibleName = "Lien Status combobox"
        Me.cbxLien.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxLien.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLien.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxLien.ItemHeight = 14
        Me.cbxLien.Location = New System.Drawing.Point(184, 648)
        Me.cbxLien.Name = "cbxLien"
        Me.cbxLien.Size = New System.Drawing.Size(380, 22)
        Me.cbxLien.TabIndex = 103
        '
        'btnClearApplicationDatePre2004
        '
        Me.btnClearApplicationDatePre2004.AccessibleDescription = "Clear Application Date Indicator button"
        Me.btnClearApplicationDatePre2004.AccessibleName = "Clear Application Date Indicator button"
        Me.btnClearApplicationDatePre2004.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearApplicationDatePre2004.BackColor = System.Drawing.Color.Silver
        Me.btnClearApplicationDatePre2004.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearApplicationDatePre2004.ForeColor = System.Drawing.Color.Red
        Me.btnClearApplicationDatePre2004.Location = New System.Drawing.Point(567, 696)
        Me.btnClearApplicationDatePre2004.Name = "btnClearApplicationDatePre2004"
        Me.btnClearApplicationDatePre2004.Size = New System.Drawing.Size(16, 22)
        Me.btnClearApplicationDatePre2004.TabIndex = 112
        Me.btnClearApplicationDatePre2004.Text = "X"
        Me.btnClearApplicationDatePre2004.UseVisualStyleBackColor = False
        '
        'cbxApplicationDatePre2004Operator
        '
        Me.cbxApplicationDatePre2004Operator.AccessibleDescription = "Application Date Indicator Operator combobox"
        Me.cbxApplicationDatePre2004Operator.AccessibleName = "Application Date Indicator Operator combobox"
        Me.cbxApplicationDatePre2004Operator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicationDatePre2004Operator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicationDatePre2004Operator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicationDatePre2004Operator.ItemHeight = 14
        Me.cbxApplicationDatePre2004Operator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxApplicationDatePre2004Operator.Location = New System.Drawing.Point(128, 696)
        Me.cbxApplicationDatePre2004Operator.Name = "cbxApplicationDatePre2004Operator"
        Me.cbxApplicationDatePre2004Operator.Size = New System.Drawing.Size(56, 22)
        Me.cbxApplicationDatePre2004Operator.TabIndex = 110
        '
        'lblApplicationDatePre2004
        '
        Me.lblApplicationDatePre2004.AccessibleDescription = "Application Date Indicator label"
        Me.lblApplicationDatePre2004.AccessibleName = "Application Date Indicator label"
        Me.lblApplicationDatePre2004.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicationDatePre2004.BackColor = System.Drawing.Color.Silver
        Me.lblApplicationDatePre2004.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicationDatePre2004.Location = New System.Drawing.Point(-4, 696)
        Me.lblApplicationDatePre2004.Name = "lblApplicationDatePre2004"
        Me.lblApplicationDatePre2004.Size = New System.Drawing.Size(132, 16)
        Me.lblApplicationDatePre2004.TabIndex = 109
        Me.lblApplicationDatePre2004.Text = "App. Date Indicator:"
        Me.lblApplicationDatePre2004.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxApplicationDatePre2004
        '
        Me.cbxApplicationDatePre2004.AccessibleDescription = "Application Date Indicator combobox"
        Me.cbxApplicationDatePre2004.AccessibleName = "Application Date Indicator combobox"
        Me.cbxApplicationDatePre2004.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxApplicationDatePre2004.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxApplicationDatePre2004.DropDownWidth = 360
        Me.cbxApplicationDatePre2004.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxApplicationDatePre2004.ItemHeight = 14
        Me.cbxApplicationDatePre2004.Location = New System.Drawing.Point(184, 696)
        Me.cbxApplicationDatePre2004.Name = "cbxApplicationDatePre2004"
        Me.cbxApplicationDatePre2004.Size = New System.Drawing.Size(380, 22)
        Me.cbxApplicationDatePre2004.TabIndex = 111
        '
        'txtLoanAmount
        '
        Me.txtLoanAmount.AccessibleDescription = "Loan Amount textbox"
        Me.txtLoanAmount.AccessibleName = "Loan Amount textbox"
        Me.txtLoanAmount.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtLoanAmount.BackGroundColor = System.Drawing.SystemColors.Window
        Me.txtLoanAmount.CurrencyDecimalDigits = 0
        Me.txtLoanAmount.CurrencyGroupSeparator = ""
        Me.txtLoanAmount.CurrencySymbol = ""
        Me.txtLoanAmount.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLoanAmount.DecimalValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtLoanAmount.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLoanAmount.Location = New System.Drawing.Point(184, 96)
        Me.txtLoanAmount.MaxValue = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.txtLoanAmount.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtLoanAmount.Name = "txtLoanAmount"
        Me.txtLoanAmount.NullString = "0"
        Me.txtLoanAmount.Size = New System.Drawing.Size(380, 20)
        Me.txtLoanAmount.TabIndex = 18
        Me.txtLoanAmount.Text = "0"
        '
        'txtApplicantIncome
        '
        Me.txtApplicantIncome.AccessibleDescription = "Applicant Income textbox"
        Me.txtApplicantIncome.AccessibleName = "Applicant Income textbox"
        Me.txtApplicantIncome.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtApplicantIncome.BackGroundColor = System.Drawing.SystemColors.Window
        Me.txtApplicantIncome.CurrencyDecimalDigits = 0
        Me.txtApplicantIncome.CurrencyGroupSeparator = ""
        Me.txtApplicantIncome.CurrencySymbol = ""
        Me.txtApplicantIncome.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtApplicantIncome.DecimalValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtApplicantIncome.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtApplicantIncome.Location = New System.Drawing.Point(184, 528)
        Me.txtApplicantIncome.MaxValue = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.txtApplicantIncome.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtApplicantIncome.Name = "txtApplicantIncome"
        Me.txtApplicantIncome.NullString = "0"
        Me.txtApplicantIncome.Size = New System.Drawing.Size(380, 20)
        Me.txtApplicantIncome.TabIndex = 83
        Me.txtApplicantIncome.Text = "0"
        '
        'txtTract
        '
        Me.txtTract.AccessibleDescription = "Tract textbox"
        Me.txtTract.AccessibleName = "Tract textbox"
        Me.txtTract.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtTract.BackGroundColor = System.Drawing.SystemColors.Window
        Me.txtTract.CurrencyGroupSeparator = ""
        Me.txtTract.CurrencySymbol = ""
        Me.txtTract.DecimalValue = New Decimal(New Integer() {0, 0, 0, 131072})
        Me.txtTract.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTract.Location = New System.Drawing.Point(184, 168)
        Me.txtTract.MaxValue = New Decimal(New Integer() {999999, 0, 0, 131072})
        Me.txtTract.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtTract.Name = "txtTract"
        Me.txtTract.NullString = "0"
        Me.txtTract.Size = New System.Drawing.Size(380, 20)
        Me.txtTract.TabIndex = 30
        Me.txtTract.Text = "0.00"
        '
        'txtRateSpread
        '
        Me.txtRateSpread.AccessibleDescription = "Ratespread textbox"
        Me.txtRateSpread.AccessibleName = "Ratespread textbox"
        Me.txtRateSpread.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.txtRateSpread.BackGroundColor = System.Drawing.SystemColors.Window
        Me.txtRateSpread.CurrencyGroupSeparator = ""
        Me.txtRateSpread.CurrencySymbol = ""
        Me.txtRateSpread.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRateSpread.DecimalValue = New Decimal(New Integer() {0, 0, 0, 131072})
        Me.txtRateSpread.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRateSpread.Location = New System.Drawing.Point(184, 600)
        Me.txtRateSpread.MaxValue = New Decimal(New Integer() {9999, 0, 0, 131072})
        Me.txtRateSpread.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtRateSpread.Name = "txtRateSpread"
        Me.txtRateSpread.NullString = "0"
        Me.txtRateSpread.Size = New System.Drawing.Size(380, 20)
        Me.txtRateSpread.TabIndex = 95
        Me.txtRateSpread.Text = "0.00"
        '
        'lblCoapplicant
        '
        Me.lblCoapplicant.AccessibleDescription = "Coapplicant Race label"
        Me.lblCoapplicant.AccessibleName = "Coapplicant Race label"
        Me.lblCoapplicant.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicant.BackColor = System.Drawing.Color.Silver
        Me.lblCoapplicant.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicant.Location = New System.Drawing.Point(41, 376)
        Me.lblCoapplicant.Name = "lblCoapplicant"
        Me.lblCoapplicant.Size = New System.Drawing.Size(79, 80)
        Me.lblCoapplicant.TabIndex = 57
        Me.lblCoapplicant.Text = "Co-applicant Race:  (Select up to 5 criteria in any order)"
        Me.lblCoapplicant.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDenialReason
        '
        Me.lblDenialReason.AccessibleDescription = "Denial Reason label"
        Me.lblDenialReason.AccessibleName = "Denial Reason label"
        Me.lblDenialReason.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblDenialReason.BackColor = System.Drawing.Color.Silver
        Me.lblDenialReason.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDenialReason.Location = New System.Drawing.Point(22, 576)
        Me.lblDenialReason.Name = "lblDenialReason"
        Me.lblDenialReason.Size = New System.Drawing.Size(106, 16)
        Me.lblDenialReason.TabIndex = 89
        Me.lblDenialReason.Text = "Denial Reason:"
        Me.lblDenialReason.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxDenialReasonOperator
        '
        Me.cbxDenialReasonOperator.AccessibleDescription = "Denial Reason Operator combobox"
        Me.cbxDenialReasonOperator.AccessibleName = "Denial Reason Operator combobox"
        Me.cbxDenialReasonOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.cbxDenialReasonOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxDenialReasonOperator.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbxDenialReasonOperator.ItemHeight = 14
        Me.cbxDenialReasonOperator.Items.AddRange(New Object() {">=", "=", "<="})
        Me.cbxDenialReasonOperator.Location = New System.Drawing.Point(128, 576)
        Me.cbxDenialReasonOperator.Name = "cbxDenialReasonOperator"
        Me.cbxDenialReasonOperator.Size = New System.Drawing.Size(56, 22)
        Me.cbxDenialReasonOperator.TabIndex = 90
        '
        'lblCoapplicantRace1
        '
        Me.lblCoapplicantRace1.AccessibleDescription = "Coapplicant Race 1 label"
        Me.lblCoapplicantRace1.AccessibleName = "Coapplicant Race 1 label"
        Me.lblCoapplicantRace1.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace1.Location = New System.Drawing.Point(160, 357)
        Me.lblCoapplicantRace1.Name = "lblCoapplicantRace1"
        Me.lblCoapplicantRace1.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace1.TabIndex = 58
        Me.lblCoapplicantRace1.Text = "1."
        Me.lblCoapplicantRace1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace1
        '
        Me.lblApplicantRace1.AccessibleDescription = "Applicant Race 1 label"
        Me.lblApplicantRace1.AccessibleName = "Applicant Race 1 label"
        Me.lblApplicantRace1.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace1.Location = New System.Drawing.Point(159, 239)
        Me.lblApplicantRace1.Name = "lblApplicantRace1"
        Me.lblApplicantRace1.Size = New System.Drawing.Size(14, 24)
        Me.lblApplicantRace1.TabIndex = 42
        Me.lblApplicantRace1.Text = "1."
        Me.lblApplicantRace1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoapplicantRace5
        '
        Me.lblCoapplicantRace5.AccessibleDescription = "Coapplicant Race 5 label"
        Me.lblCoapplicantRace5.AccessibleName = "Coapplicant Race 5 label"
        Me.lblCoapplicantRace5.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace5.Location = New System.Drawing.Point(160, 453)
        Me.lblCoapplicantRace5.Name = "lblCoapplicantRace5"
        Me.lblCoapplicantRace5.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace5.TabIndex = 70
        Me.lblCoapplicantRace5.Text = "5."
        Me.lblCoapplicantRace5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoapplicantRace4
        '
        Me.lblCoapplicantRace4.AccessibleDescription = "Coapplicant Race 4 label"
        Me.lblCoapplicantRace4.AccessibleName = "Coapplicant Race 4 label"
        Me.lblCoapplicantRace4.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace4.Location = New System.Drawing.Point(160, 428)
        Me.lblCoapplicantRace4.Name = "lblCoapplicantRace4"
        Me.lblCoapplicantRace4.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace4.TabIndex = 67
        Me.lblCoapplicantRace4.Text = "4."
        Me.lblCoapplicantRace4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoapplicantRace3
        '
        Me.lblCoapplicantRace3.AccessibleDescription = "Coapplicant Race 3 label"
        Me.lblCoapplicantRace3.AccessibleName = "Coapplicant Race 3 label"
        Me.lblCoapplicantRace3.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace3.Location = New System.Drawing.Point(160, 405)
        Me.lblCoapplicantRace3.Name = "lblCoapplicantRace3"
        Me.lblCoapplicantRace3.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace3.TabIndex = 64
        Me.lblCoapplicantRace3.Text = "3."
        Me.lblCoapplicantRace3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoapplicantRace2
        '
        Me.lblCoapplicantRace2.AccessibleDescription = "Coapplicant Race 2 label"
        Me.lblCoapplicantRace2.AccessibleName = "Coapplicant Race 2 label"
        Me.lblCoapplicantRace2.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace2.Location = New System.Drawing.Point(160, 381)
        Me.lblCoapplicantRace2.Name = "lblCoapplicantRace2"
        Me.lblCoapplicantRace2.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace2.TabIndex = 61
        Me.lblCoapplicantRace2.Text = "2."
        Me.lblCoapplicantRace2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace5
        '
        Me.lblApplicantRace5.AccessibleDescription = "Applicant Race 5 label"
        Me.lblApplicantRace5.AccessibleName = "Applicant Race 5 label"
        Me.lblApplicantRace5.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace5.Location = New System.Drawing.Point(159, 334)
        Me.lblApplicantRace5.Name = "lblApplicantRace5"
        Me.lblApplicantRace5.Size = New System.Drawing.Size(14, 24)
        Me.lblApplicantRace5.TabIndex = 54
        Me.lblApplicantRace5.Text = "5."
        Me.lblApplicantRace5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace4
        '
        Me.lblApplicantRace4.AccessibleDescription = "Applicant Race 4 label"
        Me.lblApplicantRace4.AccessibleName = "Applicant Race 4 label"
        Me.lblApplicantRace4.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace4.Location = New System.Drawing.Point(159, 309)
        Me.lblApplicantRace4.Name = "lblApplicantRace4"
        Me.lblApplicantRace4.Size = New System.Drawing.Size(14, 24)
        Me.lblApplicantRace4.TabIndex = 51
        Me.lblApplicantRace4.Text = "4."
        Me.lblApplicantRace4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace3
        '
        Me.lblApplicantRace3.AccessibleDescription = "Applicant Race 3 label"
        Me.lblApplicantRace3.AccessibleName = "Applicant Race 3 label"
        Me.lblApplicantRace3.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace3.Location = New System.Drawing.Point(159, 287)
        Me.lblApplicantRace3.Name = "lblApplicantRace3"
        Me.lblApplicantRace3.Size = New System.Drawing.Size(14, 24)
        Me.lblApplicantRace3.TabIndex = 48
        Me.lblApplicantRace3.Text = "3."
        Me.lblApplicantRace3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace2
        '
        Me.lblApplicantRace2.AccessibleDescription = "Applicant Race 2 label"
        Me.lblApplicantRace2.AccessibleName = "Applicant Race 2 label"
        Me.lblApplicantRace2.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace2.Location = New System.Drawing.Point(159, 264)
        Me.lblApplicantRace2.Name = "lblApplicantRace2"
        Me.lblApplicantRace2.Size = New System.Drawing.Size(14, 23)
        Me.lblApplicantRace2.TabIndex = 45
        Me.lblApplicantRace2.Text = "2."
        Me.lblApplicantRace2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnBuildTractList
        '
        Me.btnBuildTractList.Location = New System.Drawing.Point(540, 168)
        Me.btnBuildTractList.Name = "btnBuildTractList"
        Me.btnBuildTractList.Size = New System.Drawing.Size(22, 20)
        Me.btnBuildTractList.TabIndex = 30
        Me.btnBuildTractList.Text = "..."
        '
        'txtTractList
        '
        Me.txtTractList.ForeColor = System.Drawing.SystemColors.Window
        Me.txtTractList.Location = New System.Drawing.Point(184, 168)
        Me.txtTractList.Name = "txtTractList"
        Me.txtTractList.ReadOnly = True
        Me.txtTractList.Size = New System.Drawing.Size(355, 20)
        Me.txtTractList.TabIndex = 31
        '
        'ucAdvancedSearch
        '
        Me.AccessibleDescription = "Advanced Search controls"
        Me.AccessibleName = "Advanced Search controls"
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.txtTractList)
        Me.Controls.Add(Me.btnBuildTractList)
        Me.Controls.Add(Me.lblCoapplicantRace1)
        Me.Controls.Add(Me.lblApplicantRace1)
        Me.Controls.Add(Me.lblCoapplicantRace5)
        Me.Controls.Add(Me.lblCoapplicantRace4)
        Me.Controls.Add(Me.lblCoapplicantRace3)
        Me.Controls.Add(Me.lblCoapplicantRace2)
        Me.Controls.Add(Me.lblApplicantRace5)
        Me.Controls.Add(Me.lblApplicantRace4)
        Me.Controls.Add(Me.lblApplicantRace3)
        Me.Controls.Add(Me.lblApplicantRace2)
        Me.Controls.Add(Me.cbxDenialReasonOperator)
        Me.Controls.Add(Me.lblDenialReason)
        Me.Controls.Add(Me.lblCoapplicant)
        Me.Controls.Add(Me.txtRateSpread)
        Me.Controls.Add(Me.txtTract)
        Me.Controls.Add(Me.txtApplicantIncome)
        Me.Controls.Add(Me.txtLoanAmount)
        Me.Controls.Add(Me.btnClearEditStatus)
        Me.Controls.Add(Me.cbxEditStatusOperator)
        Me.Controls.Add(Me.lblEditStatus)
        Me.Controls.Add(Me.cbxEditStatus)
        Me.Controls.Add(Me.btnClearLien)
        Me.Controls.Add(Me.cbxLienOperator)
        Me.Controls.Add(Me.lblLien)
        Me.Controls.Add(Me.cbxLien)
        Me.Controls.Add(Me.btnClearApplicationDatePre2004)
        Me.Controls.Add(Me.cbxApplicationDatePre2004Operator)
        Me.Controls.Add(Me.lblApplicationDatePre2004)
        Me.Controls.Add(Me.cbxApplicationDatePre2004)
        Me.Controls.Add(Me.btnClearHOEPA)
        Me.Controls.Add(Me.cbxHOEPAOperator)
        Me.Controls.Add(Me.lblHOEPA)
        Me.Controls.Add(Me.cbxHOEPA)
        Me.Controls.Add(Me.btnClearRateSpread)
        Me.Controls.Add(Me.cbxRateSpreadOperator)
        Me.Controls.Add(Me.lblRateSpread)
        Me.Controls.Add(Me.btnClearDenialReason)
        Me.Controls.Add(Me.cbxDenialReason)
        Me.Controls.Add(Me.btnClearPurchaserType)
        Me.Controls.Add(Me.cbxPurchaserTypeOperator)
        Me.Controls.Add(Me.lblPurchaserType)
        Me.Controls.Add(Me.cbxPurchaserType)
        Me.Controls.Add(Me.btnClearApplicantIncome)
        Me.Controls.Add(Me.cbxApplicantIncomeOperator)
        Me.Controls.Add(Me.lblApplicantIncome)
        Me.Controls.Add(Me.btnClearCoapplicantSex)
        Me.Controls.Add(Me.cbxCoapplicantSexOperator)
        Me.Controls.Add(Me.lblCoapplicantSex)
        Me.Controls.Add(Me.cbxCoapplicantSex)
        Me.Controls.Add(Me.btnClearCoapplicantRace5)
        Me.Controls.Add(Me.cbxCoapplicantRace5)
        Me.Controls.Add(Me.btnClearCoapplicantRace4)
        Me.Controls.Add(Me.cbxCoapplicantRace4)
        Me.Controls.Add(Me.btnClearCoapplicantRace3)
        Me.Controls.Add(Me.cbxCoapplicantRace3)
        Me.Controls.Add(Me.btnClearCoapplicantRace2)
        Me.Controls.Add(Me.cbxCoapplicantRace2)
        Me.Controls.Add(Me.btnClearApplicantRace5)
        Me.Controls.Add(Me.cbxApplicantRace5)
        Me.Controls.Add(Me.btnClearApplicantRace4)
        Me.Controls.Add(Me.cbxApplicantRace4)
        Me.Controls.Add(Me.btnClearApplicantSex)
        Me.Controls.Add(Me.cbxApplicantSexOperator)
        Me.Controls.Add(Me.lblApplicantSex)
        Me.Controls.Add(Me.cbxApplicantSex)
        Me.Controls.Add(Me.btnClearCoapplicantRace1)
        Me.Controls.Add(Me.cbxCoapplicantRace1)
        Me.Controls.Add(Me.btnClearApplicantRace3)
        Me.Controls.Add(Me.cbxApplicantRace3)
        Me.Controls.Add(Me.btnClearApplicantRace2)
        Me.Controls.Add(Me.cbxApplicantRace2)
        Me.Controls.Add(Me.btnClearApplicantRace1)
        Me.Controls.Add(Me.lblApplicantRace)
        Me.Controls.Add(Me.cbxApplicantRace1)
        Me.Controls.Add(Me.btnClearCoapplicantEthnicity)
        Me.Controls.Add(Me.cbxCoapplicantEthnicityOperator)
        Me.Controls.Add(Me.lblCoapplicantEthnicity)
        Me.Controls.Add(Me.cbxCoapplicantEthnicity)
        Me.Controls.Add(Me.btnClearApplicantEthnicity)
        Me.Controls.Add(Me.cbxApplicantEthnicityOperator)
        Me.Controls.Add(Me.lblApplicantEthnicity)
        Me.Controls.Add(Me.cbxApplicantEthnicity)
        Me.Controls.Add(Me.btnClearTract)
        Me.Controls.Add(Me.cbxTractOperator)
        Me.Controls.Add(Me.lblTract)
        Me.Controls.Add(Me.btnClearPreapprovals)
        Me.Controls.Add(Me.cbxPreapprovalsOperator)
        Me.Controls.Add(Me.lblPreapprovals)
        Me.Controls.Add(Me.cbxPreapprovals)
        Me.Controls.Add(Me.btnClearActionType)
        Me.Controls.Add(Me.cbxActionTypeOperator)
        Me.Controls.Add(Me.lblActionType)
        Me.Controls.Add(Me.cbxActionType)
        Me.Controls.Add(Me.btnClearLoanAmount)
        Me.Controls.Add(Me.cbxLoanAmountOperator)
        Me.Controls.Add(Me.lblLoanAmount)
        Me.Controls.Add(Me.cbxOccupancy)
        Me.Controls.Add(Me.cbxPropertyType)
        Me.Controls.Add(Me.cbxLoanPurpose)
        Me.Controls.Add(Me.btnClearPropertyType)
        Me.Controls.Add(Me.cbxPropertyTypeOperator)
        Me.Controls.Add(Me.lblPropertyType)
        Me.Controls.Add(Me.btnClearOccupancy)
        Me.Controls.Add(Me.cbxOccupancyOperator)
        Me.Controls.Add(Me.lblOccupancy)
        Me.Controls.Add(Me.btnClearLoanPurpose)
        Me.Controls.Add(Me.cbxLoanPurposeOperator)
        Me.Controls.Add(Me.lblLoanPurpose)
        Me.Controls.Add(Me.btnClearLoanType)
        Me.Controls.Add(Me.cbxLoanTypeOperator)
        Me.Controls.Add(Me.lblLoanType)
        Me.Controls.Add(Me.cbxLoanType)
        Me.Name = "ucAdvancedSearch"
        Me.Size = New System.Drawing.Size(586, 720)
        CType(Me.txtLoanAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApplicantIncome, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTract, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRateSpread, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
