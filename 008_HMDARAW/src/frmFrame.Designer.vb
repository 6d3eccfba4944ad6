<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFrame
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents menuRawData As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem33 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolBarRawData As System.Windows.Forms.ToolBar
    Friend WithEvents toolbtnLarSearch As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuFile As System.Windows.Forms.MenuItem
    Friend WithEvents menuUtils As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents toolbtnInsSearch As System.Windows.Forms.ToolBarButton
    Friend WithEvents toolbtnInformation As System.Windows.Forms.ToolBarButton
    Friend WithEvents toolbtnPrint As System.Windows.Forms.ToolBarButton
    Friend WithEvents toolbtnHelp As System.Windows.Forms.ToolBarButton
    Friend WithEvents toolbtnExit As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuitemPrint As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemLarSearch As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemInformation As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemTip As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAbout As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemDisplayWarnings As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExportAllInstRecords As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExportLARCDs As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExportAllMSAOffices As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExportAllMSADescr As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExportLARbyAgency As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAgency1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAgency2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAgency3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAgency5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAgency7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemDataBaseOptions As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAgency8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExportLARCD As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemFileSeparator1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemFileSeparator2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemUtilsSeparator1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemUtilsSeparator2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemUtilsSeparator3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemInstitutionSearch As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemPrintSetup As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemHelpContents As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemUsingHelp As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents MenuItemCD1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemCD2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemCD3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAgency9 As System.Windows.Forms.MenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFrame))
        Me.menuRawData = New System.Windows.Forms.MainMenu(Me.components)
        Me.menuFile = New System.Windows.Forms.MenuItem()
        Me.MenuItemLarSearch = New System.Windows.Forms.MenuItem()
        Me.MenuItemInstitutionSearch = New System.Windows.Forms.MenuItem()
        Me.MenuItemInformation = New System.Windows.Forms.MenuItem()
        Me.MenuItemFileSeparator1 = New System.Windows.Forms.MenuItem()
        Me.menuitemPrint = New System.Windows.Forms.MenuItem()
        Me.MenuItemPrintSetup = New System.Windows.Forms.MenuItem()
        Me.MenuItemFileSeparator2 = New System.Windows.Forms.MenuItem()
        Me.MenuItemExit = New System.Windows.Forms.MenuItem()
        Me.menuUtils = New System.Windows.Forms.MenuItem()
        Me.MenuItemExportAllInstRecords = New System.Windows.Forms.MenuItem()
        Me.MenuItemExportLARCDs = New System.Windows.Forms.MenuItem()
        Me.MenuItemCD1 = New System.Windows.Forms.MenuItem()
        Me.MenuItemCD2 = New System.Windows.Forms.MenuItem()
        Me.MenuItemCD3 = New System.Windows.Forms.MenuItem()
        Me.MenuItemUtilsSeparator1 = New System.Windows.Forms.MenuItem()
        Me.MenuItemExportLARCD = New System.Windows.Forms.MenuItem()
        Me.MenuItemExportAllMSAOffices = New System.Windows.Forms.MenuItem()
        Me.MenuItemExportAllMSADescr = New System.Windows.Forms.MenuItem()
        Me.MenuItemUtilsSeparator2 = New System.Windows.Forms.MenuItem()
        Me.MenuItemExportLARbyAgency = New System.Windows.Forms.MenuItem()
        Me.MenuItemAgency1 = New System.Windows.Forms.MenuItem()
        Me.MenuItemAgency2 = New System.Windows.Forms.MenuItem()
        Me.MenuItemAgency3 = New System.Windows.Forms.MenuItem()
        Me.MenuItemAgency5 = New System.Windows.Forms.MenuItem()
        Me.MenuItemAgency7 = New System.Windows.Forms.MenuItem()
        Me.MenuItemAgency8 = New System.Windows.Forms.MenuItem()
        Me.MenuItemAgency9 = New System.Windows.Forms.MenuItem()
        Me.MenuItemDisplayWarnings = New System.Windows.Forms.MenuItem()
        Me.MenuItemUtilsSeparator3 = New System.Windows.Forms.MenuItem()
        Me.MenuItemDataBaseOptions = New System.Windows.Forms.MenuItem()
        Me.menuHelp = New System.Windows.Forms.MenuItem()
        Me.MenuItemTip = New System.Windows.Forms.MenuItem()
        Me.MenuItem33 = New System.Windows.Forms.MenuItem()
        Me.MenuItemHelpContents = New System.Windows.Forms.MenuItem()
        Me.MenuItemUsingHelp = New System.Windows.Forms.MenuItem()
        Me.MenuItemAbout = New System.Windows.Forms.MenuItem()
        Me.ToolBarRawData = New System.Windows.Forms.ToolBar()
        Me.toolbtnLarSearch = New System.Windows.Forms.ToolBarButton()
        Me.toolbtnInsSearch = New System.Windows.Forms.ToolBarButton()
        Me.toolbtnInformation = New System.Windows.Forms.ToolBarButton()
        Me.toolbtnPrint = New System.Windows.Forms.ToolBarButton()
        Me.toolbtnHelp = New System.Windows.Forms.ToolBarButton()
        Me.toolbtnExit = New System.Windows.Forms.ToolBarButton()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'menuRawData
        '
        Me.menuRawData.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile, Me.menuUtils, Me.menuHelp})
        '
        'menuFile
        '
        Me.menuFile.Index = 0
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemLarSearch, Me.MenuItemInstitutionSearch, Me.MenuItemInformation, Me.MenuItemFileSeparator1, Me.menuitemPrint, Me.MenuItemPrintSetup, Me.MenuItemFileSeparator2, Me.MenuItemExit})
        Me.menuFile.Text = "&File"
        '
        'MenuItemLarSearch
        '
        Me.MenuItemLarSearch.Index = 0
        Me.MenuItemLarSearch.Shortcut = System.Windows.Forms.Shortcut.CtrlL
        Me.MenuItemLarSearch.Text = "&LAR Search"
        '
        'MenuItemInstitutionSearch
        '
        Me.MenuItemInstitutionSearch.Index = 1
        Me.MenuItemInstitutionSearch.Shortcut = System.Windows.Forms.Shortcut.CtrlT
        Me.MenuItemInstitutionSearch.Text = "Ins&titution Search"
        '
        'MenuItemInformation
        '
        Me.MenuItemInformation.Index = 2
        Me.MenuItemInformation.Shortcut = System.Windows.Forms.Shortcut.CtrlI
        Me.MenuItemInformation.Text = "&Information"
        '
        'MenuItemFileSeparator1
        '
        Me.MenuItemFileSeparator1.Index = 3
        Me.MenuItemFileSeparator1.Text = "-"
        '
        'menuitemPrint
        '
        Me.menuitemPrint.Enabled = False
        Me.menuitemPrint.Index = 4
        Me.menuitemPrint.Text = "&Print"
        '
        'MenuItemPrintSetup
        '
        Me.MenuItemPrintSetup.Index = 5
        Me.MenuItemPrintSetup.Text = "Print &Setup"
        '
        'MenuItemFileSeparator2
        '
        Me.MenuItemFileSeparator2.Index = 6
        Me.MenuItemFileSeparator2.Text = "-"
        '
        'MenuItemExit
        '
        Me.MenuItemExit.Index = 7
        Me.MenuItemExit.Text = "E&xit"
        '
        'menuUtils
        '
        Me.menuUtils.Index = 1
        Me.menuUtils.MdiList = True
        Me.menuUtils.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemExportAllInstRecords, Me.MenuItemExportLARCDs, Me.MenuItemUtilsSeparator1, Me.MenuItemExportLARCD, Me.MenuItemExportAllMSAOffices, Me.MenuItemExportAllMSADescr, Me.MenuItemUtilsSeparator2, Me.MenuItemExportLARbyAgency, Me.MenuItemDisplayWarnings, Me.MenuItemUtilsSeparator3, Me.MenuItemDataBaseOptions})
        Me.menuUtils.Text = "&Utils"
        '
        'MenuItemExportAllInstRecords
        '
        Me.MenuItemExportAllInstRecords.Index = 0
        Me.MenuItemExportAllInstRecords.Text = "Export All &Institution Records"
        '
        'MenuItemExportLARCDs
        '
        Me.MenuItemExportLARCDs.Index = 1
        Me.MenuItemExportLARCDs.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemCD1, Me.MenuItemCD2, Me.MenuItemCD3})
        Me.MenuItemExportLARCDs.Text = "&Export LAR Databases"
        '
        'MenuItemCD1
        '
        Me.MenuItemCD1.Index = 0
        Me.MenuItemCD1.Text = "Database &1"
        '
        'MenuItemCD2
        '
        Me.MenuItemCD2.Index = 1
        Me.MenuItemCD2.Text = "Database &2"
        '
        'MenuItemCD3
        '
        Me.MenuItemCD3.Index = 2
        Me.MenuItemCD3.Text = "Database &3"
        '
        'MenuItemUtilsSeparator1
        '
        Me.MenuItemUtilsSeparator1.Index = 2
        Me.MenuItemUtilsSeparator1.Text = "-"
        '
        'MenuItemExportLARCD
        '
        Me.MenuItemExportLARCD.Index = 3
        Me.MenuItemExportLARCD.Text = "&Export LAR Database"
        '
        'MenuItemExportAllMSAOffices
        '
        Me.MenuItemExportAllMSAOffices.Index = 4
        Me.MenuItemExportAllMSAOffices.Text = "Export All &MSA/MD Office Info"
        '
        'MenuItemExportAllMSADescr
        '
        Me.MenuItemExportAllMSADescr.Index = 5
        Me.MenuItemExportAllMSADescr.Text = "Export All MSA/MD &Descriptions"
        '
        'MenuItemUtilsSeparator2
        '
        Me.MenuItemUtilsSeparator2.Index = 6
        Me.MenuItemUtilsSeparator2.Text = "-"
        '
        'MenuItemExportLARbyAgency
        '
        Me.MenuItemExportLARbyAgency.Index = 7
        Me.MenuItemExportLARbyAgency.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemAgency1, Me.MenuItemAgency2, Me.MenuItemAgency3, Me.MenuItemAgency5, Me.MenuItemAgency7, Me.MenuItemAgency8, Me.MenuItemAgency9})
        Me.MenuItemExportLARbyAgency.Text = "Export LAR By &Agency"
        '
        'MenuItemAgency1
        '
        Me.MenuItemAgency1.Index = 0
        Me.MenuItemAgency1.Text = "Agency &1 (OCC)"
        '
        'MenuItemAgency2
        '
        Me.MenuItemAgency2.Index = 1
        Me.MenuItemAgency2.Text = "Agency &2 (FRS)"
        '
        'MenuItemAgency3
        '
        Me.MenuItemAgency3.Index = 2
        Me.MenuItemAgency3.Text = "Agency &3 (FDIC)"
        '
        'MenuItemAgency5
        '
        Me.MenuItemAgency5.Index = 3
        Me.MenuItemAgency5.Text = "Agency &5 (NCUA)"
        '
        'MenuItemAgency7
        '
        Me.MenuItemAgency7.Index = 4
        Me.MenuItemAgency7.Text = "Agency &7 (HUD)"
        '
        'MenuItemAgency8
        '
        Me.MenuItemAgency8.Index = 5
        Me.MenuItemAgency8.Text = "Agency &8 (PMIC)"
        '
        'MenuItemAgency9
        '
        Me.MenuItemAgency9.Index = 6
        Me.MenuItemAgency9.Text = "Agency &9 (CFPB)"
        '
        'MenuItemDisplayWarnings
        '
        Me.MenuItemDisplayWarnings.Checked = True
        Me.MenuItemDisplayWarnings.Index = 8
        Me.MenuItemDisplayWarnings.Text = "Display &Warnings"
        '
        'MenuItemUtilsSeparator3
        '
        Me.MenuItemUtilsSeparator3.Index = 9
        Me.MenuItemUtilsSeparator3.Text = "-"
        '
        'MenuItemDataBaseOptions
        '
        Me.MenuItemDataBaseOptions.Index = 10
        Me.MenuItemDataBaseOptions.Text = "Database &Options"
        '
        'menuHelp
        '
        Me.menuHelp.Index = 2
        Me.menuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemTip, Me.MenuItem33, Me.MenuItemHelpContents, Me.MenuItemUsingHelp, Me.MenuItemAbout})
        Me.menuHelp.Text = "&Help"
        '
        'MenuItemTip
        '
        Me.MenuItemTip.Index = 0
        Me.MenuItemTip.Text = "&Tip of the Day..."
        '
        'MenuItem33
        '
        Me.MenuItem33.Index = 1
        Me.MenuItem33.Text = "-"
        '
        'MenuItemHelpContents
        '
        Me.MenuItemHelpContents.Index = 2
        Me.MenuItemHelpContents.Text = "&Contents"
        '
        'MenuItemUsingHelp
        '
        Me.MenuItemUsingHelp.Enabled = False
        Me.MenuItemUsingHelp.Index = 3
        Me.MenuItemUsingHelp.Text = "Using Windows &Help"
        Me.MenuItemUsingHelp.Visible = False
        '
        'MenuItemAbout
        '
        Me.MenuItemAbout.Index = 4
        Me.MenuItemAbout.Text = "About &Raw Data"
        '
        'ToolBarRawData
        '
        Me.ToolBarRawData.AccessibleDescription = "Main application toolbar"
        Me.ToolBarRawData.AccessibleName = "Main application toolbar"
        Me.ToolBarRawData.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar
        Me.ToolBarRawData.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.toolbtnLarSearch, Me.toolbtnInsSearch, Me.toolbtnInformation, Me.toolbtnPrint, Me.toolbtnHelp, Me.toolbtnExit})
        Me.ToolBarRawData.ButtonSize = New System.Drawing.Size(65, 35)
        Me.ToolBarRawData.DropDownArrows = True
        Me.ToolBarRawData.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolBarRawData.Location = New System.Drawing.Point(0, 0)
        Me.ToolBarRawData.Name = "ToolBarRawData"
        Me.ToolBarRawData.ShowToolTips = True
        Me.ToolBarRawData.Size = New System.Drawing.Size(536, 41)
        Me.ToolBarRawData.TabIndex = 0
        Me.ToolBarRawData.Wrappable = False
        '
        'toolbtnLarSearch
        '
        Me.toolbtnLarSearch.Name = "toolbtnLarSearch"
        Me.toolbtnLarSearch.Text = "LAR Search"
        Me.toolbtnLarSearch.ToolTipText = "LAR Search"
        '
        'toolbtnInsSearch
        '
        Me.toolbtnInsSearch.Name = "toolbtnInsSearch"
        Me.toolbtnInsSearch.Text = "Ins. Search"
        Me.toolbtnInsSearch.ToolTipText = "Institution Search"
        '
        'toolbtnInformation
        '
        Me.toolbtnInformation.Name = "toolbtnInformation"
        Me.toolbtnInformation.Text = "Information"
        Me.toolbtnInformation.ToolTipText = "Information"
        '
        'toolbtnPrint
        '
        Me.toolbtnPrint.Name = "toolbtnPrint"
        Me.toolbtnPrint.Text = "Print"
        Me.toolbtnPrint.ToolTipText = "Print"
        Me.toolbtnPrint.Visible = False
        '
        'toolbtnHelp
        '
        Me.toolbtnHelp.Name = "toolbtnHelp"
        Me.toolbtnHelp.Text = "Help"
        Me.toolbtnHelp.ToolTipText = "Help"
        '
        'toolbtnExit
        '
        Me.toolbtnExit.Name = "toolbtnExit"
        Me.toolbtnExit.Text = "Exit"
        Me.toolbtnExit.ToolTipText = "Exit"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "")
        '
        'StatusBar1
        '
        Me.StatusBar1.AccessibleDescription = "Displays information about the current operation, state of the application"
        Me.StatusBar1.AccessibleName = "Status Bar"
        Me.StatusBar1.AccessibleRole = System.Windows.Forms.AccessibleRole.StatusBar
        Me.StatusBar1.AllowDrop = True
        Me.StatusBar1.Location = New System.Drawing.Point(0, 209)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(536, 16)
        Me.StatusBar1.TabIndex = 1
        Me.StatusBar1.Text = "Ready"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "hmdaraw.chm"
        '
        'frmFrame
        '
        Me.AccessibleDescription = "Main Application window"
        Me.AccessibleName = "Main Application window"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Application
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(536, 225)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.ToolBarRawData)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.menuRawData
        Me.Name = "frmFrame"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
