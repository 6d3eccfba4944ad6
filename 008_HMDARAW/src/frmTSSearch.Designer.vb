Partial Class frmTSSearch
    Inherits System.Windows.Forms.Form

    'Overrides dispose so it can clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents GridBoundColumn1 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents GridBoundColumn3 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents GridBoundColumn2 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents GridBoundColumn4 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents GridBoundColumn5 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents GridBoundColumn6 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents GridBoundColumn7 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents GridBoundColumn8 As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents rbtnByRssdTopHolder As System.Windows.Forms.RadioButton
    Friend WithEvents respondent_rssdid As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents respondent_fips As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents parent_rssdid As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents topholder_rssdid As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents topholder_name As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents topholder_city As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents topholder_state As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents topholder_country As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents lblRSSDIDValue As System.Windows.Forms.Label
    Friend WithEvents lblRSSDID As System.Windows.Forms.Label
    Friend WithEvents cm As System.Windows.Forms.CurrencyManager
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents rbtnInstitutionName As System.Windows.Forms.RadioButton
    Friend WithEvents pnlSearch As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnLarSearch As System.Windows.Forms.Button
    Friend WithEvents btnPrintInstDetail As System.Windows.Forms.Button
    Friend WithEvents btnMSAOffices As System.Windows.Forms.Button
    Friend WithEvents dgInstitution As Syncfusion.Windows.Forms.Grid.GridDataBoundGrid
    Friend WithEvents respid As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents agycd As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents ts_name As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents ts_address As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents ts_city As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents ts_state As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents ts_zip As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents ts_tax_id As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents panel_assets As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents panel_other_lender As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents rbtnHomeOfficeLocation As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnByOtherDetails As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnByLoanLocation As System.Windows.Forms.RadioButton
    Friend WithEvents DsPanelTS1 As HMDARAW.dsPanelTS
    Friend WithEvents parent_name As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents parent_address As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents parent_city As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents parent_state As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents parent_zip As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents lblTSCount As System.Windows.Forms.Label
    Friend WithEvents lblLARCount As System.Windows.Forms.Label
    Friend WithEvents dvPanelTS1 As System.Data.DataView
    Friend WithEvents lblRID As System.Windows.Forms.Label
    Friend WithEvents lblRIDValue As System.Windows.Forms.Label
    Friend WithEvents pnlInstDetail As System.Windows.Forms.Panel
    Friend WithEvents gboxTransmittalInfomation As System.Windows.Forms.GroupBox
    Friend WithEvents gboxPanelInformation As System.Windows.Forms.GroupBox
    Friend WithEvents lblAgency As System.Windows.Forms.Label
    Friend WithEvents lblAgencyValue As System.Windows.Forms.Label
    Friend WithEvents lblInstType As System.Windows.Forms.Label
    Friend WithEvents lblInstTypeValue As System.Windows.Forms.Label
    Friend WithEvents lblPanelName As System.Windows.Forms.Label
    Friend WithEvents lblPanelRegion As System.Windows.Forms.Label
    Friend WithEvents lblPanelAssets As System.Windows.Forms.Label
    Friend WithEvents lblPanelCityState As System.Windows.Forms.Label
    Friend WithEvents lblPanelNameValue As System.Windows.Forms.Label
    Friend WithEvents lblTransmittalNameValue As System.Windows.Forms.Label
    Friend WithEvents lblTransmittalName As System.Windows.Forms.Label
    Friend WithEvents lblTransmittalTaxIDValue As System.Windows.Forms.Label
    Friend WithEvents lblTransmittalTaxID As System.Windows.Forms.Label
    Friend WithEvents lblPanelAssetsValue As System.Windows.Forms.Label
    Friend WithEvents lblPanelRegionValue As System.Windows.Forms.Label
    Friend WithEvents lblPanelCityStateValue As System.Windows.Forms.Label
    Friend WithEvents lblTransmittalAddressValue As System.Windows.Forms.Label
    Friend WithEvents lblTransmittalAddress As System.Windows.Forms.Label
    Friend WithEvents lblTransmittalCityStateZipValue As System.Windows.Forms.Label
    Friend WithEvents lblValidityEditValue As System.Windows.Forms.Label
    Friend WithEvents lblValidityEdit As System.Windows.Forms.Label


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle2 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle4 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbtnByRssdTopHolder = New System.Windows.Forms.RadioButton
        Me.rbtnByLoanLocation = New System.Windows.Forms.RadioButton
        Me.rbtnHomeOfficeLocation = New System.Windows.Forms.RadioButton
        Me.rbtnInstitutionName = New System.Windows.Forms.RadioButton
        Me.rbtnByOtherDetails = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.pnlSearch = New System.Windows.Forms.Panel
        Me.btnSearch = New System.Windows.Forms.Button
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnLarSearch = New System.Windows.Forms.Button
        Me.btnPrintInstDetail = New System.Windows.Forms.Button
        Me.btnMSAOffices = New System.Windows.Forms.Button
        Me.dgInstitution = New Syncfusion.Windows.Forms.Grid.GridDataBoundGrid
        Me.dvPanelTS1 = New System.Data.DataView
        Me.DsPanelTS1 = New HMDARAW.dsPanelTS
        Me.agycd = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.respid = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.respondent_rssdid = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.ts_name = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.ts_address = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.ts_city = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.ts_state = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.respondent_fips = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.ts_zip = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.ts_tax_id = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.parent_rssdid = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.parent_name = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.parent_address = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.parent_city = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.parent_state = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.parent_zip = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.panel_assets = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.panel_other_lender = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.topholder_rssdid = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.topholder_name = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.topholder_city = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.topholder_state = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.topholder_country = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.lblTSCount = New System.Windows.Forms.Label
        Me.lblLARCount = New System.Windows.Forms.Label
        Me.lblRID = New System.Windows.Forms.Label
        Me.lblRIDValue = New System.Windows.Forms.Label
        Me.pnlInstDetail = New System.Windows.Forms.Panel
        Me.lblRSSDIDValue = New System.Windows.Forms.Label
        Me.lblRSSDID = New System.Windows.Forms.Label
        Me.lblValidityEditValue = New System.Windows.Forms.Label
        Me.lblValidityEdit = New System.Windows.Forms.Label
        Me.lblInstTypeValue = New System.Windows.Forms.Label
        Me.lblInstType = New System.Windows.Forms.Label
        Me.lblAgency = New System.Windows.Forms.Label
        Me.lblAgencyValue = New System.Windows.Forms.Label
        Me.gboxTransmittalInfomation = New System.Windows.Forms.GroupBox
        Me.lblTransmittalTaxIDValue = New System.Windows.Forms.Label
        Me.lblTransmittalCityStateZipValue = New System.Windows.Forms.Label
        Me.lblTransmittalAddressValue = New System.Windows.Forms.Label
        Me.lblTransmittalNameValue = New System.Windows.Forms.Label
        Me.lblTransmittalTaxID = New System.Windows.Forms.Label
        Me.lblTransmittalAddress = New System.Windows.Forms.Label
        Me.lblTransmittalName = New System.Windows.Forms.Label
        Me.gboxPanelInformation = New System.Windows.Forms.GroupBox
        Me.lblPanelAssetsValue = New System.Windows.Forms.Label
        Me.lblPanelRegionValue = New System.Windows.Forms.Label
        Me.lblPanelCityStateValue = New System.Windows.Forms.Label
        Me.lblPanelNameValue = New System.Windows.Forms.Label
        Me.lblPanelAssets = New System.Windows.Forms.Label
        Me.lblPanelRegion = New System.Windows.Forms.Label
        Me.lblPanelCityState = New System.Windows.Forms.Label
        Me.lblPanelName = New System.Windows.Forms.Label
        Me.GridBoundColumn1 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.GridBoundColumn2 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.GridBoundColumn3 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.GridBoundColumn4 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.GridBoundColumn5 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.GridBoundColumn6 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.GridBoundColumn7 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.GridBoundColumn8 = New Syncfusion.Windows.Forms.Grid.GridBoundColumn
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.dgInstitution, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvPanelTS1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsPanelTS1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInstDetail.SuspendLayout()
        Me.gboxTransmittalInfomation.SuspendLayout()
        Me.gboxPanelInformation.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleDescription = "Search Criteria Options Groupbox contains the types of search options"
        Me.GroupBox1.AccessibleName = "Search Criteria Options Groupbox"
        Me.GroupBox1.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.GroupBox1.Controls.Add(Me.rbtnByRssdTopHolder)
        Me.GroupBox1.Controls.Add(Me.rbtnByLoanLocation)
        Me.GroupBox1.Controls.Add(Me.rbtnHomeOfficeLocation)
        Me.GroupBox1.Controls.Add(Me.rbtnInstitutionName)
        Me.GroupBox1.Controls.Add(Me.rbtnByOtherDetails)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(8, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(234, 145)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Search Criteria"
        '
        'rbtnByRssdTopHolder
        '
        Me.rbtnByRssdTopHolder.AccessibleDescription = "By RSSD and top holder search option"
        Me.rbtnByRssdTopHolder.AccessibleName = "By RSSD and top holder search option"
        Me.rbtnByRssdTopHolder.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
        Me.rbtnByRssdTopHolder.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.rbtnByRssdTopHolder.Location = New System.Drawing.Point(16, 88)
        Me.rbtnByRssdTopHolder.Name = "rbtnByRssdTopHolder"
        Me.rbtnByRssdTopHolder.Size = New System.Drawing.Size(212, 24)
        Me.rbtnByRssdTopHolder.TabIndex = 4
        Me.rbtnByRssdTopHolder.Text = "By RSSD ID, Top Holder Name"
        Me.rbtnByRssdTopHolder.UseVisualStyleBackColor = True
        '
        'rbtnByLoanLocation
        '
        Me.rbtnByLoanLocation.AccessibleDescription = "By location where loans are made search option"
        Me.rbtnByLoanLocation.AccessibleName = "By location where loans are made search option"
        Me.rbtnByLoanLocation.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
        Me.rbtnByLoanLocation.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnByLoanLocation.Location = New System.Drawing.Point(16, 64)
        Me.rbtnByLoanLocation.Name = "rbtnByLoanLocation"
        Me.rbtnByLoanLocation.Size = New System.Drawing.Size(216, 24)
        Me.rbtnByLoanLocation.TabIndex = 2
        Me.rbtnByLoanLocation.Text = "By location where loans are made"
        '
        'rbtnHomeOfficeLocation
        '
        Me.rbtnHomeOfficeLocation.AccessibleDescription = "By Home Office Location Search Option"
        Me.rbtnHomeOfficeLocation.AccessibleName = "By Home Office Location Search Option"
        Me.rbtnHomeOfficeLocation.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
        Me.rbtnHomeOfficeLocation.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnHomeOfficeLocation.Location = New System.Drawing.Point(16, 40)
        Me.rbtnHomeOfficeLocation.Name = "rbtnHomeOfficeLocation"
        Me.rbtnHomeOfficeLocation.Size = New System.Drawing.Size(209, 24)
        Me.rbtnHomeOfficeLocation.TabIndex = 1
        Me.rbtnHomeOfficeLocation.Text = "By home office location"
        '
        'rbtnInstitutionName
        '
        Me.rbtnInstitutionName.AccessibleDescription = "By Institution Name search option"
        Me.rbtnInstitutionName.AccessibleName = "By Institution Name search option"
        Me.rbtnInstitutionName.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
        Me.rbtnInstitutionName.Checked = True
        Me.rbtnInstitutionName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnInstitutionName.Location = New System.Drawing.Point(16, 16)
        Me.rbtnInstitutionName.Name = "rbtnInstitutionName"
        Me.rbtnInstitutionName.Size = New System.Drawing.Size(210, 24)
        Me.rbtnInstitutionName.TabIndex = 0
        Me.rbtnInstitutionName.TabStop = True
        Me.rbtnInstitutionName.Text = "By Institution Name"
        '
        'rbtnByOtherDetails
        '
        Me.rbtnByOtherDetails.AccessibleDescription = "By other details search option"
        Me.rbtnByOtherDetails.AccessibleName = "By other details search option"
        Me.rbtnByOtherDetails.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
        Me.rbtnByOtherDetails.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnByOtherDetails.Location = New System.Drawing.Point(16, 88)
        Me.rbtnByOtherDetails.Name = "rbtnByOtherDetails"
        Me.rbtnByOtherDetails.Size = New System.Drawing.Size(211, 24)
        Me.rbtnByOtherDetails.TabIndex = 3
        Me.rbtnByOtherDetails.Text = "By Tax ID, Assets, OLC"
        '
        'GroupBox2
        '
        Me.GroupBox2.AccessibleDescription = "Search Criteria Groupbox contains the search criteria input controls for the typ" & _
            "e of search criteria chosen"
        Me.GroupBox2.AccessibleName = "Search Criteria Groupbox"
        Me.GroupBox2.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.GroupBox2.Controls.Add(Me.lblInstructions)
        Me.GroupBox2.Controls.Add(Me.pnlSearch)
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(249, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(348, 120)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Search Criteria"
        '
        'lblInstructions
        '
        Me.lblInstructions.AccessibleDescription = "Enter search criteria details label"
        Me.lblInstructions.AccessibleName = "Enter search criteria details label"
        Me.lblInstructions.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblInstructions.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstructions.Location = New System.Drawing.Point(8, 16)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(328, 16)
        Me.lblInstructions.TabIndex = 0
        Me.lblInstructions.Text = "Enter the details and/or partial information:"
        '
        'pnlSearch
        '
        Me.pnlSearch.AccessibleDescription = "Search criteria panel"
        Me.pnlSearch.AccessibleName = "Search criteria panel"
        Me.pnlSearch.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.pnlSearch.BackColor = System.Drawing.Color.Silver
        Me.pnlSearch.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlSearch.Location = New System.Drawing.Point(5, 32)
        Me.pnlSearch.Name = "pnlSearch"
        Me.pnlSearch.Size = New System.Drawing.Size(338, 80)
        Me.pnlSearch.TabIndex = 1
        '
        'btnSearch
        '
        Me.btnSearch.AccessibleDescription = "Search button"
        Me.btnSearch.AccessibleName = "Search button"
        Me.btnSearch.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnSearch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.Location = New System.Drawing.Point(600, 8)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(112, 23)
        Me.btnSearch.TabIndex = 2
        Me.btnSearch.Text = "&Search"
        '
        'btnReset
        '
        Me.btnReset.AccessibleDescription = "Reset button"
        Me.btnReset.AccessibleName = "Reset button"
        Me.btnReset.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnReset.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.Location = New System.Drawing.Point(600, 32)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(112, 23)
        Me.btnReset.TabIndex = 3
        Me.btnReset.Text = "&Reset"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleDescription = "Cancel button"
        Me.btnCancel.AccessibleName = "Cancel button"
        Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(600, 162)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(112, 23)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "&Cancel"
        '
        'btnLarSearch
        '
        Me.btnLarSearch.AccessibleDescription = "LAR Search button"
        Me.btnLarSearch.AccessibleName = "LAR Search button"
        Me.btnLarSearch.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnLarSearch.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnLarSearch.Enabled = False
        Me.btnLarSearch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLarSearch.Location = New System.Drawing.Point(600, 138)
        Me.btnLarSearch.Name = "btnLarSearch"
        Me.btnLarSearch.Size = New System.Drawing.Size(112, 23)
        Me.btnLarSearch.TabIndex = 7
        Me.btnLarSearch.Text = "&LAR Search"
        '
        'btnPrintInstDetail
        '
        Me.btnPrintInstDetail.AccessibleDescription = "Print Institution Detail button"
        Me.btnPrintInstDetail.AccessibleName = "Print Institution Detail button"
        Me.btnPrintInstDetail.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnPrintInstDetail.Enabled = False
        Me.btnPrintInstDetail.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrintInstDetail.Location = New System.Drawing.Point(600, 96)
        Me.btnPrintInstDetail.Name = "btnPrintInstDetail"
        Me.btnPrintInstDetail.Size = New System.Drawing.Size(112, 24)
        Me.btnPrintInstDetail.TabIndex = 5
        Me.btnPrintInstDetail.Text = "&Print Inst. Detail"
        '
        'btnMSAOffices
        '
        Me.btnMSAOffices.AccessibleDescription = "MSA/MD Offices button"
        Me.btnMSAOffices.AccessibleName = "MSA/MD Offices button"
        Me.btnMSAOffices.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMSAOffices.Enabled = False
        Me.btnMSAOffices.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMSAOffices.Location = New System.Drawing.Point(600, 72)
        Me.btnMSAOffices.Name = "btnMSAOffices"
        Me.btnMSAOffices.Size = New System.Drawing.Size(112, 24)
        Me.btnMSAOffices.TabIndex = 4
        Me.btnMSAOffices.Text = "&MSA/MD Offices"
        '
        'dgInstitution
        '
        Me.dgInstitution.AccessibilityEnabled = True
        Me.dgInstitution.AccessibleDescription = "Institution Search results grid displays the results of a Institution search"
        Me.dgInstitution.AccessibleName = "Institution Search results grid"
        Me.dgInstitution.AllowColumnResizeUsingCellBoundaries = True
        Me.dgInstitution.AllowDragSelectedCols = True
        Me.dgInstitution.AllowRowResizeUsingCellBoundaries = True
        GridBaseStyle1.Name = "Column Header"
        GridBaseStyle1.StyleInfo.BaseStyle = "Header"
        GridBaseStyle1.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle1.StyleInfo.Enabled = False
        GridBaseStyle1.StyleInfo.Font.Bold = False
        GridBaseStyle1.StyleInfo.Font.Facename = "Arial"
        GridBaseStyle1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridBaseStyle1.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Silver)
        GridBaseStyle2.Name = "Header"
        GridBaseStyle2.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle2.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle2.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle2.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle2.StyleInfo.CellType = "Header"
        GridBaseStyle2.StyleInfo.Font.Bold = True
        GridBaseStyle2.StyleInfo.Font.Facename = "Arial"
        GridBaseStyle2.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Silver)
        GridBaseStyle2.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle3.Name = "Row Header"
        GridBaseStyle3.StyleInfo.BaseStyle = "Header"
        GridBaseStyle3.StyleInfo.CellType = "RowHeaderCell"
        GridBaseStyle3.StyleInfo.Enabled = True
        GridBaseStyle3.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        GridBaseStyle3.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Silver)
        GridBaseStyle4.Name = "Standard"
        GridBaseStyle4.StyleInfo.CheckBoxOptions.CheckedValue = "True"
        GridBaseStyle4.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
        GridBaseStyle4.StyleInfo.Font.Facename = "Arial"
        GridBaseStyle4.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        Me.dgInstitution.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle1, GridBaseStyle2, GridBaseStyle3, GridBaseStyle4})
        Me.dgInstitution.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgInstitution.ControllerOptions = CType(((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ResizeCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragColumnHeader), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.dgInstitution.DataSource = Me.dvPanelTS1
        Me.dgInstitution.EnableAddNew = False
        Me.dgInstitution.EnableEdit = False
        Me.dgInstitution.EnableRemove = False
        Me.dgInstitution.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.dgInstitution.GridBoundColumns.AddRange(New Syncfusion.Windows.Forms.Grid.GridBoundColumn() {Me.agycd, Me.respid, Me.respondent_rssdid, Me.ts_name, Me.ts_address, Me.ts_city, Me.ts_state, Me.respondent_fips, Me.ts_zip, Me.ts_tax_id, Me.parent_rssdid, Me.parent_name, Me.parent_address, Me.parent_city, Me.parent_state, Me.parent_zip, Me.panel_assets, Me.panel_other_lender, Me.topholder_rssdid, Me.topholder_name, Me.topholder_city, Me.topholder_state, Me.topholder_country})
        Me.dgInstitution.HScrollPixel = True
        Me.dgInstitution.ListBoxSelectionMode = System.Windows.Forms.SelectionMode.One
        Me.dgInstitution.Location = New System.Drawing.Point(8, 153)
        Me.dgInstitution.MinResizeColSize = 5
        Me.dgInstitution.Name = "dgInstitution"
        Me.dgInstitution.Properties.BackgroundColor = System.Drawing.Color.Silver
        Me.dgInstitution.ResizeRowsBehavior = Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None
        Me.dgInstitution.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.dgInstitution.Size = New System.Drawing.Size(588, 128)
        Me.dgInstitution.SmartSizeBox = False
        Me.dgInstitution.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SingleClick
        Me.dgInstitution.TabIndex = 6
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Arial"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.25!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        GridStyleInfo1.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.White)
        Me.dgInstitution.TableStyle = GridStyleInfo1
        Me.dgInstitution.Text = "GridDataBoundGrid1"
        '
        'dvPanelTS1
        '
        Me.dvPanelTS1.Table = Me.DsPanelTS1.hmda_panel_ts
        '
        'DsPanelTS1
        '
        Me.DsPanelTS1.DataSetName = "dsPanelTS"
        Me.DsPanelTS1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsPanelTS1.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'agycd
        '
        Me.agycd.HeaderText = "Agency"
        Me.agycd.MappingName = "agycd"
        Me.agycd.ReadOnly = True
        Me.agycd.StyleInfo.AutoSize = False
        Me.agycd.StyleInfo.CellValueType = GetType(String)
        '
        'respid
        '
        Me.respid.HeaderText = "Respondent ID"
        Me.respid.MappingName = "respid"
        Me.respid.ReadOnly = True
        Me.respid.StyleInfo.CellValueType = GetType(String)
        '
        'respondent_rssdid
        '
        Me.respondent_rssdid.HeaderText = "Respondent RSSD ID"
        Me.respondent_rssdid.MappingName = "respondent_rssdid"
        Me.respondent_rssdid.ReadOnly = True
        Me.respondent_rssdid.StyleInfo.CellValueType = GetType(String)
        '
        'ts_name
        '
        Me.ts_name.HeaderText = "Institution Name"
        Me.ts_name.MappingName = "ts_name"
        Me.ts_name.ReadOnly = True
        Me.ts_name.StyleInfo.AllowEnter = False
        Me.ts_name.StyleInfo.AutoSize = False
        Me.ts_name.StyleInfo.CellValueType = GetType(String)
        '
        'ts_address
        '
        Me.ts_address.HeaderText = "Address"
        Me.ts_address.MappingName = "ts_address"
        Me.ts_address.ReadOnly = True
        Me.ts_address.StyleInfo.AutoSize = False
        Me.ts_address.StyleInfo.CellValueType = GetType(String)
        '
        'ts_city
        '
        Me.ts_city.HeaderText = "City"
        Me.ts_city.MappingName = "ts_city"
        Me.ts_city.ReadOnly = True
        Me.ts_city.StyleInfo.CellValueType = GetType(String)
        '
        'ts_state
        '
        Me.ts_state.HeaderText = "State"
        Me.ts_state.MappingName = "ts_state"
        Me.ts_state.ReadOnly = True
        Me.ts_state.StyleInfo.CellValueType = GetType(String)
        '
        'respondent_fips
        '
        Me.respondent_fips.HeaderText = "State FIPS"
        Me.respondent_fips.MappingName = "respondent_fips"
        Me.respondent_fips.ReadOnly = True
        Me.respondent_fips.StyleInfo.CellValueType = GetType(String)
        '
        'ts_zip
        '
        Me.ts_zip.HeaderText = "Zip"
        Me.ts_zip.MappingName = "ts_zip"
        Me.ts_zip.ReadOnly = True
        Me.ts_zip.StyleInfo.CellValueType = GetType(String)
        '
        'ts_tax_id
        '
        Me.ts_tax_id.HeaderText = "Tax ID"
        Me.ts_tax_id.MappingName = "ts_tax_id"
        Me.ts_tax_id.ReadOnly = True
        Me.ts_tax_id.StyleInfo.CellValueType = GetType(String)
        '
        'parent_rssdid
        '
        Me.parent_rssdid.HeaderText = "Parent RSSD ID"
        Me.parent_rssdid.MappingName = "parent_rssdid"
        Me.parent_rssdid.ReadOnly = True
        Me.parent_rssdid.StyleInfo.CellValueType = GetType(String)
        '
        'parent_name
        '
        Me.parent_name.HeaderText = "Parent Name"
        Me.parent_name.MappingName = "parent_name"
        Me.parent_name.ReadOnly = True
        Me.parent_name.StyleInfo.CellValueType = GetType(String)
        '
        'parent_address
        '
        Me.parent_address.HeaderText = "Parent Address"
        Me.parent_address.MappingName = "parent_address"
        Me.parent_address.ReadOnly = True
        Me.parent_address.StyleInfo.CellValueType = GetType(String)
        '
        'parent_city
        '
        Me.parent_city.HeaderText = "Parent City"
        Me.parent_city.MappingName = "parent_city"
        Me.parent_city.ReadOnly = True
        Me.parent_city.StyleInfo.CellValueType = GetType(String)
        '
        'parent_state
        '
        Me.parent_state.HeaderText = "Parent State"
        Me.parent_state.MappingName = "parent_state"
        Me.parent_state.ReadOnly = True
        Me.parent_state.StyleInfo.CellValueType = GetType(String)
        '
        'parent_zip
        '
        Me.parent_zip.HeaderText = "Parent Zip"
        Me.parent_zip.MappingName = "parent_zip"
        Me.parent_zip.ReadOnly = True
        Me.parent_zip.StyleInfo.CellValueType = GetType(String)
        '
        'panel_assets
        '
        Me.panel_assets.HeaderText = "Assets(000s)"
        Me.panel_assets.MappingName = "panel_assets"
        Me.panel_assets.ReadOnly = True
        Me.panel_assets.StyleInfo.CellValueType = GetType(Decimal)
        Me.panel_assets.StyleInfo.Format = "G"
        Me.panel_assets.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Right
        '
        'panel_other_lender
        '
        Me.panel_other_lender.HeaderText = "OLC"
        Me.panel_other_lender.MappingName = "panel_other_lender"
        Me.panel_other_lender.ReadOnly = True
        Me.panel_other_lender.StyleInfo.CellValueType = GetType(Decimal)
        Me.panel_other_lender.StyleInfo.Format = "G"
        Me.panel_other_lender.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        Me.panel_other_lender.StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Right
        '
        'topholder_rssdid
        '
        Me.topholder_rssdid.HeaderText = "Top Holder RSSD ID"
        Me.topholder_rssdid.MappingName = "topholder_rssdid"
        Me.topholder_rssdid.ReadOnly = True
        Me.topholder_rssdid.StyleInfo.CellValueType = GetType(String)
        '
        'topholder_name
        '
        Me.topholder_name.HeaderText = "Top Holder Name"
        Me.topholder_name.MappingName = "topholder_name"
        Me.topholder_name.ReadOnly = True
        Me.topholder_name.StyleInfo.CellValueType = GetType(String)
        '
        'topholder_city
        '
        Me.topholder_city.HeaderText = "Top Holder City"
        Me.topholder_city.MappingName = "topholder_city"
        Me.topholder_city.ReadOnly = True
        Me.topholder_city.StyleInfo.CellValueType = GetType(String)
        '
        'topholder_state
        '
        Me.topholder_state.HeaderText = "Top Holder State"
        Me.topholder_state.MappingName = "topholder_state"
        Me.topholder_state.ReadOnly = True
        Me.topholder_state.StyleInfo.CellValueType = GetType(String)
        '
        'topholder_country
        '
        Me.topholder_country.HeaderText = "Top Holder Country"
        Me.topholder_country.MappingName = "topholder_country"
        Me.topholder_country.ReadOnly = True
        Me.topholder_country.StyleInfo.CellValueType = GetType(String)
        '
        'lblTSCount
        '
        Me.lblTSCount.AccessibleDescription = "Institution Count label displays the number of institutions retrieved "
        Me.lblTSCount.AccessibleName = "Institution Count label"
        Me.lblTSCount.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTSCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTSCount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTSCount.Location = New System.Drawing.Point(8, 453)
        Me.lblTSCount.Name = "lblTSCount"
        Me.lblTSCount.Size = New System.Drawing.Size(346, 18)
        Me.lblTSCount.TabIndex = 10
        '
        'lblLARCount
        '
        Me.lblLARCount.AccessibleDescription = "LAR Count label displays the number of LARs for the institution selected in the I" & _
            "nstitution Search Grid"
        Me.lblLARCount.AccessibleName = "LAR Count label"
        Me.lblLARCount.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblLARCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLARCount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLARCount.Location = New System.Drawing.Point(355, 453)
        Me.lblLARCount.Name = "lblLARCount"
        Me.lblLARCount.Size = New System.Drawing.Size(356, 18)
        Me.lblLARCount.TabIndex = 11
        '
        'lblRID
        '
        Me.lblRID.AccessibleDescription = "Respondent ID label"
        Me.lblRID.AccessibleName = "Respondent ID label"
        Me.lblRID.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRID.Location = New System.Drawing.Point(126, 8)
        Me.lblRID.Name = "lblRID"
        Me.lblRID.Size = New System.Drawing.Size(84, 16)
        Me.lblRID.TabIndex = 0
        Me.lblRID.Text = "Respondent ID:"
        Me.lblRID.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblRIDValue
        '
        Me.lblRIDValue.AccessibleDescription = "Respondent ID"
        Me.lblRIDValue.AccessibleName = "Respondent ID"
        Me.lblRIDValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRIDValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRIDValue.Location = New System.Drawing.Point(216, 8)
        Me.lblRIDValue.Name = "lblRIDValue"
        Me.lblRIDValue.Size = New System.Drawing.Size(78, 16)
        Me.lblRIDValue.TabIndex = 1
        '
        'pnlInstDetail
        '
        Me.pnlInstDetail.BackColor = System.Drawing.Color.Silver
        Me.pnlInstDetail.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlInstDetail.Controls.Add(Me.lblRSSDIDValue)
        Me.pnlInstDetail.Controls.Add(Me.lblRSSDID)
        Me.pnlInstDetail.Controls.Add(Me.lblValidityEditValue)
        Me.pnlInstDetail.Controls.Add(Me.lblValidityEdit)
        Me.pnlInstDetail.Controls.Add(Me.lblInstTypeValue)
        Me.pnlInstDetail.Controls.Add(Me.lblInstType)
        Me.pnlInstDetail.Controls.Add(Me.lblAgency)
        Me.pnlInstDetail.Controls.Add(Me.lblAgencyValue)
        Me.pnlInstDetail.Controls.Add(Me.gboxTransmittalInfomation)
        Me.pnlInstDetail.Controls.Add(Me.gboxPanelInformation)
        Me.pnlInstDetail.Controls.Add(Me.lblRID)
        Me.pnlInstDetail.Controls.Add(Me.lblRIDValue)
        Me.pnlInstDetail.Location = New System.Drawing.Point(8, 281)
        Me.pnlInstDetail.Name = "pnlInstDetail"
        Me.pnlInstDetail.Size = New System.Drawing.Size(704, 171)
        Me.pnlInstDetail.TabIndex = 9
        '
        'lblRSSDIDValue
        '
        Me.lblRSSDIDValue.AccessibleDescription = "RSSD ID"
        Me.lblRSSDIDValue.AccessibleName = "RSSD ID"
        Me.lblRSSDIDValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRSSDIDValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRSSDIDValue.Location = New System.Drawing.Point(419, 8)
        Me.lblRSSDIDValue.Name = "lblRSSDIDValue"
        Me.lblRSSDIDValue.Size = New System.Drawing.Size(74, 16)
        Me.lblRSSDIDValue.TabIndex = 11
        '
        'lblRSSDID
        '
        Me.lblRSSDID.AccessibleDescription = "RSSD ID Label"
        Me.lblRSSDID.AccessibleName = "RSSD ID Label"
        Me.lblRSSDID.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblRSSDID.Location = New System.Drawing.Point(290, 8)
        Me.lblRSSDID.Name = "lblRSSDID"
        Me.lblRSSDID.Size = New System.Drawing.Size(124, 13)
        Me.lblRSSDID.TabIndex = 10
        Me.lblRSSDID.Text = "Respondent RSSD ID:"
        Me.lblRSSDID.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblValidityEditValue
        '
        Me.lblValidityEditValue.AccessibleDescription = "Institution has LARs with validity edits"
        Me.lblValidityEditValue.AccessibleName = "Institution has LARs with validity edits"
        Me.lblValidityEditValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValidityEditValue.Location = New System.Drawing.Point(253, 36)
        Me.lblValidityEditValue.Name = "lblValidityEditValue"
        Me.lblValidityEditValue.Size = New System.Drawing.Size(88, 16)
        Me.lblValidityEditValue.TabIndex = 7
        '
        'lblValidityEdit
        '
        Me.lblValidityEdit.AccessibleDescription = "Institution has LARs with validity edits label"
        Me.lblValidityEdit.AccessibleName = "Institution has LARs with validity edits label"
        Me.lblValidityEdit.Location = New System.Drawing.Point(16, 34)
        Me.lblValidityEdit.Name = "lblValidityEdit"
        Me.lblValidityEdit.Size = New System.Drawing.Size(229, 16)
        Me.lblValidityEdit.TabIndex = 6
        Me.lblValidityEdit.Text = "Inst has one or more LARs with validity edits:"
        Me.lblValidityEdit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInstTypeValue
        '
        Me.lblInstTypeValue.AccessibleDescription = "Institution Type"
        Me.lblInstTypeValue.AccessibleName = "Institution Type"
        Me.lblInstTypeValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblInstTypeValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstTypeValue.Location = New System.Drawing.Point(549, 8)
        Me.lblInstTypeValue.Name = "lblInstTypeValue"
        Me.lblInstTypeValue.Size = New System.Drawing.Size(143, 58)
        Me.lblInstTypeValue.TabIndex = 5
        '
        'lblInstType
        '
        Me.lblInstType.AccessibleDescription = "Institution Type label"
        Me.lblInstType.AccessibleName = "Institution Type label"
        Me.lblInstType.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblInstType.Location = New System.Drawing.Point(484, 8)
        Me.lblInstType.Name = "lblInstType"
        Me.lblInstType.Size = New System.Drawing.Size(59, 16)
        Me.lblInstType.TabIndex = 4
        Me.lblInstType.Text = "Inst Type:"
        Me.lblInstType.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAgency
        '
        Me.lblAgency.AccessibleDescription = "Agency label"
        Me.lblAgency.AccessibleName = "Agency label"
        Me.lblAgency.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblAgency.Location = New System.Drawing.Point(4, 8)
        Me.lblAgency.Name = "lblAgency"
        Me.lblAgency.Size = New System.Drawing.Size(48, 16)
        Me.lblAgency.TabIndex = 2
        Me.lblAgency.Text = "Agency:"
        Me.lblAgency.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAgencyValue
        '
        Me.lblAgencyValue.AccessibleDescription = "Agency"
        Me.lblAgencyValue.AccessibleName = "Agency"
        Me.lblAgencyValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblAgencyValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAgencyValue.Location = New System.Drawing.Point(58, 8)
        Me.lblAgencyValue.Name = "lblAgencyValue"
        Me.lblAgencyValue.Size = New System.Drawing.Size(70, 16)
        Me.lblAgencyValue.TabIndex = 3
        '
        'gboxTransmittalInfomation
        '
        Me.gboxTransmittalInfomation.AccessibleDescription = "Transmittal Information group box"
        Me.gboxTransmittalInfomation.AccessibleName = "Transmittal Information group box"
        Me.gboxTransmittalInfomation.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.gboxTransmittalInfomation.Controls.Add(Me.lblTransmittalTaxIDValue)
        Me.gboxTransmittalInfomation.Controls.Add(Me.lblTransmittalCityStateZipValue)
        Me.gboxTransmittalInfomation.Controls.Add(Me.lblTransmittalAddressValue)
        Me.gboxTransmittalInfomation.Controls.Add(Me.lblTransmittalNameValue)
        Me.gboxTransmittalInfomation.Controls.Add(Me.lblTransmittalTaxID)
        Me.gboxTransmittalInfomation.Controls.Add(Me.lblTransmittalAddress)
        Me.gboxTransmittalInfomation.Controls.Add(Me.lblTransmittalName)
        Me.gboxTransmittalInfomation.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gboxTransmittalInfomation.Location = New System.Drawing.Point(346, 61)
        Me.gboxTransmittalInfomation.Name = "gboxTransmittalInfomation"
        Me.gboxTransmittalInfomation.Size = New System.Drawing.Size(352, 104)
        Me.gboxTransmittalInfomation.TabIndex = 9
        Me.gboxTransmittalInfomation.TabStop = False
        Me.gboxTransmittalInfomation.Text = "Transmittal Information"
        '
        'lblTransmittalTaxIDValue
        '
        Me.lblTransmittalTaxIDValue.AccessibleDescription = "Tax ID"
        Me.lblTransmittalTaxIDValue.AccessibleName = "Tax ID"
        Me.lblTransmittalTaxIDValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTransmittalTaxIDValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransmittalTaxIDValue.Location = New System.Drawing.Point(76, 78)
        Me.lblTransmittalTaxIDValue.Name = "lblTransmittalTaxIDValue"
        Me.lblTransmittalTaxIDValue.Size = New System.Drawing.Size(266, 16)
        Me.lblTransmittalTaxIDValue.TabIndex = 6
        Me.lblTransmittalTaxIDValue.UseMnemonic = False
        '
        'lblTransmittalCityStateZipValue
        '
        Me.lblTransmittalCityStateZipValue.AccessibleDescription = "Transmittal Address line 2"
        Me.lblTransmittalCityStateZipValue.AccessibleName = "Transmittal Address line 2"
        Me.lblTransmittalCityStateZipValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTransmittalCityStateZipValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransmittalCityStateZipValue.Location = New System.Drawing.Point(76, 56)
        Me.lblTransmittalCityStateZipValue.Name = "lblTransmittalCityStateZipValue"
        Me.lblTransmittalCityStateZipValue.Size = New System.Drawing.Size(266, 16)
        Me.lblTransmittalCityStateZipValue.TabIndex = 4
        Me.lblTransmittalCityStateZipValue.UseMnemonic = False
        '
        'lblTransmittalAddressValue
        '
        Me.lblTransmittalAddressValue.AccessibleDescription = "Transmittal Address line 1"
        Me.lblTransmittalAddressValue.AccessibleName = "Transmittal Address line 1"
        Me.lblTransmittalAddressValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTransmittalAddressValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransmittalAddressValue.Location = New System.Drawing.Point(76, 38)
        Me.lblTransmittalAddressValue.Name = "lblTransmittalAddressValue"
        Me.lblTransmittalAddressValue.Size = New System.Drawing.Size(266, 16)
        Me.lblTransmittalAddressValue.TabIndex = 3
        Me.lblTransmittalAddressValue.UseMnemonic = False
        '
        'lblTransmittalNameValue
        '
        Me.lblTransmittalNameValue.AccessibleDescription = "Transmittal name"
        Me.lblTransmittalNameValue.AccessibleName = "Transmittal name"
        Me.lblTransmittalNameValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTransmittalNameValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransmittalNameValue.Location = New System.Drawing.Point(76, 18)
        Me.lblTransmittalNameValue.Name = "lblTransmittalNameValue"
        Me.lblTransmittalNameValue.Size = New System.Drawing.Size(266, 16)
        Me.lblTransmittalNameValue.TabIndex = 1
        Me.lblTransmittalNameValue.UseMnemonic = False
        '
        'lblTransmittalTaxID
        '
        Me.lblTransmittalTaxID.AccessibleDescription = "Tax ID label"
        Me.lblTransmittalTaxID.AccessibleName = "Tax ID label"
        Me.lblTransmittalTaxID.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTransmittalTaxID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransmittalTaxID.Location = New System.Drawing.Point(3, 78)
        Me.lblTransmittalTaxID.Name = "lblTransmittalTaxID"
        Me.lblTransmittalTaxID.Size = New System.Drawing.Size(65, 16)
        Me.lblTransmittalTaxID.TabIndex = 5
        Me.lblTransmittalTaxID.Text = "Tax ID:"
        Me.lblTransmittalTaxID.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTransmittalAddress
        '
        Me.lblTransmittalAddress.AccessibleDescription = "Transmittal Address label"
        Me.lblTransmittalAddress.AccessibleName = "Transmittal Address label"
        Me.lblTransmittalAddress.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTransmittalAddress.BackColor = System.Drawing.Color.Silver
        Me.lblTransmittalAddress.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransmittalAddress.Location = New System.Drawing.Point(4, 38)
        Me.lblTransmittalAddress.Name = "lblTransmittalAddress"
        Me.lblTransmittalAddress.Size = New System.Drawing.Size(65, 16)
        Me.lblTransmittalAddress.TabIndex = 2
        Me.lblTransmittalAddress.Text = "Address:"
        Me.lblTransmittalAddress.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTransmittalName
        '
        Me.lblTransmittalName.AccessibleDescription = "Transmittal name label"
        Me.lblTransmittalName.AccessibleName = "Transmittal name label"
        Me.lblTransmittalName.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblTransmittalName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransmittalName.Location = New System.Drawing.Point(5, 18)
        Me.lblTransmittalName.Name = "lblTransmittalName"
        Me.lblTransmittalName.Size = New System.Drawing.Size(65, 16)
        Me.lblTransmittalName.TabIndex = 0
        Me.lblTransmittalName.Text = "Name:"
        Me.lblTransmittalName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'gboxPanelInformation
        '
        Me.gboxPanelInformation.AccessibleDescription = "Panel Information group box"
        Me.gboxPanelInformation.AccessibleName = "Panel Information group box"
        Me.gboxPanelInformation.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.gboxPanelInformation.Controls.Add(Me.lblPanelAssetsValue)
        Me.gboxPanelInformation.Controls.Add(Me.lblPanelRegionValue)
        Me.gboxPanelInformation.Controls.Add(Me.lblPanelCityStateValue)
        Me.gboxPanelInformation.Controls.Add(Me.lblPanelNameValue)
        Me.gboxPanelInformation.Controls.Add(Me.lblPanelAssets)
        Me.gboxPanelInformation.Controls.Add(Me.lblPanelRegion)
        Me.gboxPanelInformation.Controls.Add(Me.lblPanelCityState)
        Me.gboxPanelInformation.Controls.Add(Me.lblPanelName)
        Me.gboxPanelInformation.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gboxPanelInformation.Location = New System.Drawing.Point(2, 61)
        Me.gboxPanelInformation.Name = "gboxPanelInformation"
        Me.gboxPanelInformation.Size = New System.Drawing.Size(342, 104)
        Me.gboxPanelInformation.TabIndex = 8
        Me.gboxPanelInformation.TabStop = False
        Me.gboxPanelInformation.Text = "Panel Information"
        '
        'lblPanelAssetsValue
        '
        Me.lblPanelAssetsValue.AccessibleDescription = "Assets"
        Me.lblPanelAssetsValue.AccessibleName = "Assets"
        Me.lblPanelAssetsValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPanelAssetsValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelAssetsValue.Location = New System.Drawing.Point(86, 78)
        Me.lblPanelAssetsValue.Name = "lblPanelAssetsValue"
        Me.lblPanelAssetsValue.Size = New System.Drawing.Size(247, 16)
        Me.lblPanelAssetsValue.TabIndex = 7
        Me.lblPanelAssetsValue.UseMnemonic = False
        '
        'lblPanelRegionValue
        '
        Me.lblPanelRegionValue.AccessibleDescription = "Region"
        Me.lblPanelRegionValue.AccessibleName = "Region"
        Me.lblPanelRegionValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPanelRegionValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelRegionValue.Location = New System.Drawing.Point(86, 58)
        Me.lblPanelRegionValue.Name = "lblPanelRegionValue"
        Me.lblPanelRegionValue.Size = New System.Drawing.Size(247, 16)
        Me.lblPanelRegionValue.TabIndex = 5
        Me.lblPanelRegionValue.UseMnemonic = False
        '
        'lblPanelCityStateValue
        '
        Me.lblPanelCityStateValue.AccessibleDescription = "City and State"
        Me.lblPanelCityStateValue.AccessibleName = "City and State"
        Me.lblPanelCityStateValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPanelCityStateValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelCityStateValue.Location = New System.Drawing.Point(86, 38)
        Me.lblPanelCityStateValue.Name = "lblPanelCityStateValue"
        Me.lblPanelCityStateValue.Size = New System.Drawing.Size(247, 16)
        Me.lblPanelCityStateValue.TabIndex = 3
        Me.lblPanelCityStateValue.UseMnemonic = False
        '
        'lblPanelNameValue
        '
        Me.lblPanelNameValue.AccessibleDescription = "Panel Name"
        Me.lblPanelNameValue.AccessibleName = "Panel Name"
        Me.lblPanelNameValue.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPanelNameValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelNameValue.Location = New System.Drawing.Point(86, 18)
        Me.lblPanelNameValue.Name = "lblPanelNameValue"
        Me.lblPanelNameValue.Size = New System.Drawing.Size(247, 16)
        Me.lblPanelNameValue.TabIndex = 1
        Me.lblPanelNameValue.UseMnemonic = False
        '
        'lblPanelAssets
        '
        Me.lblPanelAssets.AccessibleDescription = "Assets label"
        Me.lblPanelAssets.AccessibleName = "Assets label"
        Me.lblPanelAssets.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPanelAssets.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelAssets.Location = New System.Drawing.Point(6, 78)
        Me.lblPanelAssets.Name = "lblPanelAssets"
        Me.lblPanelAssets.Size = New System.Drawing.Size(78, 16)
        Me.lblPanelAssets.TabIndex = 6
        Me.lblPanelAssets.Text = "Assets(000s):"
        Me.lblPanelAssets.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPanelRegion
        '
        Me.lblPanelRegion.AccessibleDescription = "Region label"
        Me.lblPanelRegion.AccessibleName = "Region label"
        Me.lblPanelRegion.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPanelRegion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelRegion.Location = New System.Drawing.Point(23, 58)
        Me.lblPanelRegion.Name = "lblPanelRegion"
        Me.lblPanelRegion.Size = New System.Drawing.Size(61, 16)
        Me.lblPanelRegion.TabIndex = 4
        Me.lblPanelRegion.Text = "Region:"
        Me.lblPanelRegion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPanelCityState
        '
        Me.lblPanelCityState.AccessibleDescription = "Panel City and State label"
        Me.lblPanelCityState.AccessibleName = "Panel City and State label"
        Me.lblPanelCityState.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPanelCityState.BackColor = System.Drawing.Color.Silver
        Me.lblPanelCityState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelCityState.Location = New System.Drawing.Point(23, 38)
        Me.lblPanelCityState.Name = "lblPanelCityState"
        Me.lblPanelCityState.Size = New System.Drawing.Size(61, 16)
        Me.lblPanelCityState.TabIndex = 2
        Me.lblPanelCityState.Text = "City, State:"
        Me.lblPanelCityState.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPanelName
        '
        Me.lblPanelName.AccessibleDescription = "Panel Name label"
        Me.lblPanelName.AccessibleName = "Panel Name label"
        Me.lblPanelName.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblPanelName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelName.Location = New System.Drawing.Point(23, 18)
        Me.lblPanelName.Name = "lblPanelName"
        Me.lblPanelName.Size = New System.Drawing.Size(61, 16)
        Me.lblPanelName.TabIndex = 0
        Me.lblPanelName.Text = "Name:"
        Me.lblPanelName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GridBoundColumn1
        '
        Me.GridBoundColumn1.HeaderText = "Resp RSSD"
        Me.GridBoundColumn1.MappingName = "respondent_rssdid"
        Me.GridBoundColumn1.ReadOnly = True
        Me.GridBoundColumn1.StyleInfo.CellValueType = GetType(String)
        '
        'GridBoundColumn2
        '
        Me.GridBoundColumn2.HeaderText = "Parent RSSD"
        Me.GridBoundColumn2.MappingName = "parent_rssdid"
        Me.GridBoundColumn2.ReadOnly = True
        Me.GridBoundColumn2.StyleInfo.CellValueType = GetType(String)
        '
        'GridBoundColumn3
        '
        Me.GridBoundColumn3.HeaderText = "State FIPS"
        Me.GridBoundColumn3.MappingName = "respondent_fips"
        Me.GridBoundColumn3.ReadOnly = True
        Me.GridBoundColumn3.StyleInfo.CellValueType = GetType(String)
        '
        'GridBoundColumn4
        '
        Me.GridBoundColumn4.HeaderText = "Top Holder RSSD"
        Me.GridBoundColumn4.MappingName = "topholder_rssdid"
        Me.GridBoundColumn4.ReadOnly = True
        Me.GridBoundColumn4.StyleInfo.CellValueType = GetType(String)
        '
        'GridBoundColumn5
        '
        Me.GridBoundColumn5.HeaderText = "Top Holder Name"
        Me.GridBoundColumn5.MappingName = "topholder_name"
        Me.GridBoundColumn5.ReadOnly = True
        Me.GridBoundColumn5.StyleInfo.CellValueType = GetType(String)
        '
        'GridBoundColumn6
        '
        Me.GridBoundColumn6.HeaderText = "Top Holder City"
        Me.GridBoundColumn6.MappingName = "topholder_city"
        Me.GridBoundColumn6.ReadOnly = True
        Me.GridBoundColumn6.StyleInfo.CellValueType = GetType(String)
        '
        'GridBoundColumn7
        '
        Me.GridBoundColumn7.HeaderText = "Top Holder State"
        Me.GridBoundColumn7.MappingName = "topholder_state"
        Me.GridBoundColumn7.ReadOnly = True
        Me.GridBoundColumn7.StyleInfo.CellValueType = GetType(String)
        '
        'GridBoundColumn8
        '
        Me.GridBoundColumn8.HeaderText = "Top Holder Country"
        Me.GridBoundColumn8.MappingName = "topholder_country"
        Me.GridBoundColumn8.ReadOnly = True
        Me.GridBoundColumn8.StyleInfo.CellValueType = GetType(String)
        '
        'frmTSSearch
        '
        Me.AcceptButton = Me.btnSearch
        Me.AccessibleDescription = "Institution Search Form"
        Me.AccessibleName = "Institution Search Form"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(718, 486)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.pnlInstDetail)
        Me.Controls.Add(Me.lblLARCount)
        Me.Controls.Add(Me.lblTSCount)
        Me.Controls.Add(Me.dgInstitution)
        Me.Controls.Add(Me.btnMSAOffices)
        Me.Controls.Add(Me.btnPrintInstDetail)
        Me.Controls.Add(Me.btnLarSearch)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnSearch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTSSearch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Institution Search"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.dgInstitution, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvPanelTS1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsPanelTS1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInstDetail.ResumeLayout(False)
        Me.gboxTransmittalInfomation.ResumeLayout(False)
        Me.gboxPanelInformation.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
