<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLarSearch
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblTotalCount As System.Windows.Forms.Label
    Friend WithEvents lblRetrieved As System.Windows.Forms.Label
    Friend WithEvents lblMaxCount As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle2 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle4 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.lblTotalCount = New System.Windows.Forms.Label
        Me.lblRetrieved = New System.Windows.Forms.Label
        Me.lblMaxCount = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.dgLAR = New Syncfusion.Windows.Forms.Grid.GridDataBoundGrid
        Me.sequence = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.year = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.respid = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.agycd = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.loan_type = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.property_type = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.loan_purpose = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.occupancy = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.loan_amount = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.preapprovals = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.action_type = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.msa_code = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.state_code = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.county_code = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.tract_code = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.applicant_ethnicity = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.co_applicant_ethnicity = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.applicant_race_1 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.applicant_race_2 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.applicant_race_3 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.applicant_race_4 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.applicant_race_5 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.co_applicant_race_1 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.co_applicant_race_2 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.co_applicant_race_3 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.co_applicant_race_4 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.co_applicant_race_5 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.applicant_sex = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.co_applicant_sex = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.applicant_income = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.purchaser_type = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.denial_reason_1 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.denial_reason_2 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.denial_reason_3 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.rate_spread = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.HOEPA_status = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.lien_status = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.edit_status = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.population = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.minority_population_percent = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.median_income = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.tract_msa_income_percent = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.owner_occ_units = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.owner_occ_1_to_4_family = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.app_date_pre_2004 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.TabControlAdvLAR = New Syncfusion.Windows.Forms.Tools.TabControlAdv
        Me.TabPageSearch = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.btnInstSearch = New System.Windows.Forms.Button
        Me.lblSnapShot = New System.Windows.Forms.Label
        Me.pnlAdvancedSearch = New System.Windows.Forms.Panel
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnExport = New System.Windows.Forms.Button
        Me.btnDisplayLAR = New System.Windows.Forms.Button
        Me.btnLoadSnapshot = New System.Windows.Forms.Button
        Me.btnSaveSnapshot = New System.Windows.Forms.Button
        Me.btnAdvanced = New System.Windows.Forms.Button
        Me.pnlSearch = New System.Windows.Forms.Panel
        Me.TabPageDetail = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.rptViewer = New DataDynamics.ActiveReports.Viewer.Viewer
        CType(Me.dgLAR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TabControlAdvLAR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlAdvLAR.SuspendLayout()
        Me.TabPageSearch.SuspendLayout()
        Me.TabPageDetail.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTotalCount
        '
        Me.lblTotalCount.AccessibleDescription = "Total Record Count label displays the total record count based on the search crite" & _
            "ria entered"
        Me.lblTotalCount.AccessibleName = "Total Record Count label"
        Me.lblTotalCount.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTotalCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotalCount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTotalCount.Location = New System.Drawing.Point(0, 530)
        Me.lblTotalCount.Name = "lblTotalCount"
        Me.lblTotalCount.Size = New System.Drawing.Size(192, 18)
        Me.lblTotalCount.TabIndex = 3
        '
        'lblRetrieved
        '
        Me.lblRetrieved.AccessibleDescription = "Total Records Retrieved in LAR Results grid"
        Me.lblRetrieved.AccessibleName = "Total Records Retrieved"
        Me.lblRetrieved.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblRetrieved.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRetrieved.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRetrieved.Location = New System.Drawing.Point(192, 530)
        Me.lblRetrieved.Name = "lblRetrieved"
        Me.lblRetrieved.Size = New System.Drawing.Size(192, 18)
        Me.lblRetrieved.TabIndex = 4
        '
        'lblMaxCount
        '
        Me.lblMaxCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMaxCount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMaxCount.Location = New System.Drawing.Point(384, 530)
        Me.lblMaxCount.Name = "lblMaxCount"
        Me.lblMaxCount.Size = New System.Drawing.Size(192, 18)
        Me.lblMaxCount.TabIndex = 5
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Location = New System.Drawing.Point(576, 530)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(240, 18)
        Me.lblStatus.TabIndex = 0
        '
        'dgLAR
        '
        Me.dgLAR.AccessibilityEnabled = True
        Me.dgLAR.AccessibleDescription = "LAR Search results grid displays the results of a LAR search"
        Me.dgLAR.AccessibleName = "LAR Search results grid"
        Me.dgLAR.AllowDragSelectedCols = True
        Me.dgLAR.AllowResizeToFit = False
        Me.dgLAR.AllowSelection = CType(237, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.dgLAR.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgLAR.BackColor = System.Drawing.Color.White
        GridBaseStyle1.Name = "Column Header"
        GridBaseStyle1.StyleInfo.AutoSize = False
        GridBaseStyle1.StyleInfo.BaseStyle = "Header"
        GridBaseStyle1.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle1.StyleInfo.Enabled = False
        GridBaseStyle1.StyleInfo.Font.Bold = False
        GridBaseStyle1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridBaseStyle1.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Silver)
        GridBaseStyle1.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Top
        GridBaseStyle2.Name = "Header"
        GridBaseStyle2.StyleInfo.AutoSize = False
        GridBaseStyle2.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.CellType = "Header"
        GridBaseStyle2.StyleInfo.Font.Bold = True
        GridBaseStyle2.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
        GridBaseStyle2.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle3.Name = "Row Header"
        GridBaseStyle3.StyleInfo.BaseStyle = "Header"
        GridBaseStyle3.StyleInfo.CellType = "RowHeaderCell"
        GridBaseStyle3.StyleInfo.Enabled = True
        GridBaseStyle3.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        GridBaseStyle4.Name = "Standard"
        GridBaseStyle4.StyleInfo.CheckBoxOptions.CheckedValue = "True"
        GridBaseStyle4.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
        GridBaseStyle4.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        GridBaseStyle4.StyleInfo.ReadOnly = True
        Me.dgLAR.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle1, GridBaseStyle2, GridBaseStyle3, GridBaseStyle4})
        Me.dgLAR.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgLAR.ControllerOptions = CType(81, Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.dgLAR.DataMember = ""
        Me.dgLAR.EnableAddNew = False
        Me.dgLAR.EnableEdit = False
        Me.dgLAR.EnableRemove = False
        Me.dgLAR.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.dgLAR.GridBoundColumns.AddRange(New Syncfusion.Windows.Forms.Grid.GridBoundColumn() {Me.sequence, Me.year, Me.respid, Me.agycd, Me.loan_type, Me.property_type, Me.loan_purpose, Me.occupancy, Me.loan_amount, Me.preapprovals, Me.action_type, Me.msa_code, Me.state_code, Me.county_code, Me.tract_code, Me.applicant_ethnicity, Me.co_applicant_ethnicity, Me.applicant_race_1, Me.applicant_race_2, Me.applicant_race_3, Me.applicant_race_4, Me.applicant_race_5, Me.co_applicant_race_1, Me.co_applicant_race_2, Me.co_applicant_race_3, Me.co_applicant_race_4, Me.co_applicant_race_5, Me.applicant_sex, Me.co_applicant_sex, Me.applicant_income, Me.purchaser_type, Me.denial_reason_1, Me.denial_reason_2, Me.denial_reason_3, Me.rate_spread, Me.HOEPA_status, Me.lien_status, Me.edit_status, Me.population, Me.minority_population_percent, Me.median_income, Me.tract_msa_income_percent, Me.owner_occ_units, Me.owner_occ_1_to_4_family, Me.app_date_pre_2004})
        Me.dgLAR.HScrollPixel = True
        Me.dgLAR.ListBoxSelectionMode = System.Windows.Forms.SelectionMode.One
        Me.dgLAR.Location = New System.Drawing.Point(0, 286)
        Me.dgLAR.MinResizeColSize = 5
        Me.dgLAR.Name = "dgLAR"
        Me.dgLAR.OptimizeInsertRemoveCells = True
        Me.dgLAR.Properties.BackgroundColor = System.Drawing.Color.White
        Me.dgLAR.Properties.MarkColHeader = False
        Me.dgLAR.Properties.MarkRowHeader = False
        Me.dgLAR.Properties.PrintRowHeader = False
        Me.dgLAR.Properties.RowHeaders = False
        Me.dgLAR.ResizeRowsBehavior = Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None
        Me.dgLAR.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GlobalCellBorder
        Me.dgLAR.Size = New System.Drawing.Size(816, 244)
        Me.dgLAR.SmartSizeBox = False
        Me.dgLAR.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.None
        Me.dgLAR.TabIndex = 1
        GridStyleInfo1.AutoSize = False
        GridStyleInfo1.BaseStyle = "Standard"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Arial"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.25!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        GridStyleInfo1.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridStyleInfo1.ReadOnly = True
        Me.dgLAR.TableStyle = GridStyleInfo1
        Me.dgLAR.Text = "Lar Search"
        Me.dgLAR.UseListChangedEvent = True
        '
        'sequence
        '
        Me.sequence.HeaderText = "Sequence"
        Me.sequence.MappingName = "sequence"
        Me.sequence.ReadOnly = True
        Me.sequence.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'year
        '
        Me.year.HeaderText = "Year"
        Me.year.MappingName = "year"
        Me.year.ReadOnly = True
        Me.year.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'respid
        '
        Me.respid.HeaderText = "Respondent ID"
        Me.respid.MappingName = "respid"
        Me.respid.ReadOnly = True
        Me.respid.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'agycd
        '
        Me.agycd.HeaderText = "Agency"
        Me.agycd.MappingName = "agycd"
        Me.agycd.ReadOnly = True
        Me.agycd.StyleInfo.CellValueType = GetType(String)
        '
        'loan_type
        '
        Me.loan_type.HeaderText = "Loan Type"
        Me.loan_type.MappingName = "loan_type"
        Me.loan_type.ReadOnly = True
        Me.loan_type.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'property_type
        '
        Me.property_type.HeaderText = "Property Type"
        Me.property_type.MappingName = "property_type"
        Me.property_type.ReadOnly = True
        Me.property_type.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'loan_purpose
        '
        Me.loan_purpose.HeaderText = "Loan Purpose"
        Me.loan_purpose.MappingName = "loan_purpose"
        Me.loan_purpose.ReadOnly = True
        Me.loan_purpose.StyleInfo.CellValueType = GetType(String)
        Me.loan_purpose.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'occupancy
        '
        Me.occupancy.HeaderText = "Occupancy"
        Me.occupancy.MappingName = "occupancy"
        Me.occupancy.ReadOnly = True
        Me.occupancy.StyleInfo.CellValueType = GetType(String)
        Me.occupancy.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'loan_amount
        '
        Me.loan_amount.HeaderText = "Loan Amount (000s)"
        Me.loan_amount.MappingName = "loan_amount"
        Me.loan_amount.ReadOnly = True
        Me.loan_amount.StyleInfo.CellValueType = GetType(String)
        Me.loan_amount.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'preapprovals
        '
        Me.preapprovals.HeaderText = "Preapproval"
        Me.preapprovals.MappingName = "preapprovals"
        Me.preapprovals.ReadOnly = True
        Me.preapprovals.StyleInfo.CellValueType = GetType(String)
        Me.preapprovals.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'action_type
        '
        Me.action_type.HeaderText = "Action Type"
        Me.action_type.MappingName = "action_type"
        Me.action_type.ReadOnly = True
        Me.action_type.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'msa_code
        '
        Me.msa_code.HeaderText = "MSA/MD"
        Me.msa_code.MappingName = "msa_code"
        Me.msa_code.ReadOnly = True
        Me.msa_code.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'state_code
        '
        Me.state_code.HeaderText = "State"
        Me.state_code.MappingName = "state_code"
        Me.state_code.ReadOnly = True
        Me.state_code.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'county_code
        '
        Me.county_code.HeaderText = "County"
        Me.county_code.MappingName = "county_code"
        Me.county_code.ReadOnly = True
        Me.county_code.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'tract_code
        '
        Me.tract_code.HeaderText = "Census Tract #"
        Me.tract_code.MappingName = "tract_code"
        Me.tract_code.ReadOnly = True
        Me.tract_code.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'applicant_ethnicity
        '
        Me.applicant_ethnicity.HeaderText = "Applicant Ethnicity"
        Me.applicant_ethnicity.MappingName = "applicant_ethnicity"
        Me.applicant_ethnicity.ReadOnly = True
        Me.applicant_ethnicity.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'co_applicant_ethnicity
        '
        Me.co_applicant_ethnicity.HeaderText = "Co Applicant Ethnicity"
        Me.co_applicant_ethnicity.MappingName = "co_applicant_ethnicity"
        Me.co_applicant_ethnicity.ReadOnly = True
        Me.co_applicant_ethnicity.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'applicant_race_1
        '
        Me.applicant_race_1.HeaderText = "Applicant Race 1"
        Me.applicant_race_1.MappingName = "applicant_race_1"
        Me.applicant_race_1.ReadOnly = True
        Me.applicant_race_1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'applicant_race_2
        '
        Me.applicant_race_2.HeaderText = "Applicant Race 2"
        Me.applicant_race_2.MappingName = "applicant_race_2"
        Me.applicant_race_2.ReadOnly = True
        Me.applicant_race_2.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'applicant_race_3
        '
        Me.applicant_race_3.HeaderText = "Applicant Race 3"
        Me.applicant_race_3.MappingName = "applicant_race_3"
        Me.applicant_race_3.ReadOnly = True
        Me.applicant_race_3.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'applicant_race_4
        '
        Me.applicant_race_4.HeaderText = "Applicant Race 4"
        Me.applicant_race_4.MappingName = "applicant_race_4"
        Me.applicant_race_4.ReadOnly = True
        Me.applicant_race_4.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'applicant_race_5
        '
        Me.applicant_race_5.HeaderText = "Applicant Race 5"
        Me.applicant_race_5.MappingName = "applicant_race_5"
        Me.applicant_race_5.ReadOnly = True
        Me.applicant_race_5.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'co_applicant_race_1
        '
        Me.co_applicant_race_1.HeaderText = "Co Applicant Race 1"
        Me.co_applicant_race_1.MappingName = "co_applicant_race_1"
        Me.co_applicant_race_1.ReadOnly = True
        Me.co_applicant_race_1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'co_applicant_race_2
        '
        Me.co_applicant_race_2.HeaderText = "Co Applicant Race 2"
        Me.co_applicant_race_2.MappingName = "co_applicant_race_2"
        Me.co_applicant_race_2.ReadOnly = True
        Me.co_applicant_race_2.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'co_applicant_race_3
        '
        Me.co_applicant_race_3.HeaderText = "Co Applicant Race 3"
        Me.co_applicant_race_3.MappingName = "co_applicant_race_3"
        Me.co_applicant_race_3.ReadOnly = True
        Me.co_applicant_race_3.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'co_applicant_race_4
        '
        Me.co_applicant_race_4.HeaderText = "Co Applicant Race 4"
        Me.co_applicant_race_4.MappingName = "co_applicant_race_4"
        Me.co_applicant_race_4.ReadOnly = True
        Me.co_applicant_race_4.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'co_applicant_race_5
        '
        Me.co_applicant_race_5.HeaderText = "Co Applicant Race 5"
        Me.co_applicant_race_5.MappingName = "co_applicant_race_5"
        Me.co_applicant_race_5.ReadOnly = True
        Me.co_applicant_race_5.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'applicant_sex
        '
        Me.applicant_sex.HeaderText = "Applicant Sex"
        Me.applicant_sex.MappingName = "applicant_sex"
        Me.applicant_sex.ReadOnly = True
        Me.applicant_sex.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'co_applicant_sex
        '
        Me.co_applicant_sex.HeaderText = "Co Applicant Sex"
        Me.co_applicant_sex.MappingName = "co_applicant_sex"
        Me.co_applicant_sex.ReadOnly = True
        Me.co_applicant_sex.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'applicant_income
        '
        Me.applicant_income.HeaderText = "Applicant Income (000s)"
        Me.applicant_income.MappingName = "applicant_income"
        Me.applicant_income.ReadOnly = True
        Me.applicant_income.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'purchaser_type
        '
        Me.purchaser_type.HeaderText = "Purchaser Type"
        Me.purchaser_type.MappingName = "purchaser_type"
        Me.purchaser_type.ReadOnly = True
        Me.purchaser_type.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'denial_reason_1
        '
        Me.denial_reason_1.HeaderText = "Denial Reason 1"
        Me.denial_reason_1.MappingName = "denial_reason_1"
        Me.denial_reason_1.ReadOnly = True
        Me.denial_reason_1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'denial_reason_2
        '
        Me.denial_reason_2.HeaderText = "Denial Reason 2"
        Me.denial_reason_2.MappingName = "denial_reason_2"
        Me.denial_reason_2.ReadOnly = True
        Me.denial_reason_2.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'denial_reason_3
        '
        Me.denial_reason_3.HeaderText = "Denial Reason 3"
        Me.denial_reason_3.MappingName = "denial_reason_3"
        Me.denial_reason_3.ReadOnly = True
        Me.denial_reason_3.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'rate_spread
        '
        Me.rate_spread.HeaderText = "Rate Spread"
        Me.rate_spread.MappingName = "rate_spread"
        Me.rate_spread.ReadOnly = True
        Me.rate_spread.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'HOEPA_status
        '
        Me.HOEPA_status.HeaderText = "HOEPA Status"
        Me.HOEPA_status.MappingName = "HOEPA_status"
        Me.HOEPA_status.ReadOnly = True
        Me.HOEPA_status.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'lien_status
        '
        Me.lien_status.HeaderText = "Lien Status"
        Me.lien_status.MappingName = "lien_status"
        Me.lien_status.ReadOnly = True
        Me.lien_status.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'edit_status
        '
        Me.edit_status.HeaderText = "Edit Status"
        Me.edit_status.MappingName = "edit_status"
        Me.edit_status.ReadOnly = True
        Me.edit_status.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'population
        '
        Me.population.HeaderText = "Population"
        Me.population.MappingName = "population"
        Me.population.ReadOnly = True
        Me.population.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'minority_population_percent
        '
        Me.minority_population_percent.HeaderText = "Minority Population %"
        Me.minority_population_percent.MappingName = "minority_population_percent"
        Me.minority_population_percent.ReadOnly = True
        Me.minority_population_percent.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'median_income
        '
        Me.median_income.HeaderText = "HUD Median Family Income"
        Me.median_income.MappingName = "median_income"
        Me.median_income.ReadOnly = True
        Me.median_income.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'tract_msa_income_percent
        '
        Me.tract_msa_income_percent.HeaderText = "Tract to MSA/MD Income %"
        Me.tract_msa_income_percent.MappingName = "tract_msa_income_percent"
        Me.tract_msa_income_percent.ReadOnly = True
        Me.tract_msa_income_percent.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'owner_occ_units
        '
        Me.owner_occ_units.HeaderText = "Number of Owner Occupied Units"
        Me.owner_occ_units.MappingName = "owner_occ_units"
        Me.owner_occ_units.ReadOnly = True
        Me.owner_occ_units.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'owner_occ_1_to_4_family
        '
        Me.owner_occ_1_to_4_family.HeaderText = "Number of 1 to 4 Family Units"
        Me.owner_occ_1_to_4_family.MappingName = "owner_occ_1_to_4_family"
        Me.owner_occ_1_to_4_family.ReadOnly = True
        Me.owner_occ_1_to_4_family.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'app_date_pre_2004
        '
        Me.app_date_pre_2004.HeaderText = "Application Date Indicator"
        Me.app_date_pre_2004.MappingName = "app_date_pre_2004"
        Me.app_date_pre_2004.ReadOnly = True
        Me.app_date_pre_2004.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        '
        'TabControlAdvLAR
        '
        Me.TabControlAdvLAR.AccessibleDescription = "LAR Search tab pages contain the LAR search criteria and loan detail"
        Me.TabControlAdvLAR.AccessibleName = "LAR Search tab pages"
        Me.TabControlAdvLAR.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTabList
        Me.TabControlAdvLAR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControlAdvLAR.Controls.Add(Me.TabPageSearch)
        Me.TabControlAdvLAR.Controls.Add(Me.TabPageDetail)
        Me.TabControlAdvLAR.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControlAdvLAR.Location = New System.Drawing.Point(0, 0)
        Me.TabControlAdvLAR.Name = "TabControlAdvLAR"
        Me.TabControlAdvLAR.Size = New System.Drawing.Size(816, 288)
        Me.TabControlAdvLAR.TabIndex = 0
        '
        'TabPageSearch
        '
        Me.TabPageSearch.AccessibleDescription = "LAR Search tab page "
        Me.TabPageSearch.AccessibleName = "LAR Search tab page"
        Me.TabPageSearch.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageSearch.Controls.Add(Me.btnInstSearch)
        Me.TabPageSearch.Controls.Add(Me.lblSnapShot)
        Me.TabPageSearch.Controls.Add(Me.pnlAdvancedSearch)
        Me.TabPageSearch.Controls.Add(Me.btnReset)
        Me.TabPageSearch.Controls.Add(Me.btnExport)
        Me.TabPageSearch.Controls.Add(Me.btnDisplayLAR)
        Me.TabPageSearch.Controls.Add(Me.btnLoadSnapshot)
        Me.TabPageSearch.Controls.Add(Me.btnSaveSnapshot)
        Me.TabPageSearch.Controls.Add(Me.btnAdvanced)
        Me.TabPageSearch.Controls.Add(Me.pnlSearch)
        Me.TabPageSearch.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageSearch.Image = Nothing
        Me.TabPageSearch.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageSearch.Location = New System.Drawing.Point(1, 28)
        Me.TabPageSearch.Name = "TabPageSearch"
        Me.TabPageSearch.Size = New System.Drawing.Size(813, 258)
        Me.TabPageSearch.TabIndex = 1
        Me.TabPageSearch.Text = "Search"
        Me.TabPageSearch.ThemesEnabled = False
        '
        'btnInstSearch
        '
        Me.btnInstSearch.AccessibleDescription = "Institution Search button"
        Me.btnInstSearch.AccessibleName = "Institution Search button"
        Me.btnInstSearch.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnInstSearch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInstSearch.Location = New System.Drawing.Point(656, 32)
        Me.btnInstSearch.Name = "btnInstSearch"
        Me.btnInstSearch.Size = New System.Drawing.Size(128, 20)
        Me.btnInstSearch.TabIndex = 3
        Me.btnInstSearch.Text = "&Institution Search"
        '
        'lblSnapShot
        '
        Me.lblSnapShot.AccessibleDescription = "Snapshot in Effect label"
        Me.lblSnapShot.AccessibleName = "Snapshot in Effect label"
        Me.lblSnapShot.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblSnapShot.Font = New System.Drawing.Font("Arial", 9.75!, CType(((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic) _
                        Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSnapShot.ForeColor = System.Drawing.Color.Maroon
        Me.lblSnapShot.Location = New System.Drawing.Point(656, 8)
        Me.lblSnapShot.Name = "lblSnapShot"
        Me.lblSnapShot.Size = New System.Drawing.Size(128, 23)
        Me.lblSnapShot.TabIndex = 2
        Me.lblSnapShot.Text = "Snapshot in Effect"
        Me.lblSnapShot.Visible = False
        '
        'pnlAdvancedSearch
        '
        Me.pnlAdvancedSearch.AccessibleDescription = "Advanced search criteria panel"
        Me.pnlAdvancedSearch.AccessibleName = "Advanced search criteria panel"
        Me.pnlAdvancedSearch.AutoScroll = True
        Me.pnlAdvancedSearch.BackColor = System.Drawing.Color.Silver
        Me.pnlAdvancedSearch.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlAdvancedSearch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAdvancedSearch.Location = New System.Drawing.Point(8, 128)
        Me.pnlAdvancedSearch.Name = "pnlAdvancedSearch"
        Me.pnlAdvancedSearch.Size = New System.Drawing.Size(608, 125)
        Me.pnlAdvancedSearch.TabIndex = 1
        '
        'btnReset
        '
        Me.btnReset.AccessibleDescription = "Reset button resets the LAR search screen"
        Me.btnReset.AccessibleName = "Reset button"
        Me.btnReset.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.Location = New System.Drawing.Point(656, 216)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(128, 20)
        Me.btnReset.TabIndex = 9
        Me.btnReset.Text = "Rese&t"
        '
        'btnExport
        '
        Me.btnExport.AccessibleDescription = "Export button"
        Me.btnExport.AccessibleName = "Export button"
        Me.btnExport.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnExport.Enabled = False
        Me.btnExport.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExport.Location = New System.Drawing.Point(656, 184)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(128, 20)
        Me.btnExport.TabIndex = 8
        Me.btnExport.Text = "&Export"
        '
        'btnDisplayLAR
        '
        Me.btnDisplayLAR.AccessibleDescription = "Display LAR button"
        Me.btnDisplayLAR.AccessibleName = "Display LAR button"
        Me.btnDisplayLAR.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnDisplayLAR.Enabled = False
        Me.btnDisplayLAR.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDisplayLAR.Location = New System.Drawing.Point(656, 152)
        Me.btnDisplayLAR.Name = "btnDisplayLAR"
        Me.btnDisplayLAR.Size = New System.Drawing.Size(128, 20)
        Me.btnDisplayLAR.TabIndex = 7
        Me.btnDisplayLAR.Text = "&Display LAR"
        '
        'btnLoadSnapshot
        '
        Me.btnLoadSnapshot.AccessibleDescription = "Load snapshot button"
        Me.btnLoadSnapshot.AccessibleName = "Load snapshot button"
        Me.btnLoadSnapshot.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnLoadSnapshot.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLoadSnapshot.Location = New System.Drawing.Point(656, 120)
        Me.btnLoadSnapshot.Name = "btnLoadSnapshot"
        Me.btnLoadSnapshot.Size = New System.Drawing.Size(128, 20)
        Me.btnLoadSnapshot.TabIndex = 6
        Me.btnLoadSnapshot.Text = "&Load Snapshot"
        '
        'btnSaveSnapshot
        '
        Me.btnSaveSnapshot.AccessibleDescription = "Save snapshot button"
        Me.btnSaveSnapshot.AccessibleName = "Save snapshot button"
        Me.btnSaveSnapshot.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnSaveSnapshot.Enabled = False
        Me.btnSaveSnapshot.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveSnapshot.Location = New System.Drawing.Point(656, 96)
        Me.btnSaveSnapshot.Name = "btnSaveSnapshot"
        Me.btnSaveSnapshot.Size = New System.Drawing.Size(128, 20)
        Me.btnSaveSnapshot.TabIndex = 5
        Me.btnSaveSnapshot.Text = "&Save Snapshot"
        '
        'btnAdvanced
        '
        Me.btnAdvanced.AccessibleDescription = "Advanced button displays the advanced criteria"
        Me.btnAdvanced.AccessibleName = "Advanced button"
        Me.btnAdvanced.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnAdvanced.Enabled = False
        Me.btnAdvanced.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAdvanced.Location = New System.Drawing.Point(656, 64)
        Me.btnAdvanced.Name = "btnAdvanced"
        Me.btnAdvanced.Size = New System.Drawing.Size(128, 20)
        Me.btnAdvanced.TabIndex = 4
        Me.btnAdvanced.Text = "&Advanced"
        '
        'pnlSearch
        '
        Me.pnlSearch.AccessibleDescription = "Main search criteria panel contains the main search criteria"
        Me.pnlSearch.AccessibleName = "Main search criteria panel"
        Me.pnlSearch.BackColor = System.Drawing.Color.Silver
        Me.pnlSearch.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlSearch.Location = New System.Drawing.Point(8, 8)
        Me.pnlSearch.Name = "pnlSearch"
        Me.pnlSearch.Size = New System.Drawing.Size(608, 116)
        Me.pnlSearch.TabIndex = 0
        '
        'TabPageDetail
        '
        Me.TabPageDetail.AccessibleDescription = "Loan Detail tab page"
        Me.TabPageDetail.AccessibleName = "Loan Detail tab page"
        Me.TabPageDetail.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageDetail.Controls.Add(Me.rptViewer)
        Me.TabPageDetail.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageDetail.Image = Nothing
        Me.TabPageDetail.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageDetail.Location = New System.Drawing.Point(1, 28)
        Me.TabPageDetail.Name = "TabPageDetail"
        Me.TabPageDetail.Size = New System.Drawing.Size(813, 258)
        Me.TabPageDetail.TabEnabled = False
        Me.TabPageDetail.TabFont = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageDetail.TabIndex = 1
        Me.TabPageDetail.Text = "Loan Application Detail"
        Me.TabPageDetail.ThemesEnabled = False
        '
        'rptViewer
        '
        Me.rptViewer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptViewer.AutoScroll = True
        Me.rptViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewer.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewer.Location = New System.Drawing.Point(8, 8)
        Me.rptViewer.Name = "rptViewer"
        Me.rptViewer.ReportViewer.AllowSplitter = False
        Me.rptViewer.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewer.ReportViewer.CurrentPage = 0
        Me.rptViewer.ReportViewer.MultiplePageCols = 1
        Me.rptViewer.ReportViewer.MultiplePageRows = 1
        Me.rptViewer.ReportViewer.RulerVisible = False
        Me.rptViewer.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewer.Size = New System.Drawing.Size(800, 249)
        Me.rptViewer.TabIndex = 0
        Me.rptViewer.TableOfContents.Text = "Contents"
        Me.rptViewer.TableOfContents.Width = 200
        Me.rptViewer.TabTitleLength = 35
        Me.rptViewer.Toolbar.DisplayToolTips = False
        Me.rptViewer.Toolbar.Font = CType(New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte)), System.Drawing.Font)
        Me.rptViewer.Toolbar.Visible = False
        '
        'frmLarSearch
        '
        Me.AcceptButton = Me.btnDisplayLAR
        Me.AccessibleDescription = "Main LAR search screen"
        Me.AccessibleName = "Main LAR search screen"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Document
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(816, 551)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControlAdvLAR)
        Me.Controls.Add(Me.dgLAR)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblMaxCount)
        Me.Controls.Add(Me.lblRetrieved)
        Me.Controls.Add(Me.lblTotalCount)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLarSearch"
        CType(Me.dgLAR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabControlAdvLAR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlAdvLAR.ResumeLayout(False)
        Me.TabPageSearch.ResumeLayout(False)
        Me.TabPageDetail.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgLAR As Syncfusion.Windows.Forms.Grid.GridDataBoundGrid
    Friend WithEvents sequence As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents year As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents loan_type As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents respid As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents property_type As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents loan_purpose As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents occupancy As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents loan_amount As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents preapprovals As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents action_type As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents msa_code As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents state_code As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents county_code As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents tract_code As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents applicant_ethnicity As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents co_applicant_ethnicity As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents applicant_race_1 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents applicant_race_2 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents applicant_race_3 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents applicant_race_4 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents applicant_race_5 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents co_applicant_race_1 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents co_applicant_race_2 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents co_applicant_race_3 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents co_applicant_race_4 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents co_applicant_race_5 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents applicant_sex As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents co_applicant_sex As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents applicant_income As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents purchaser_type As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents denial_reason_1 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents denial_reason_2 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents denial_reason_3 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents rate_spread As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents HOEPA_status As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents lien_status As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents edit_status As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents population As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents minority_population_percent As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents median_income As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents tract_msa_income_percent As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents owner_occ_units As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents owner_occ_1_to_4_family As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents app_date_pre_2004 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents TabControlAdvLAR As Syncfusion.Windows.Forms.Tools.TabControlAdv
    Friend WithEvents TabPageSearch As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents btnInstSearch As System.Windows.Forms.Button
    Friend WithEvents lblSnapShot As System.Windows.Forms.Label
    Friend WithEvents pnlAdvancedSearch As System.Windows.Forms.Panel
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnDisplayLAR As System.Windows.Forms.Button
    Friend WithEvents btnLoadSnapshot As System.Windows.Forms.Button
    Friend WithEvents btnSaveSnapshot As System.Windows.Forms.Button
    Friend WithEvents btnAdvanced As System.Windows.Forms.Button
    Friend WithEvents pnlSearch As System.Windows.Forms.Panel
    Friend WithEvents TabPageDetail As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents rptViewer As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents agycd As Syncfusion.Windows.Forms.Grid.GridBoundColumn
End Class
