<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSnapShotAdvancedCriteria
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
        Me.label15 = New System.Windows.Forms.Label()
        Me.label12 = New System.Windows.Forms.Label()
        Me.label14 = New System.Windows.Forms.Label()
        Me.label13 = New System.Windows.Forms.Label()
        Me.label11 = New System.Windows.Forms.Label()
        Me.label20 = New System.Windows.Forms.Label()
        Me.label19 = New System.Windows.Forms.Label()
        Me.label18 = New System.Windows.Forms.Label()
        Me.label16 = New System.Windows.Forms.Label()
        Me.label17 = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace1Label = New System.Windows.Forms.Label()
        Me.lblApplicantRace1Label = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace5Label = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace4Label = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace3Label = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace2Label = New System.Windows.Forms.Label()
        Me.lblApplicantRace5Label = New System.Windows.Forms.Label()
        Me.lblApplicantRace4Label = New System.Windows.Forms.Label()
        Me.lblApplicantRace3Label = New System.Windows.Forms.Label()
        Me.lblApplicantRace2Label = New System.Windows.Forms.Label()
        Me.label22 = New System.Windows.Forms.Label()
        Me.label21 = New System.Windows.Forms.Label()
        Me.label27 = New System.Windows.Forms.Label()
        Me.label31 = New System.Windows.Forms.Label()
        Me.label30 = New System.Windows.Forms.Label()
        Me.label29 = New System.Windows.Forms.Label()
        Me.label28 = New System.Windows.Forms.Label()
        Me.label26 = New System.Windows.Forms.Label()
        Me.label25 = New System.Windows.Forms.Label()
        Me.label24 = New System.Windows.Forms.Label()
        Me.label23 = New System.Windows.Forms.Label()
        Me.label32 = New System.Windows.Forms.Label()
        Me.lblLoanTypeOperator = New System.Windows.Forms.Label()
        Me.lblLoanType = New System.Windows.Forms.Label()
        Me.lblPropertyType = New System.Windows.Forms.Label()
        Me.lblPropertyTypeOperator = New System.Windows.Forms.Label()
        Me.lblLoanPurpose = New System.Windows.Forms.Label()
        Me.lblLoanPurposeOperator = New System.Windows.Forms.Label()
        Me.lblOccupancy = New System.Windows.Forms.Label()
        Me.lblOccupancyOperator = New System.Windows.Forms.Label()
        Me.lblTract = New System.Windows.Forms.Label()
        Me.lblTractOperator = New System.Windows.Forms.Label()
        Me.lblActionType = New System.Windows.Forms.Label()
        Me.lblActionTypeOperator = New System.Windows.Forms.Label()
        Me.lblPreapprovals = New System.Windows.Forms.Label()
        Me.lblPreapprovalsOperator = New System.Windows.Forms.Label()
        Me.lblLoanAmount = New System.Windows.Forms.Label()
        Me.lblLoanAmountOperator = New System.Windows.Forms.Label()
        Me.lblCoapplicantEthnicity = New System.Windows.Forms.Label()
        Me.lblCoapplicantEthnicityOperator = New System.Windows.Forms.Label()
        Me.lblApplicantEthnicity = New System.Windows.Forms.Label()
        Me.lblApplicantEthnicityOperator = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace5 = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace4 = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace3 = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace2 = New System.Windows.Forms.Label()
        Me.lblCoapplicantRace1 = New System.Windows.Forms.Label()
        Me.lblApplicantRace5 = New System.Windows.Forms.Label()
        Me.lblApplicantRace4 = New System.Windows.Forms.Label()
        Me.lblApplicantRace3 = New System.Windows.Forms.Label()
        Me.lblApplicantRace2 = New System.Windows.Forms.Label()
        Me.lblApplicantRace1 = New System.Windows.Forms.Label()
        Me.lblApplicationDatePre2004 = New System.Windows.Forms.Label()
        Me.lblApplicationDatePre2004Operator = New System.Windows.Forms.Label()
        Me.lblEditStatus = New System.Windows.Forms.Label()
        Me.lblEditStatusOperator = New System.Windows.Forms.Label()
        Me.lblLien = New System.Windows.Forms.Label()
        Me.lblLienOperator = New System.Windows.Forms.Label()
        Me.lblHOEPA = New System.Windows.Forms.Label()
        Me.lblHOEPAOperator = New System.Windows.Forms.Label()
        Me.lblRateSpread = New System.Windows.Forms.Label()
        Me.lblRateSpreadOperator = New System.Windows.Forms.Label()
        Me.lblDenialReason = New System.Windows.Forms.Label()
        Me.lblDenialReasonOperator = New System.Windows.Forms.Label()
        Me.lblPurchaserType = New System.Windows.Forms.Label()
        Me.lblPurchaserTypeOperator = New System.Windows.Forms.Label()
        Me.lblApplicantIncome = New System.Windows.Forms.Label()
        Me.lblApplicantIncomeOperator = New System.Windows.Forms.Label()
        Me.lblCoapplicantSex = New System.Windows.Forms.Label()
        Me.lblCoapplicantSexOperator = New System.Windows.Forms.Label()
        Me.lblApplicantSex = New System.Windows.Forms.Label()
        Me.lblApplicantSexOperator = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'label15
        '
        Me.label15.AccessibleDescription = "Loan Amount label"
        Me.label15.AccessibleName = "Loan Amount label"
        Me.label15.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label15.BackColor = System.Drawing.Color.Silver
        Me.label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label15.Location = New System.Drawing.Point(49, 93)
        Me.label15.Name = "label15"
        Me.label15.Size = New System.Drawing.Size(80, 16)
        Me.label15.TabIndex = 12
        Me.label15.Text = "Loan Amount:"
        Me.label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label12
        '
        Me.label12.AccessibleDescription = "Property Type label"
        Me.label12.AccessibleName = "Property Type label"
        Me.label12.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label12.BackColor = System.Drawing.Color.Silver
        Me.label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label12.Location = New System.Drawing.Point(49, 22)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(80, 16)
        Me.label12.TabIndex = 3
        Me.label12.Text = "Property Type:"
        Me.label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label14
        '
        Me.label14.AccessibleDescription = "Occupancy label"
        Me.label14.AccessibleName = "Occupancy label"
        Me.label14.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label14.BackColor = System.Drawing.Color.Silver
        Me.label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label14.Location = New System.Drawing.Point(49, 69)
        Me.label14.Name = "label14"
        Me.label14.Size = New System.Drawing.Size(80, 16)
        Me.label14.TabIndex = 9
        Me.label14.Text = "Occupancy:"
        Me.label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label13
        '
        Me.label13.AccessibleDescription = "Loan Purpose label"
        Me.label13.AccessibleName = "Loan Purpose label"
        Me.label13.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label13.BackColor = System.Drawing.Color.Silver
        Me.label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label13.Location = New System.Drawing.Point(49, 47)
        Me.label13.Name = "label13"
        Me.label13.Size = New System.Drawing.Size(80, 16)
        Me.label13.TabIndex = 6
        Me.label13.Text = "Loan Purpose:"
        Me.label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label11
        '
        Me.label11.AccessibleDescription = "Loan Type label"
        Me.label11.AccessibleName = "Loan Type label"
        Me.label11.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label11.BackColor = System.Drawing.Color.Silver
        Me.label11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label11.Location = New System.Drawing.Point(65, 3)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(64, 16)
        Me.label11.TabIndex = 0
        Me.label11.Text = "Loan Type:"
        Me.label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label20
        '
        Me.label20.AccessibleDescription = "Coapplicant Ethnicity label"
        Me.label20.AccessibleName = "Coapplicant Ethnicity label"
        Me.label20.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label20.BackColor = System.Drawing.Color.Silver
        Me.label20.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label20.Location = New System.Drawing.Point(14, 199)
        Me.label20.Name = "label20"
        Me.label20.Size = New System.Drawing.Size(117, 16)
        Me.label20.TabIndex = 27
        Me.label20.Text = "Co-applicant Ethnicity:"
        Me.label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label19
        '
        Me.label19.AccessibleDescription = "Applicant Ethnicity label"
        Me.label19.AccessibleName = "Applicant Ethnicity label"
        Me.label19.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label19.BackColor = System.Drawing.Color.Silver
        Me.label19.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label19.Location = New System.Drawing.Point(19, 179)
        Me.label19.Name = "label19"
        Me.label19.Size = New System.Drawing.Size(112, 16)
        Me.label19.TabIndex = 24
        Me.label19.Text = "Applicant Ethnicity:"
        Me.label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label18
        '
        Me.label18.AccessibleDescription = "Tract label"
        Me.label18.AccessibleName = "Tract label"
        Me.label18.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label18.BackColor = System.Drawing.Color.Silver
        Me.label18.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label18.Location = New System.Drawing.Point(47, 156)
        Me.label18.Name = "label18"
        Me.label18.Size = New System.Drawing.Size(80, 16)
        Me.label18.TabIndex = 21
        Me.label18.Text = "Tract:"
        Me.label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label16
        '
        Me.label16.AccessibleDescription = "Preapproval label"
        Me.label16.AccessibleName = "Preapproval label"
        Me.label16.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label16.BackColor = System.Drawing.Color.Silver
        Me.label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label16.Location = New System.Drawing.Point(49, 114)
        Me.label16.Name = "label16"
        Me.label16.Size = New System.Drawing.Size(80, 16)
        Me.label16.TabIndex = 15
        Me.label16.Text = "Preapproval:"
        Me.label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label17
        '
        Me.label17.AccessibleDescription = "Action Type label"
        Me.label17.AccessibleName = "Action Type label"
        Me.label17.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label17.BackColor = System.Drawing.Color.Silver
        Me.label17.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label17.Location = New System.Drawing.Point(49, 133)
        Me.label17.Name = "label17"
        Me.label17.Size = New System.Drawing.Size(80, 16)
        Me.label17.TabIndex = 18
        Me.label17.Text = "Action Type:"
        Me.label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCoapplicantRace1Label
        '
        Me.lblCoapplicantRace1Label.AccessibleDescription = "Coapplicant Race 1 label"
        Me.lblCoapplicantRace1Label.AccessibleName = "Coapplicant Race 1 label"
        Me.lblCoapplicantRace1Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace1Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace1Label.Location = New System.Drawing.Point(158, 327)
        Me.lblCoapplicantRace1Label.Name = "lblCoapplicantRace1Label"
        Me.lblCoapplicantRace1Label.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace1Label.TabIndex = 42
        Me.lblCoapplicantRace1Label.Text = "1."
        Me.lblCoapplicantRace1Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace1Label
        '
        Me.lblApplicantRace1Label.AccessibleDescription = "Applicant Race 1 label"
        Me.lblApplicantRace1Label.AccessibleName = "Applicant Race 1 label"
        Me.lblApplicantRace1Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace1Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace1Label.Location = New System.Drawing.Point(158, 218)
        Me.lblApplicantRace1Label.Name = "lblApplicantRace1Label"
        Me.lblApplicantRace1Label.Size = New System.Drawing.Size(14, 24)
        Me.lblApplicantRace1Label.TabIndex = 31
        Me.lblApplicantRace1Label.Text = "1."
        Me.lblApplicantRace1Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoapplicantRace5Label
        '
        Me.lblCoapplicantRace5Label.AccessibleDescription = "Coapplicant Race 5 label"
        Me.lblCoapplicantRace5Label.AccessibleName = "Coapplicant Race 5 label"
        Me.lblCoapplicantRace5Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace5Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace5Label.Location = New System.Drawing.Point(158, 416)
        Me.lblCoapplicantRace5Label.Name = "lblCoapplicantRace5Label"
        Me.lblCoapplicantRace5Label.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace5Label.TabIndex = 50
        Me.lblCoapplicantRace5Label.Text = "5."
        Me.lblCoapplicantRace5Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoapplicantRace4Label
        '
        Me.lblCoapplicantRace4Label.AccessibleDescription = "Coapplicant Race 4 label"
        Me.lblCoapplicantRace4Label.AccessibleName = "Coapplicant Race 4 label"
        Me.lblCoapplicantRace4Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace4Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace4Label.Location = New System.Drawing.Point(158, 393)
        Me.lblCoapplicantRace4Label.Name = "lblCoapplicantRace4Label"
        Me.lblCoapplicantRace4Label.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace4Label.TabIndex = 48
        Me.lblCoapplicantRace4Label.Text = "4."
        Me.lblCoapplicantRace4Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoapplicantRace3Label
        '
        Me.lblCoapplicantRace3Label.AccessibleDescription = "Coapplicant Race 3 label"
        Me.lblCoapplicantRace3Label.AccessibleName = "Coapplicant Race 3 label"
        Me.lblCoapplicantRace3Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace3Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace3Label.Location = New System.Drawing.Point(158, 371)
        Me.lblCoapplicantRace3Label.Name = "lblCoapplicantRace3Label"
        Me.lblCoapplicantRace3Label.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace3Label.TabIndex = 46
        Me.lblCoapplicantRace3Label.Text = "3."
        Me.lblCoapplicantRace3Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoapplicantRace2Label
        '
        Me.lblCoapplicantRace2Label.AccessibleDescription = "Coapplicant Race 2 label"
        Me.lblCoapplicantRace2Label.AccessibleName = "Coapplicant Race 2 label"
        Me.lblCoapplicantRace2Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace2Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace2Label.Location = New System.Drawing.Point(158, 351)
        Me.lblCoapplicantRace2Label.Name = "lblCoapplicantRace2Label"
        Me.lblCoapplicantRace2Label.Size = New System.Drawing.Size(14, 24)
        Me.lblCoapplicantRace2Label.TabIndex = 44
        Me.lblCoapplicantRace2Label.Text = "2."
        Me.lblCoapplicantRace2Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace5Label
        '
        Me.lblApplicantRace5Label.AccessibleDescription = "Applicant Race 5 label"
        Me.lblApplicantRace5Label.AccessibleName = "Applicant Race 5 label"
        Me.lblApplicantRace5Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace5Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace5Label.Location = New System.Drawing.Point(158, 306)
        Me.lblApplicantRace5Label.Name = "lblApplicantRace5Label"
        Me.lblApplicantRace5Label.Size = New System.Drawing.Size(14, 24)
        Me.lblApplicantRace5Label.TabIndex = 39
        Me.lblApplicantRace5Label.Text = "5."
        Me.lblApplicantRace5Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace4Label
        '
        Me.lblApplicantRace4Label.AccessibleDescription = "Applicant Race 4 label"
        Me.lblApplicantRace4Label.AccessibleName = "Applicant Race 4 label"
        Me.lblApplicantRace4Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace4Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace4Label.Location = New System.Drawing.Point(158, 285)
        Me.lblApplicantRace4Label.Name = "lblApplicantRace4Label"
        Me.lblApplicantRace4Label.Size = New System.Drawing.Size(14, 24)
        Me.lblApplicantRace4Label.TabIndex = 37
        Me.lblApplicantRace4Label.Text = "4."
        Me.lblApplicantRace4Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace3Label
        '
        Me.lblApplicantRace3Label.AccessibleDescription = "Applicant Race 3 label"
        Me.lblApplicantRace3Label.AccessibleName = "Applicant Race 3 label"
        Me.lblApplicantRace3Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace3Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace3Label.Location = New System.Drawing.Point(158, 264)
        Me.lblApplicantRace3Label.Name = "lblApplicantRace3Label"
        Me.lblApplicantRace3Label.Size = New System.Drawing.Size(14, 24)
        Me.lblApplicantRace3Label.TabIndex = 35
        Me.lblApplicantRace3Label.Text = "3."
        Me.lblApplicantRace3Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblApplicantRace2Label
        '
        Me.lblApplicantRace2Label.AccessibleDescription = "Applicant Race 2 label"
        Me.lblApplicantRace2Label.AccessibleName = "Applicant Race 2 label"
        Me.lblApplicantRace2Label.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace2Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace2Label.Location = New System.Drawing.Point(158, 241)
        Me.lblApplicantRace2Label.Name = "lblApplicantRace2Label"
        Me.lblApplicantRace2Label.Size = New System.Drawing.Size(14, 24)
        Me.lblApplicantRace2Label.TabIndex = 33
        Me.lblApplicantRace2Label.Text = "2."
        Me.lblApplicantRace2Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'label22
        '
        Me.label22.AccessibleDescription = "Coapplicant Race label"
        Me.label22.AccessibleName = "Coapplicant Race label"
        Me.label22.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label22.BackColor = System.Drawing.Color.Silver
        Me.label22.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label22.Location = New System.Drawing.Point(53, 352)
        Me.label22.Name = "label22"
        Me.label22.Size = New System.Drawing.Size(72, 80)
        Me.label22.TabIndex = 41
        Me.label22.Text = "Co-applicant Race:  (Select up to 5 criteria in any order)"
        Me.label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label21
        '
        Me.label21.AccessibleDescription = "Applicant Race label"
        Me.label21.AccessibleName = "Applicant Race label"
        Me.label21.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label21.BackColor = System.Drawing.Color.Silver
        Me.label21.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label21.Location = New System.Drawing.Point(54, 239)
        Me.label21.Name = "label21"
        Me.label21.Size = New System.Drawing.Size(72, 80)
        Me.label21.TabIndex = 30
        Me.label21.Text = "Applicant Race:  (Select up to 5 criteria in any order)"
        Me.label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label27
        '
        Me.label27.AccessibleDescription = "Denial Reason label"
        Me.label27.AccessibleName = "Denial Reason label"
        Me.label27.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label27.BackColor = System.Drawing.Color.Silver
        Me.label27.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label27.Location = New System.Drawing.Point(41, 529)
        Me.label27.Name = "label27"
        Me.label27.Size = New System.Drawing.Size(88, 16)
        Me.label27.TabIndex = 64
        Me.label27.Text = "Denial Reason:"
        Me.label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label31
        '
        Me.label31.AccessibleDescription = "Edit Status label"
        Me.label31.AccessibleName = "Edit Status label"
        Me.label31.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label31.BackColor = System.Drawing.Color.Silver
        Me.label31.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label31.Location = New System.Drawing.Point(49, 617)
        Me.label31.Name = "label31"
        Me.label31.Size = New System.Drawing.Size(80, 16)
        Me.label31.TabIndex = 76
        Me.label31.Text = "Edit Status:"
        Me.label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label30
        '
        Me.label30.AccessibleDescription = "Lien Status label"
        Me.label30.AccessibleName = "Lien Status label"
        Me.label30.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label30.BackColor = System.Drawing.Color.Silver
        Me.label30.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label30.Location = New System.Drawing.Point(9, 595)
        Me.label30.Name = "label30"
        Me.label30.Size = New System.Drawing.Size(120, 16)
        Me.label30.TabIndex = 73
        Me.label30.Text = "Lien Status:"
        Me.label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label29
        '
        Me.label29.AccessibleDescription = "HOEPA Status label"
        Me.label29.AccessibleName = "HOEPA Status label"
        Me.label29.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label29.BackColor = System.Drawing.Color.Silver
        Me.label29.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label29.Location = New System.Drawing.Point(43, 574)
        Me.label29.Name = "label29"
        Me.label29.Size = New System.Drawing.Size(86, 16)
        Me.label29.TabIndex = 70
        Me.label29.Text = "HOEPA Status:"
        Me.label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label28
        '
        Me.label28.AccessibleDescription = "Rate Spread label"
        Me.label28.AccessibleName = "Rate Spread label"
        Me.label28.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label28.BackColor = System.Drawing.Color.Silver
        Me.label28.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label28.Location = New System.Drawing.Point(9, 552)
        Me.label28.Name = "label28"
        Me.label28.Size = New System.Drawing.Size(120, 16)
        Me.label28.TabIndex = 67
        Me.label28.Text = "Rate Spread:"
        Me.label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label26
        '
        Me.label26.AccessibleDescription = "Purchaser Type label"
        Me.label26.AccessibleName = "Purchaser Type label"
        Me.label26.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label26.BackColor = System.Drawing.Color.Silver
        Me.label26.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label26.Location = New System.Drawing.Point(8, 508)
        Me.label26.Name = "label26"
        Me.label26.Size = New System.Drawing.Size(120, 16)
        Me.label26.TabIndex = 61
        Me.label26.Text = "Purchaser Type:"
        Me.label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label25
        '
        Me.label25.AccessibleDescription = "Applicant Income label"
        Me.label25.AccessibleName = "Applicant Income label"
        Me.label25.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label25.BackColor = System.Drawing.Color.Silver
        Me.label25.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label25.Location = New System.Drawing.Point(9, 485)
        Me.label25.Name = "label25"
        Me.label25.Size = New System.Drawing.Size(120, 16)
        Me.label25.TabIndex = 58
        Me.label25.Text = "Applicant Income:"
        Me.label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label24
        '
        Me.label24.AccessibleDescription = "Coapplicant Sex label"
        Me.label24.AccessibleName = "Coapplicant Sex label"
        Me.label24.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label24.BackColor = System.Drawing.Color.Silver
        Me.label24.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label24.Location = New System.Drawing.Point(32, 463)
        Me.label24.Name = "label24"
        Me.label24.Size = New System.Drawing.Size(96, 16)
        Me.label24.TabIndex = 55
        Me.label24.Text = "Co-applicant Sex:"
        Me.label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label23
        '
        Me.label23.AccessibleDescription = "Applicant Sex label"
        Me.label23.AccessibleName = "Applicant Sex label"
        Me.label23.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label23.BackColor = System.Drawing.Color.Silver
        Me.label23.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label23.Location = New System.Drawing.Point(16, 440)
        Me.label23.Name = "label23"
        Me.label23.Size = New System.Drawing.Size(112, 16)
        Me.label23.TabIndex = 52
        Me.label23.Text = "Applicant Sex:"
        Me.label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label32
        '
        Me.label32.AccessibleDescription = "Application Date Indicator label"
        Me.label32.AccessibleName = "Application Date Indicator label"
        Me.label32.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.label32.BackColor = System.Drawing.Color.Silver
        Me.label32.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label32.Location = New System.Drawing.Point(-3, 642)
        Me.label32.Name = "label32"
        Me.label32.Size = New System.Drawing.Size(132, 16)
        Me.label32.TabIndex = 79
        Me.label32.Text = "App. Date Indicator:"
        Me.label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLoanTypeOperator
        '
        Me.lblLoanTypeOperator.AccessibleDescription = "Loan Type Operator"
        Me.lblLoanTypeOperator.AccessibleName = "Loan Type Operator"
        Me.lblLoanTypeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLoanTypeOperator.BackColor = System.Drawing.Color.White
        Me.lblLoanTypeOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLoanTypeOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoanTypeOperator.Location = New System.Drawing.Point(134, 0)
        Me.lblLoanTypeOperator.Name = "lblLoanTypeOperator"
        Me.lblLoanTypeOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblLoanTypeOperator.TabIndex = 1
        Me.lblLoanTypeOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLoanType
        '
        Me.lblLoanType.AccessibleDescription = "Loan Type"
        Me.lblLoanType.AccessibleName = "Loan Type"
        Me.lblLoanType.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLoanType.BackColor = System.Drawing.Color.White
        Me.lblLoanType.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLoanType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoanType.Location = New System.Drawing.Point(175, 0)
        Me.lblLoanType.Name = "lblLoanType"
        Me.lblLoanType.Size = New System.Drawing.Size(413, 19)
        Me.lblLoanType.TabIndex = 2
        Me.lblLoanType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPropertyType
        '
        Me.lblPropertyType.AccessibleDescription = "Property Type"
        Me.lblPropertyType.AccessibleName = "Property Type"
        Me.lblPropertyType.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPropertyType.BackColor = System.Drawing.Color.White
        Me.lblPropertyType.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPropertyType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPropertyType.Location = New System.Drawing.Point(175, 22)
        Me.lblPropertyType.Name = "lblPropertyType"
        Me.lblPropertyType.Size = New System.Drawing.Size(413, 19)
        Me.lblPropertyType.TabIndex = 5
        Me.lblPropertyType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPropertyTypeOperator
        '
        Me.lblPropertyTypeOperator.AccessibleDescription = "Property Type Operator"
        Me.lblPropertyTypeOperator.AccessibleName = "Property Type Operator"
        Me.lblPropertyTypeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPropertyTypeOperator.BackColor = System.Drawing.Color.White
        Me.lblPropertyTypeOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPropertyTypeOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPropertyTypeOperator.Location = New System.Drawing.Point(134, 22)
        Me.lblPropertyTypeOperator.Name = "lblPropertyTypeOperator"
        Me.lblPropertyTypeOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblPropertyTypeOperator.TabIndex = 4
        Me.lblPropertyTypeOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLoanPurpose
        '
        Me.lblLoanPurpose.AccessibleDescription = "Loan Purpose"
        Me.lblLoanPurpose.AccessibleName = "Loan Purpose"
        Me.lblLoanPurpose.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLoanPurpose.BackColor = System.Drawing.Color.White
        Me.lblLoanPurpose.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLoanPurpose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoanPurpose.Location = New System.Drawing.Point(175, 44)
        Me.lblLoanPurpose.Name = "lblLoanPurpose"
        Me.lblLoanPurpose.Size = New System.Drawing.Size(413, 19)
        Me.lblLoanPurpose.TabIndex = 8
        Me.lblLoanPurpose.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLoanPurposeOperator
        '
        Me.lblLoanPurposeOperator.AccessibleDescription = "Loan Purpose Operator"
        Me.lblLoanPurposeOperator.AccessibleName = "Loan Purpose Operator"
        Me.lblLoanPurposeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLoanPurposeOperator.BackColor = System.Drawing.Color.White
        Me.lblLoanPurposeOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLoanPurposeOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoanPurposeOperator.Location = New System.Drawing.Point(134, 44)
        Me.lblLoanPurposeOperator.Name = "lblLoanPurposeOperator"
        Me.lblLoanPurposeOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblLoanPurposeOperator.TabIndex = 7
        Me.lblLoanPurposeOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOccupancy
        '
        Me.lblOccupancy.AccessibleDescription = "Occupancy"
        Me.lblOccupancy.AccessibleName = "Occupancy"
        Me.lblOccupancy.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblOccupancy.BackColor = System.Drawing.Color.White
        Me.lblOccupancy.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOccupancy.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOccupancy.Location = New System.Drawing.Point(175, 66)
        Me.lblOccupancy.Name = "lblOccupancy"
        Me.lblOccupancy.Size = New System.Drawing.Size(413, 19)
        Me.lblOccupancy.TabIndex = 11
        Me.lblOccupancy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOccupancyOperator
        '
        Me.lblOccupancyOperator.AccessibleDescription = "Occupancy Operator"
        Me.lblOccupancyOperator.AccessibleName = "Occupancy Operator"
        Me.lblOccupancyOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblOccupancyOperator.BackColor = System.Drawing.Color.White
        Me.lblOccupancyOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOccupancyOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOccupancyOperator.Location = New System.Drawing.Point(134, 66)
        Me.lblOccupancyOperator.Name = "lblOccupancyOperator"
        Me.lblOccupancyOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblOccupancyOperator.TabIndex = 10
        Me.lblOccupancyOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTract
        '
        Me.lblTract.AccessibleDescription = "Tract"
        Me.lblTract.AccessibleName = "Tract"
        Me.lblTract.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTract.BackColor = System.Drawing.Color.White
        Me.lblTract.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTract.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTract.Location = New System.Drawing.Point(175, 154)
        Me.lblTract.Name = "lblTract"
        Me.lblTract.Size = New System.Drawing.Size(413, 19)
        Me.lblTract.TabIndex = 23
        Me.lblTract.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTractOperator
        '
        Me.lblTractOperator.AccessibleDescription = "Tract Operator"
        Me.lblTractOperator.AccessibleName = "Tract Operator"
        Me.lblTractOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTractOperator.BackColor = System.Drawing.Color.White
        Me.lblTractOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTractOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTractOperator.Location = New System.Drawing.Point(134, 154)
        Me.lblTractOperator.Name = "lblTractOperator"
        Me.lblTractOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblTractOperator.TabIndex = 22
        Me.lblTractOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblActionType
        '
        Me.lblActionType.AccessibleDescription = "Action Type"
        Me.lblActionType.AccessibleName = "Action Type"
        Me.lblActionType.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblActionType.BackColor = System.Drawing.Color.White
        Me.lblActionType.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblActionType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActionType.Location = New System.Drawing.Point(175, 132)
        Me.lblActionType.Name = "lblActionType"
        Me.lblActionType.Size = New System.Drawing.Size(413, 19)
        Me.lblActionType.TabIndex = 20
        Me.lblActionType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblActionTypeOperator
        '
        Me.lblActionTypeOperator.AccessibleDescription = "Action Type Operator"
        Me.lblActionTypeOperator.AccessibleName = "Action Type Operator"
        Me.lblActionTypeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblActionTypeOperator.BackColor = System.Drawing.Color.White
        Me.lblActionTypeOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblActionTypeOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActionTypeOperator.Location = New System.Drawing.Point(134, 132)
        Me.lblActionTypeOperator.Name = "lblActionTypeOperator"
        Me.lblActionTypeOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblActionTypeOperator.TabIndex = 19
        Me.lblActionTypeOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPreapprovals
        '
        Me.lblPreapprovals.AccessibleDescription = "Preapprovals"
        Me.lblPreapprovals.AccessibleName = "Preapprovals"
        Me.lblPreapprovals.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPreapprovals.BackColor = System.Drawing.Color.White
        Me.lblPreapprovals.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPreapprovals.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreapprovals.Location = New System.Drawing.Point(175, 110)
        Me.lblPreapprovals.Name = "lblPreapprovals"
        Me.lblPreapprovals.Size = New System.Drawing.Size(413, 19)
        Me.lblPreapprovals.TabIndex = 17
        Me.lblPreapprovals.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPreapprovalsOperator
        '
        Me.lblPreapprovalsOperator.AccessibleDescription = "Preapprovals Operator"
        Me.lblPreapprovalsOperator.AccessibleName = "Preapprovals Operator"
        Me.lblPreapprovalsOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPreapprovalsOperator.BackColor = System.Drawing.Color.White
        Me.lblPreapprovalsOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPreapprovalsOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreapprovalsOperator.Location = New System.Drawing.Point(134, 110)
        Me.lblPreapprovalsOperator.Name = "lblPreapprovalsOperator"
        Me.lblPreapprovalsOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblPreapprovalsOperator.TabIndex = 16
        Me.lblPreapprovalsOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLoanAmount
        '
        Me.lblLoanAmount.AccessibleDescription = "Loan Amount"
        Me.lblLoanAmount.AccessibleName = "Loan Amount"
        Me.lblLoanAmount.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLoanAmount.BackColor = System.Drawing.Color.White
        Me.lblLoanAmount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLoanAmount.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoanAmount.Location = New System.Drawing.Point(175, 88)
        Me.lblLoanAmount.Name = "lblLoanAmount"
        Me.lblLoanAmount.Size = New System.Drawing.Size(413, 19)
        Me.lblLoanAmount.TabIndex = 14
        Me.lblLoanAmount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLoanAmountOperator
        '
        Me.lblLoanAmountOperator.AccessibleDescription = "Loan Amount Operator "
        Me.lblLoanAmountOperator.AccessibleName = "Loan Amount Operator "
        Me.lblLoanAmountOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLoanAmountOperator.BackColor = System.Drawing.Color.White
        Me.lblLoanAmountOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLoanAmountOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoanAmountOperator.Location = New System.Drawing.Point(134, 88)
        Me.lblLoanAmountOperator.Name = "lblLoanAmountOperator"
        Me.lblLoanAmountOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblLoanAmountOperator.TabIndex = 13
        Me.lblLoanAmountOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCoapplicantEthnicity
        '
        Me.lblCoapplicantEthnicity.AccessibleDescription = "Coapplicant Ethnicity"
        Me.lblCoapplicantEthnicity.AccessibleName = "Coapplicant Ethnicity"
        Me.lblCoapplicantEthnicity.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantEthnicity.BackColor = System.Drawing.Color.White
        Me.lblCoapplicantEthnicity.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCoapplicantEthnicity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantEthnicity.Location = New System.Drawing.Point(174, 198)
        Me.lblCoapplicantEthnicity.Name = "lblCoapplicantEthnicity"
        Me.lblCoapplicantEthnicity.Size = New System.Drawing.Size(414, 19)
        Me.lblCoapplicantEthnicity.TabIndex = 29
        Me.lblCoapplicantEthnicity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCoapplicantEthnicityOperator
        '
        Me.lblCoapplicantEthnicityOperator.AccessibleDescription = "Coapplicant Ethnicity Operator"
        Me.lblCoapplicantEthnicityOperator.AccessibleName = "Coapplicant Ethnicity Operator"
        Me.lblCoapplicantEthnicityOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantEthnicityOperator.BackColor = System.Drawing.Color.White
        Me.lblCoapplicantEthnicityOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCoapplicantEthnicityOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantEthnicityOperator.Location = New System.Drawing.Point(134, 198)
        Me.lblCoapplicantEthnicityOperator.Name = "lblCoapplicantEthnicityOperator"
        Me.lblCoapplicantEthnicityOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblCoapplicantEthnicityOperator.TabIndex = 28
        Me.lblCoapplicantEthnicityOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantEthnicity
        '
        Me.lblApplicantEthnicity.AccessibleDescription = "Applicant Ethnicity"
        Me.lblApplicantEthnicity.AccessibleName = "Applicant Ethnicity"
        Me.lblApplicantEthnicity.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantEthnicity.BackColor = System.Drawing.Color.White
        Me.lblApplicantEthnicity.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantEthnicity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantEthnicity.Location = New System.Drawing.Point(174, 176)
        Me.lblApplicantEthnicity.Name = "lblApplicantEthnicity"
        Me.lblApplicantEthnicity.Size = New System.Drawing.Size(414, 19)
        Me.lblApplicantEthnicity.TabIndex = 26
        Me.lblApplicantEthnicity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantEthnicityOperator
        '
        Me.lblApplicantEthnicityOperator.AccessibleDescription = "Applicant Ethnicity Operator"
        Me.lblApplicantEthnicityOperator.AccessibleName = "Applicant Ethnicity Operator"
        Me.lblApplicantEthnicityOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantEthnicityOperator.BackColor = System.Drawing.Color.White
        Me.lblApplicantEthnicityOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantEthnicityOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantEthnicityOperator.Location = New System.Drawing.Point(134, 176)
        Me.lblApplicantEthnicityOperator.Name = "lblApplicantEthnicityOperator"
        Me.lblApplicantEthnicityOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblApplicantEthnicityOperator.TabIndex = 25
        Me.lblApplicantEthnicityOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCoapplicantRace5
        '
        Me.lblCoapplicantRace5.AccessibleDescription = "Coapplicant Race 5"
        Me.lblCoapplicantRace5.AccessibleName = "Coapplicant Race 5"
        Me.lblCoapplicantRace5.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace5.BackColor = System.Drawing.Color.White
        Me.lblCoapplicantRace5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCoapplicantRace5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace5.Location = New System.Drawing.Point(174, 418)
        Me.lblCoapplicantRace5.Name = "lblCoapplicantRace5"
        Me.lblCoapplicantRace5.Size = New System.Drawing.Size(414, 19)
        Me.lblCoapplicantRace5.TabIndex = 51
        Me.lblCoapplicantRace5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCoapplicantRace4
        '
        Me.lblCoapplicantRace4.AccessibleDescription = "Coapplicant Race 4"
        Me.lblCoapplicantRace4.AccessibleName = "Coapplicant Race 4"
        Me.lblCoapplicantRace4.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace4.BackColor = System.Drawing.Color.White
        Me.lblCoapplicantRace4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCoapplicantRace4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace4.Location = New System.Drawing.Point(174, 396)
        Me.lblCoapplicantRace4.Name = "lblCoapplicantRace4"
        Me.lblCoapplicantRace4.Size = New System.Drawing.Size(414, 19)
        Me.lblCoapplicantRace4.TabIndex = 49
        Me.lblCoapplicantRace4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCoapplicantRace3
        '
        Me.lblCoapplicantRace3.AccessibleDescription = "Coapplicant Race 3"
        Me.lblCoapplicantRace3.AccessibleName = "Coapplicant Race 3"
        Me.lblCoapplicantRace3.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace3.BackColor = System.Drawing.Color.White
        Me.lblCoapplicantRace3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCoapplicantRace3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace3.Location = New System.Drawing.Point(175, 374)
        Me.lblCoapplicantRace3.Name = "lblCoapplicantRace3"
        Me.lblCoapplicantRace3.Size = New System.Drawing.Size(413, 19)
        Me.lblCoapplicantRace3.TabIndex = 47
        Me.lblCoapplicantRace3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCoapplicantRace2
        '
        Me.lblCoapplicantRace2.AccessibleDescription = "Coapplicant Race 2"
        Me.lblCoapplicantRace2.AccessibleName = "Coapplicant Race 2"
        Me.lblCoapplicantRace2.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace2.BackColor = System.Drawing.Color.White
        Me.lblCoapplicantRace2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCoapplicantRace2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace2.Location = New System.Drawing.Point(175, 352)
        Me.lblCoapplicantRace2.Name = "lblCoapplicantRace2"
        Me.lblCoapplicantRace2.Size = New System.Drawing.Size(413, 19)
        Me.lblCoapplicantRace2.TabIndex = 45
        Me.lblCoapplicantRace2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCoapplicantRace1
        '
        Me.lblCoapplicantRace1.AccessibleDescription = "Coapplicant Race 1"
        Me.lblCoapplicantRace1.AccessibleName = "Coapplicant Race 1"
        Me.lblCoapplicantRace1.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantRace1.BackColor = System.Drawing.Color.White
        Me.lblCoapplicantRace1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCoapplicantRace1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantRace1.Location = New System.Drawing.Point(175, 330)
        Me.lblCoapplicantRace1.Name = "lblCoapplicantRace1"
        Me.lblCoapplicantRace1.Size = New System.Drawing.Size(413, 19)
        Me.lblCoapplicantRace1.TabIndex = 43
        Me.lblCoapplicantRace1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantRace5
        '
        Me.lblApplicantRace5.AccessibleDescription = "Applicant Race 5"
        Me.lblApplicantRace5.AccessibleName = "Applicant Race 5"
        Me.lblApplicantRace5.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace5.BackColor = System.Drawing.Color.White
        Me.lblApplicantRace5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantRace5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace5.Location = New System.Drawing.Point(175, 308)
        Me.lblApplicantRace5.Name = "lblApplicantRace5"
        Me.lblApplicantRace5.Size = New System.Drawing.Size(413, 19)
        Me.lblApplicantRace5.TabIndex = 40
        Me.lblApplicantRace5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantRace4
        '
        Me.lblApplicantRace4.AccessibleDescription = "Applicant Race 4"
        Me.lblApplicantRace4.AccessibleName = "Applicant Race 4"
        Me.lblApplicantRace4.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace4.BackColor = System.Drawing.Color.White
        Me.lblApplicantRace4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantRace4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace4.Location = New System.Drawing.Point(175, 286)
        Me.lblApplicantRace4.Name = "lblApplicantRace4"
        Me.lblApplicantRace4.Size = New System.Drawing.Size(413, 19)
        Me.lblApplicantRace4.TabIndex = 38
        Me.lblApplicantRace4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantRace3
        '
        Me.lblApplicantRace3.AccessibleDescription = "Applicant Race 3"
        Me.lblApplicantRace3.AccessibleName = "Applicant Race 3"
        Me.lblApplicantRace3.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace3.BackColor = System.Drawing.Color.White
        Me.lblApplicantRace3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantRace3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace3.Location = New System.Drawing.Point(175, 264)
        Me.lblApplicantRace3.Name = "lblApplicantRace3"
        Me.lblApplicantRace3.Size = New System.Drawing.Size(413, 19)
        Me.lblApplicantRace3.TabIndex = 36
        Me.lblApplicantRace3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantRace2
        '
        Me.lblApplicantRace2.AccessibleDescription = "Applicant Race 2"
        Me.lblApplicantRace2.AccessibleName = "Applicant Race 2"
        Me.lblApplicantRace2.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace2.BackColor = System.Drawing.Color.White
        Me.lblApplicantRace2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantRace2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace2.Location = New System.Drawing.Point(175, 242)
        Me.lblApplicantRace2.Name = "lblApplicantRace2"
        Me.lblApplicantRace2.Size = New System.Drawing.Size(413, 19)
        Me.lblApplicantRace2.TabIndex = 34
        Me.lblApplicantRace2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantRace1
        '
        Me.lblApplicantRace1.AccessibleDescription = "Applicant Race 1"
        Me.lblApplicantRace1.AccessibleName = "Applicant Race 1"
        Me.lblApplicantRace1.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantRace1.BackColor = System.Drawing.Color.White
        Me.lblApplicantRace1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantRace1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantRace1.Location = New System.Drawing.Point(174, 220)
        Me.lblApplicantRace1.Name = "lblApplicantRace1"
        Me.lblApplicantRace1.Size = New System.Drawing.Size(414, 19)
        Me.lblApplicantRace1.TabIndex = 32
        Me.lblApplicantRace1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicationDatePre2004
        '
        Me.lblApplicationDatePre2004.AccessibleDescription = "Application Date Indicator"
        Me.lblApplicationDatePre2004.AccessibleName = "Application Date Indicator"
        Me.lblApplicationDatePre2004.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicationDatePre2004.BackColor = System.Drawing.Color.White
        Me.lblApplicationDatePre2004.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicationDatePre2004.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicationDatePre2004.Location = New System.Drawing.Point(174, 638)
        Me.lblApplicationDatePre2004.Name = "lblApplicationDatePre2004"
        Me.lblApplicationDatePre2004.Size = New System.Drawing.Size(414, 19)
        Me.lblApplicationDatePre2004.TabIndex = 81
        Me.lblApplicationDatePre2004.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicationDatePre2004Operator
        '
        Me.lblApplicationDatePre2004Operator.AccessibleDescription = "Application Date Indicator Operator"
        Me.lblApplicationDatePre2004Operator.AccessibleName = "Application Date Indicator Operator"
        Me.lblApplicationDatePre2004Operator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicationDatePre2004Operator.BackColor = System.Drawing.Color.White
        Me.lblApplicationDatePre2004Operator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicationDatePre2004Operator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicationDatePre2004Operator.Location = New System.Drawing.Point(134, 638)
        Me.lblApplicationDatePre2004Operator.Name = "lblApplicationDatePre2004Operator"
        Me.lblApplicationDatePre2004Operator.Size = New System.Drawing.Size(38, 19)
        Me.lblApplicationDatePre2004Operator.TabIndex = 80
        Me.lblApplicationDatePre2004Operator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEditStatus
        '
        Me.lblEditStatus.AccessibleDescription = "Edit Status"
        Me.lblEditStatus.AccessibleName = "Edit Status"
        Me.lblEditStatus.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblEditStatus.BackColor = System.Drawing.Color.White
        Me.lblEditStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEditStatus.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEditStatus.Location = New System.Drawing.Point(174, 616)
        Me.lblEditStatus.Name = "lblEditStatus"
        Me.lblEditStatus.Size = New System.Drawing.Size(414, 19)
        Me.lblEditStatus.TabIndex = 78
        Me.lblEditStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEditStatusOperator
        '
        Me.lblEditStatusOperator.AccessibleDescription = "Edit Status Operator"
        Me.lblEditStatusOperator.AccessibleName = "Edit Status Operator"
        Me.lblEditStatusOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblEditStatusOperator.BackColor = System.Drawing.Color.White
        Me.lblEditStatusOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEditStatusOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEditStatusOperator.Location = New System.Drawing.Point(134, 616)
        Me.lblEditStatusOperator.Name = "lblEditStatusOperator"
        Me.lblEditStatusOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblEditStatusOperator.TabIndex = 77
        Me.lblEditStatusOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLien
        '
        Me.lblLien.AccessibleDescription = "Lien Status"
        Me.lblLien.AccessibleName = "Lien Status"
        Me.lblLien.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLien.BackColor = System.Drawing.Color.White
        Me.lblLien.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLien.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLien.Location = New System.Drawing.Point(175, 594)
        Me.lblLien.Name = "lblLien"
        Me.lblLien.Size = New System.Drawing.Size(413, 19)
        Me.lblLien.TabIndex = 75
        Me.lblLien.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLienOperator
        '
        Me.lblLienOperator.AccessibleDescription = "Lien Status Operator"
        Me.lblLienOperator.AccessibleName = "Lien Status Operator"
        Me.lblLienOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLienOperator.BackColor = System.Drawing.Color.White
        Me.lblLienOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLienOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLienOperator.Location = New System.Drawing.Point(134, 594)
        Me.lblLienOperator.Name = "lblLienOperator"
        Me.lblLienOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblLienOperator.TabIndex = 74
        Me.lblLienOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHOEPA
        '
        Me.lblHOEPA.AccessibleDescription = "HOEPA Status"
        Me.lblHOEPA.AccessibleName = "HOEPA Status"
        Me.lblHOEPA.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblHOEPA.BackColor = System.Drawing.Color.White
        Me.lblHOEPA.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHOEPA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHOEPA.Location = New System.Drawing.Point(175, 572)
        Me.lblHOEPA.Name = "lblHOEPA"
        Me.lblHOEPA.Size = New System.Drawing.Size(413, 19)
        Me.lblHOEPA.TabIndex = 72
        Me.lblHOEPA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHOEPAOperator
        '
        Me.lblHOEPAOperator.AccessibleDescription = "HOEPA Status Operator"
        Me.lblHOEPAOperator.AccessibleName = "HOEPA Status Operator"
        Me.lblHOEPAOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblHOEPAOperator.BackColor = System.Drawing.Color.White
        Me.lblHOEPAOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHOEPAOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHOEPAOperator.Location = New System.Drawing.Point(134, 572)
        Me.lblHOEPAOperator.Name = "lblHOEPAOperator"
        Me.lblHOEPAOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblHOEPAOperator.TabIndex = 71
        Me.lblHOEPAOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRateSpread
        '
        Me.lblRateSpread.AccessibleDescription = "Rate Spread"
        Me.lblRateSpread.AccessibleName = "Rate Spread"
        Me.lblRateSpread.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.lblRateSpread.BackColor = System.Drawing.Color.White
        Me.lblRateSpread.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRateSpread.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRateSpread.Location = New System.Drawing.Point(175, 550)
        Me.lblRateSpread.Name = "lblRateSpread"
        Me.lblRateSpread.Size = New System.Drawing.Size(413, 19)
        Me.lblRateSpread.TabIndex = 69
        Me.lblRateSpread.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRateSpreadOperator
        '
        Me.lblRateSpreadOperator.AccessibleDescription = "Rate Spread Operator"
        Me.lblRateSpreadOperator.AccessibleName = "Rate Spread Operator"
        Me.lblRateSpreadOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRateSpreadOperator.BackColor = System.Drawing.Color.White
        Me.lblRateSpreadOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRateSpreadOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRateSpreadOperator.Location = New System.Drawing.Point(134, 550)
        Me.lblRateSpreadOperator.Name = "lblRateSpreadOperator"
        Me.lblRateSpreadOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblRateSpreadOperator.TabIndex = 68
        Me.lblRateSpreadOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDenialReason
        '
        Me.lblDenialReason.AccessibleDescription = "Denial Reason"
        Me.lblDenialReason.AccessibleName = "Denial Reason"
        Me.lblDenialReason.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblDenialReason.BackColor = System.Drawing.Color.White
        Me.lblDenialReason.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDenialReason.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDenialReason.Location = New System.Drawing.Point(175, 528)
        Me.lblDenialReason.Name = "lblDenialReason"
        Me.lblDenialReason.Size = New System.Drawing.Size(413, 19)
        Me.lblDenialReason.TabIndex = 66
        Me.lblDenialReason.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDenialReasonOperator
        '
        Me.lblDenialReasonOperator.AccessibleDescription = "Denial Reason Operator"
        Me.lblDenialReasonOperator.AccessibleName = "Denial Reason Operator"
        Me.lblDenialReasonOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblDenialReasonOperator.BackColor = System.Drawing.Color.White
        Me.lblDenialReasonOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDenialReasonOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDenialReasonOperator.Location = New System.Drawing.Point(134, 528)
        Me.lblDenialReasonOperator.Name = "lblDenialReasonOperator"
        Me.lblDenialReasonOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblDenialReasonOperator.TabIndex = 65
        Me.lblDenialReasonOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPurchaserType
        '
        Me.lblPurchaserType.AccessibleDescription = "Purchaser Type"
        Me.lblPurchaserType.AccessibleName = "Purchaser Type"
        Me.lblPurchaserType.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPurchaserType.BackColor = System.Drawing.Color.White
        Me.lblPurchaserType.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPurchaserType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPurchaserType.Location = New System.Drawing.Point(175, 506)
        Me.lblPurchaserType.Name = "lblPurchaserType"
        Me.lblPurchaserType.Size = New System.Drawing.Size(413, 19)
        Me.lblPurchaserType.TabIndex = 63
        Me.lblPurchaserType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPurchaserTypeOperator
        '
        Me.lblPurchaserTypeOperator.AccessibleDescription = "Purchaser Type Operator"
        Me.lblPurchaserTypeOperator.AccessibleName = "Purchaser Type Operator"
        Me.lblPurchaserTypeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPurchaserTypeOperator.BackColor = System.Drawing.Color.White
        Me.lblPurchaserTypeOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPurchaserTypeOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPurchaserTypeOperator.Location = New System.Drawing.Point(134, 506)
        Me.lblPurchaserTypeOperator.Name = "lblPurchaserTypeOperator"
        Me.lblPurchaserTypeOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblPurchaserTypeOperator.TabIndex = 62
        Me.lblPurchaserTypeOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantIncome
        '
        Me.lblApplicantIncome.AccessibleDescription = "Applicant Income"
        Me.lblApplicantIncome.AccessibleName = "Applicant Income"
        Me.lblApplicantIncome.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantIncome.BackColor = System.Drawing.Color.White
        Me.lblApplicantIncome.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantIncome.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantIncome.Location = New System.Drawing.Point(175, 484)
        Me.lblApplicantIncome.Name = "lblApplicantIncome"
        Me.lblApplicantIncome.Size = New System.Drawing.Size(413, 19)
        Me.lblApplicantIncome.TabIndex = 60
        Me.lblApplicantIncome.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantIncomeOperator
        '
        Me.lblApplicantIncomeOperator.AccessibleDescription = "Applicant Income Operator"
        Me.lblApplicantIncomeOperator.AccessibleName = "Applicant Income Operator"
        Me.lblApplicantIncomeOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantIncomeOperator.BackColor = System.Drawing.Color.White
        Me.lblApplicantIncomeOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantIncomeOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantIncomeOperator.Location = New System.Drawing.Point(134, 484)
        Me.lblApplicantIncomeOperator.Name = "lblApplicantIncomeOperator"
        Me.lblApplicantIncomeOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblApplicantIncomeOperator.TabIndex = 59
        Me.lblApplicantIncomeOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCoapplicantSex
        '
        Me.lblCoapplicantSex.AccessibleDescription = "Coapplicant Sex"
        Me.lblCoapplicantSex.AccessibleName = "Coapplicant Sex"
        Me.lblCoapplicantSex.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantSex.BackColor = System.Drawing.Color.White
        Me.lblCoapplicantSex.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCoapplicantSex.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantSex.Location = New System.Drawing.Point(175, 462)
        Me.lblCoapplicantSex.Name = "lblCoapplicantSex"
        Me.lblCoapplicantSex.Size = New System.Drawing.Size(413, 19)
        Me.lblCoapplicantSex.TabIndex = 57
        Me.lblCoapplicantSex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCoapplicantSexOperator
        '
        Me.lblCoapplicantSexOperator.AccessibleDescription = "Coapplicant Sex Operator"
        Me.lblCoapplicantSexOperator.AccessibleName = "Coapplicant Sex Operator"
        Me.lblCoapplicantSexOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblCoapplicantSexOperator.BackColor = System.Drawing.Color.White
        Me.lblCoapplicantSexOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCoapplicantSexOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoapplicantSexOperator.Location = New System.Drawing.Point(134, 462)
        Me.lblCoapplicantSexOperator.Name = "lblCoapplicantSexOperator"
        Me.lblCoapplicantSexOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblCoapplicantSexOperator.TabIndex = 56
        Me.lblCoapplicantSexOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantSex
        '
        Me.lblApplicantSex.AccessibleDescription = "Applicant Sex"
        Me.lblApplicantSex.AccessibleName = "Applicant Sex"
        Me.lblApplicantSex.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantSex.BackColor = System.Drawing.Color.White
        Me.lblApplicantSex.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantSex.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantSex.Location = New System.Drawing.Point(175, 440)
        Me.lblApplicantSex.Name = "lblApplicantSex"
        Me.lblApplicantSex.Size = New System.Drawing.Size(413, 19)
        Me.lblApplicantSex.TabIndex = 54
        Me.lblApplicantSex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblApplicantSexOperator
        '
        Me.lblApplicantSexOperator.AccessibleDescription = "Applicant Sex Operator"
        Me.lblApplicantSexOperator.AccessibleName = "Applicant Sex Operator"
        Me.lblApplicantSexOperator.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblApplicantSexOperator.BackColor = System.Drawing.Color.White
        Me.lblApplicantSexOperator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblApplicantSexOperator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicantSexOperator.Location = New System.Drawing.Point(134, 440)
        Me.lblApplicantSexOperator.Name = "lblApplicantSexOperator"
        Me.lblApplicantSexOperator.Size = New System.Drawing.Size(38, 19)
        Me.lblApplicantSexOperator.TabIndex = 53
        Me.lblApplicantSexOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucSnapShotAdvancedCriteria
        '
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.lblApplicationDatePre2004)
        Me.Controls.Add(Me.lblApplicationDatePre2004Operator)
        Me.Controls.Add(Me.lblEditStatus)
        Me.Controls.Add(Me.lblEditStatusOperator)
        Me.Controls.Add(Me.lblLien)
        Me.Controls.Add(Me.lblLienOperator)
        Me.Controls.Add(Me.lblHOEPA)
        Me.Controls.Add(Me.lblHOEPAOperator)
        Me.Controls.Add(Me.lblRateSpread)
        Me.Controls.Add(Me.lblRateSpreadOperator)
        Me.Controls.Add(Me.lblDenialReason)
        Me.Controls.Add(Me.lblDenialReasonOperator)
        Me.Controls.Add(Me.lblPurchaserType)
        Me.Controls.Add(Me.lblPurchaserTypeOperator)
        Me.Controls.Add(Me.lblApplicantIncome)
        Me.Controls.Add(Me.lblApplicantIncomeOperator)
        Me.Controls.Add(Me.lblCoapplicantSex)
        Me.Controls.Add(Me.lblCoapplicantSexOperator)
        Me.Controls.Add(Me.lblApplicantSex)
        Me.Controls.Add(Me.lblApplicantSexOperator)
        Me.Controls.Add(Me.lblCoapplicantRace5)
        Me.Controls.Add(Me.lblCoapplicantRace4)
        Me.Controls.Add(Me.lblCoapplicantRace3)
        Me.Controls.Add(Me.lblCoapplicantRace2)
        Me.Controls.Add(Me.lblCoapplicantRace1)
        Me.Controls.Add(Me.lblApplicantRace5)
        Me.Controls.Add(Me.lblApplicantRace4)
        Me.Controls.Add(Me.lblApplicantRace3)
        Me.Controls.Add(Me.lblApplicantRace2)
        Me.Controls.Add(Me.lblApplicantRace1)
        Me.Controls.Add(Me.lblCoapplicantEthnicity)
        Me.Controls.Add(Me.lblCoapplicantEthnicityOperator)
        Me.Controls.Add(Me.lblApplicantEthnicity)
        Me.Controls.Add(Me.lblApplicantEthnicityOperator)
        Me.Controls.Add(Me.lblTract)
        Me.Controls.Add(Me.lblTractOperator)
        Me.Controls.Add(Me.lblActionType)
        Me.Controls.Add(Me.lblActionTypeOperator)
        Me.Controls.Add(Me.lblPreapprovals)
        Me.Controls.Add(Me.lblPreapprovalsOperator)
        Me.Controls.Add(Me.lblLoanAmount)
        Me.Controls.Add(Me.lblLoanAmountOperator)
        Me.Controls.Add(Me.lblOccupancy)
        Me.Controls.Add(Me.lblOccupancyOperator)
        Me.Controls.Add(Me.lblLoanPurpose)
        Me.Controls.Add(Me.lblLoanPurposeOperator)
        Me.Controls.Add(Me.lblPropertyType)
        Me.Controls.Add(Me.lblPropertyTypeOperator)
        Me.Controls.Add(Me.lblLoanType)
        Me.Controls.Add(Me.lblLoanTypeOperator)
        Me.Controls.Add(Me.label32)
        Me.Controls.Add(Me.label27)
        Me.Controls.Add(Me.label31)
        Me.Controls.Add(Me.label30)
        Me.Controls.Add(Me.label29)
        Me.Controls.Add(Me.label28)
        Me.Controls.Add(Me.label26)
        Me.Controls.Add(Me.label25)
        Me.Controls.Add(Me.label24)
        Me.Controls.Add(Me.label23)
        Me.Controls.Add(Me.lblCoapplicantRace1Label)
        Me.Controls.Add(Me.lblApplicantRace1Label)
        Me.Controls.Add(Me.lblCoapplicantRace5Label)
        Me.Controls.Add(Me.lblCoapplicantRace4Label)
        Me.Controls.Add(Me.lblCoapplicantRace3Label)
        Me.Controls.Add(Me.lblCoapplicantRace2Label)
        Me.Controls.Add(Me.lblApplicantRace5Label)
        Me.Controls.Add(Me.lblApplicantRace4Label)
        Me.Controls.Add(Me.lblApplicantRace3Label)
        Me.Controls.Add(Me.lblApplicantRace2Label)
        Me.Controls.Add(Me.label22)
        Me.Controls.Add(Me.label21)
        Me.Controls.Add(Me.label20)
        Me.Controls.Add(Me.label19)
        Me.Controls.Add(Me.label18)
        Me.Controls.Add(Me.label16)
        Me.Controls.Add(Me.label17)
        Me.Controls.Add(Me.label15)
        Me.Controls.Add(Me.label12)
        Me.Controls.Add(Me.label14)
        Me.Controls.Add(Me.label13)
        Me.Controls.Add(Me.label11)
        Me.Name = "ucSnapShotAdvancedCriteria"
        Me.Size = New System.Drawing.Size(594, 660)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblCoapplicantRace5 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace4 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace3 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace2 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace1 As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace5 As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace4 As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace3 As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace2 As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace1 As System.Windows.Forms.Label
    Friend WithEvents lblLoanTypeOperator As System.Windows.Forms.Label
    Friend WithEvents lblLoanType As System.Windows.Forms.Label
    Friend WithEvents lblPropertyType As System.Windows.Forms.Label
    Friend WithEvents lblPropertyTypeOperator As System.Windows.Forms.Label
    Friend WithEvents label15 As System.Windows.Forms.Label
    Friend WithEvents label12 As System.Windows.Forms.Label
    Friend WithEvents label14 As System.Windows.Forms.Label
    Friend WithEvents label13 As System.Windows.Forms.Label
    Friend WithEvents label11 As System.Windows.Forms.Label
    Friend WithEvents label20 As System.Windows.Forms.Label
    Friend WithEvents label19 As System.Windows.Forms.Label
    Friend WithEvents label18 As System.Windows.Forms.Label
    Friend WithEvents label16 As System.Windows.Forms.Label
    Friend WithEvents label17 As System.Windows.Forms.Label
    Friend WithEvents label22 As System.Windows.Forms.Label
    Friend WithEvents label21 As System.Windows.Forms.Label
    Friend WithEvents label27 As System.Windows.Forms.Label
    Friend WithEvents label31 As System.Windows.Forms.Label
    Friend WithEvents label30 As System.Windows.Forms.Label
    Friend WithEvents label29 As System.Windows.Forms.Label
    Friend WithEvents label28 As System.Windows.Forms.Label
    Friend WithEvents label26 As System.Windows.Forms.Label
    Friend WithEvents label25 As System.Windows.Forms.Label
    Friend WithEvents label24 As System.Windows.Forms.Label
    Friend WithEvents label23 As System.Windows.Forms.Label
    Friend WithEvents label32 As System.Windows.Forms.Label
    Friend WithEvents lblLoanPurpose As System.Windows.Forms.Label
    Friend WithEvents lblLoanPurposeOperator As System.Windows.Forms.Label
    Friend WithEvents lblOccupancy As System.Windows.Forms.Label
    Friend WithEvents lblOccupancyOperator As System.Windows.Forms.Label
    Friend WithEvents lblTract As System.Windows.Forms.Label
    Friend WithEvents lblTractOperator As System.Windows.Forms.Label
    Friend WithEvents lblActionType As System.Windows.Forms.Label
    Friend WithEvents lblActionTypeOperator As System.Windows.Forms.Label
    Friend WithEvents lblPreapprovals As System.Windows.Forms.Label
    Friend WithEvents lblPreapprovalsOperator As System.Windows.Forms.Label
    Friend WithEvents lblLoanAmount As System.Windows.Forms.Label
    Friend WithEvents lblLoanAmountOperator As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantEthnicity As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantEthnicityOperator As System.Windows.Forms.Label
    Friend WithEvents lblEditStatus As System.Windows.Forms.Label
    Friend WithEvents lblEditStatusOperator As System.Windows.Forms.Label
    Friend WithEvents lblLien As System.Windows.Forms.Label
    Friend WithEvents lblLienOperator As System.Windows.Forms.Label
    Friend WithEvents lblHOEPA As System.Windows.Forms.Label
    Friend WithEvents lblHOEPAOperator As System.Windows.Forms.Label
    Friend WithEvents lblRateSpread As System.Windows.Forms.Label
    Friend WithEvents lblRateSpreadOperator As System.Windows.Forms.Label
    Friend WithEvents lblDenialReason As System.Windows.Forms.Label
    Friend WithEvents lblDenialReasonOperator As System.Windows.Forms.Label
    Friend WithEvents lblPurchaserType As System.Windows.Forms.Label
    Friend WithEvents lblPurchaserTypeOperator As System.Windows.Forms.Label
    Friend WithEvents lblApplicantIncome As System.Windows.Forms.Label
    Friend WithEvents lblApplicantIncomeOperator As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantSex As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantSexOperator As System.Windows.Forms.Label
    Friend WithEvents lblApplicantSex As System.Windows.Forms.Label
    Friend WithEvents lblApplicantSexOperator As System.Windows.Forms.Label
    Friend WithEvents lblApplicationDatePre2004Operator As System.Windows.Forms.Label
    Friend WithEvents lblApplicantEthnicity As System.Windows.Forms.Label
    Friend WithEvents lblApplicantEthnicityOperator As System.Windows.Forms.Label
    Friend WithEvents lblApplicationDatePre2004 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace1Label As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace1Label As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace5Label As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace4Label As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace3Label As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace2Label As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace5Label As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace4Label As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace3Label As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace2Label As System.Windows.Forms.Label

End Class
