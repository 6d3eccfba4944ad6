<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMSAOffice
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblNumberOffices As System.Windows.Forms.Label
    Friend WithEvents DsMSAOffice1 As HMDARAW.dsMSAOffice
    Friend WithEvents dvMSAOffice As System.Data.DataView
    Friend WithEvents dgMSAOffice As Syncfusion.Windows.Forms.Grid.GridDataBoundGrid
    Friend WithEvents year As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents agycd As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents respid As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents msa_code As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents msa_name As Syncfusion.Windows.Forms.Grid.GridBoundColumn
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridBaseStyle2 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridBaseStyle3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridBaseStyle4 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMSAOffice))
        Me.lblNumberOffices = New System.Windows.Forms.Label()
        Me.dvMSAOffice = New System.Data.DataView()
        Me.DsMSAOffice1 = New HMDARAW.dsMSAOffice()
        Me.dgMSAOffice = New Syncfusion.Windows.Forms.Grid.GridDataBoundGrid()
        Me.year = New Syncfusion.Windows.Forms.Grid.GridBoundColumn()
        Me.agycd = New Syncfusion.Windows.Forms.Grid.GridBoundColumn()
        Me.respid = New Syncfusion.Windows.Forms.Grid.GridBoundColumn()
        Me.msa_code = New Syncfusion.Windows.Forms.Grid.GridBoundColumn()
        Me.msa_name = New Syncfusion.Windows.Forms.Grid.GridBoundColumn()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        CType(Me.dvMSAOffice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsMSAOffice1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgMSAOffice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblNumberOffices
        '
        Me.lblNumberOffices.AccessibleDescription = "Number of MSA offices"
        Me.lblNumberOffices.AccessibleName = "Number of MSA offices"
        Me.lblNumberOffices.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblNumberOffices.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumberOffices.Location = New System.Drawing.Point(8, 272)
        Me.lblNumberOffices.Name = "lblNumberOffices"
        Me.lblNumberOffices.Size = New System.Drawing.Size(128, 16)
        Me.lblNumberOffices.TabIndex = 1
        Me.lblNumberOffices.Text = "none"
        '
        'dvMSAOffice
        '
        Me.dvMSAOffice.Sort = "msa_code"
        Me.dvMSAOffice.Table = Me.DsMSAOffice1.raw_data_msa_office
        '
        'DsMSAOffice1
        '
        Me.DsMSAOffice1.DataSetName = "dsMSAOffice"
        Me.DsMSAOffice1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'dgMSAOffice
        '
        Me.dgMSAOffice.AccessibilityEnabled = True
        Me.dgMSAOffice.AccessibleDescription = "MSA Office grid displays all of the MSA offices for a institution"
        Me.dgMSAOffice.AccessibleName = "MSA Office grid"
        Me.dgMSAOffice.AllowDragSelectedCols = True
        Me.dgMSAOffice.AllowResizeToFit = False
        Me.dgMSAOffice.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgMSAOffice.BackColor = System.Drawing.Color.White
        GridBaseStyle1.Name = "Header"
        GridBaseStyle1.StyleInfo.AutoSize = False
        GridBaseStyle1.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle1.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle1.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle1.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle1.StyleInfo.CellType = "Header"
        GridBaseStyle1.StyleInfo.Font.Bold = True
        GridBaseStyle1.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
        GridBaseStyle1.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle2.Name = "Column Header"
        GridBaseStyle2.StyleInfo.AutoSize = False
        GridBaseStyle2.StyleInfo.BaseStyle = "Header"
        GridBaseStyle2.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle2.StyleInfo.Enabled = False
        GridBaseStyle2.StyleInfo.Font.Bold = False
        GridBaseStyle2.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridBaseStyle2.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Silver)
        GridBaseStyle2.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Top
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
        Me.dgMSAOffice.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle1, GridBaseStyle2, GridBaseStyle3, GridBaseStyle4})
        Me.dgMSAOffice.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgMSAOffice.ControllerOptions = CType((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ExcelLikeSelection), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.dgMSAOffice.DataSource = Me.dvMSAOffice
        Me.dgMSAOffice.EnableAddNew = False
        Me.dgMSAOffice.EnableEdit = False
        Me.dgMSAOffice.EnableRemove = False
        Me.dgMSAOffice.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.dgMSAOffice.GridBoundColumns.AddRange(New Syncfusion.Windows.Forms.Grid.GridBoundColumn() {Me.year, Me.agycd, Me.respid, Me.msa_code, Me.msa_name})
        Me.dgMSAOffice.HScrollPixel = True
        Me.dgMSAOffice.Location = New System.Drawing.Point(8, 8)
        Me.dgMSAOffice.MinResizeColSize = 5
        Me.dgMSAOffice.Name = "dgMSAOffice"
        Me.dgMSAOffice.OptimizeInsertRemoveCells = True
        Me.dgMSAOffice.Properties.BackgroundColor = System.Drawing.Color.White
        Me.dgMSAOffice.Properties.MarkColHeader = False
        Me.dgMSAOffice.Properties.MarkRowHeader = False
        Me.dgMSAOffice.Properties.PrintRowHeader = False
        Me.dgMSAOffice.Properties.RowHeaders = False
        Me.dgMSAOffice.ResizeRowsBehavior = Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None
        Me.dgMSAOffice.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GridSettings
        Me.dgMSAOffice.Size = New System.Drawing.Size(488, 244)
        Me.dgMSAOffice.SmartSizeBox = False
        Me.dgMSAOffice.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SingleClick
        Me.dgMSAOffice.TabIndex = 0
        GridStyleInfo1.AutoSize = False
        GridStyleInfo1.BaseStyle = "Standard"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Arial"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.25!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        GridStyleInfo1.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        GridStyleInfo1.ReadOnly = True
        Me.dgMSAOffice.TableStyle = GridStyleInfo1
        Me.dgMSAOffice.Text = "Lar Search"
        Me.dgMSAOffice.UseListChangedEvent = True
        '
        'year
        '
        Me.year.HeaderText = "Year"
        Me.year.MappingName = "year"
        Me.year.StyleInfo.CellValueType = GetType(Integer)
        Me.year.StyleInfo.Clickable = False
        Me.year.StyleInfo.Enabled = False
        Me.year.StyleInfo.Format = "G"
        Me.year.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        Me.year.StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
        '
        'agycd
        '
        Me.agycd.HeaderText = "Agency"
        Me.agycd.MappingName = "agycd"
        Me.agycd.ReadOnly = True
        Me.agycd.StyleInfo.CellValueType = GetType(String)
        Me.agycd.StyleInfo.Clickable = True
        Me.agycd.StyleInfo.Enabled = False
        Me.agycd.StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
        '
        'respid
        '
        Me.respid.HeaderText = "Respondent ID"
        Me.respid.MappingName = "respid"
        Me.respid.ReadOnly = True
        Me.respid.StyleInfo.CellValueType = GetType(String)
        Me.respid.StyleInfo.Clickable = True
        Me.respid.StyleInfo.Enabled = False
        Me.respid.StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
        '
        'msa_code
        '
        Me.msa_code.HeaderText = "MSA/MD"
        Me.msa_code.MappingName = "msa_code"
        Me.msa_code.StyleInfo.CellValueType = GetType(String)
        Me.msa_code.StyleInfo.Format = "G"
        Me.msa_code.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        Me.msa_code.StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
        '
        'msa_name
        '
        Me.msa_name.HeaderText = "MSA/MD Name"
        Me.msa_name.MappingName = "msa_name"
        Me.msa_name.ReadOnly = True
        Me.msa_name.StyleInfo.CellValueType = GetType(String)
        Me.msa_name.StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
        '
        'btnPrint
        '
        Me.btnPrint.AccessibleDescription = "Print button prints the MSA offices displayed"
        Me.btnPrint.AccessibleName = "Print button"
        Me.btnPrint.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnPrint.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrint.Location = New System.Drawing.Point(200, 264)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(88, 23)
        Me.btnPrint.TabIndex = 2
        Me.btnPrint.Text = "&Print"
        '
        'btnExport
        '
        Me.btnExport.AccessibleDescription = "Export button exports the MSA offices displayed"
        Me.btnExport.AccessibleName = "Export button"
        Me.btnExport.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnExport.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExport.Location = New System.Drawing.Point(296, 264)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(88, 23)
        Me.btnExport.TabIndex = 3
        Me.btnExport.Text = "&Export"
        '
        'btnClose
        '
        Me.btnClose.AccessibleDescription = "Close button closes the MSA office window"
        Me.btnClose.AccessibleName = "Close button"
        Me.btnClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(392, 264)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(88, 23)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "&Close"
        '
        'frmMSAOffice
        '
        Me.AccessibleDescription = "MSA Office Window"
        Me.AccessibleName = "MSA Office Window"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(506, 295)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.dgMSAOffice)
        Me.Controls.Add(Me.lblNumberOffices)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMSAOffice"
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.dvMSAOffice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsMSAOffice1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgMSAOffice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
