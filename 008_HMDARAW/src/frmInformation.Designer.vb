<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInformation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents rptViewerLARFormat As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents rptViewerInstitutionFormat As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents rptViewerMSAOffice As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents rptViewerCodeSheet As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents rptViewerDisks As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents rptViewerInstitutions As DataDynamics.ActiveReports.Viewer.Viewer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInformation))
        Me.rptViewerInstitutionFormat = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.rptViewerLARFormat = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.rptViewerMSAOffice = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.rptViewerCodeSheet = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.rptViewerDisks = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.rptViewerInstitutions = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.rptViewerMSAs = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.cbxStateForMSA = New System.Windows.Forms.ComboBox
        Me.lblSelectStateForMSA = New System.Windows.Forms.Label
        Me.rptViewerStates = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.cbxStateForCounty = New System.Windows.Forms.ComboBox
        Me.lblSelectStateForCounty = New System.Windows.Forms.Label
        Me.rptViewerCounties = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.TabControlInformation = New Syncfusion.Windows.Forms.Tools.TabControlAdv
        Me.TabPageInstitutionRecordFormat = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.TabPageLARFormat = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.TabPageMSAOfficeFormat = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.TabPageCodeSheet = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.TabPageDiscs = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.TabPageInstitutions = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.TabPageMSAs = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.TabPageStates = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        Me.TabPageCounties = New Syncfusion.Windows.Forms.Tools.TabPageAdv
        CType(Me.TabControlInformation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlInformation.SuspendLayout()
        Me.TabPageInstitutionRecordFormat.SuspendLayout()
        Me.TabPageLARFormat.SuspendLayout()
        Me.TabPageMSAOfficeFormat.SuspendLayout()
        Me.TabPageCodeSheet.SuspendLayout()
        Me.TabPageDiscs.SuspendLayout()
        Me.TabPageInstitutions.SuspendLayout()
        Me.TabPageMSAs.SuspendLayout()
        Me.TabPageStates.SuspendLayout()
        Me.TabPageCounties.SuspendLayout()
        Me.SuspendLayout()
        '
        'rptViewerInstitutionFormat
        '
        Me.rptViewerInstitutionFormat.AccessibleDescription = "Active Report that displays the Institution Record Format"
        Me.rptViewerInstitutionFormat.AccessibleName = "Institution record format report"
        Me.rptViewerInstitutionFormat.AutoScroll = True
        Me.rptViewerInstitutionFormat.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerInstitutionFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rptViewerInstitutionFormat.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewerInstitutionFormat.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerInstitutionFormat.Location = New System.Drawing.Point(0, 0)
        Me.rptViewerInstitutionFormat.Name = "rptViewerInstitutionFormat"
        Me.rptViewerInstitutionFormat.ReportViewer.AllowSplitter = False
        Me.rptViewerInstitutionFormat.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerInstitutionFormat.ReportViewer.CurrentPage = 0
        Me.rptViewerInstitutionFormat.ReportViewer.MultiplePageCols = 1
        Me.rptViewerInstitutionFormat.ReportViewer.MultiplePageRows = 1
        Me.rptViewerInstitutionFormat.ReportViewer.RulerVisible = False
        Me.rptViewerInstitutionFormat.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewerInstitutionFormat.Size = New System.Drawing.Size(786, 372)
        Me.rptViewerInstitutionFormat.TabIndex = 0
        Me.rptViewerInstitutionFormat.TableOfContents.Text = "Contents"
        Me.rptViewerInstitutionFormat.TableOfContents.Width = 200
        Me.rptViewerInstitutionFormat.TabTitleLength = 35
        Me.rptViewerInstitutionFormat.Toolbar.DisplayToolTips = False
        Me.rptViewerInstitutionFormat.Toolbar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerInstitutionFormat.Toolbar.Visible = False
        '
        'rptViewerLARFormat
        '
        Me.rptViewerLARFormat.AccessibleDescription = "Active Report that displays the LAR Record Format"
        Me.rptViewerLARFormat.AccessibleName = "LAR record format report"
        Me.rptViewerLARFormat.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptViewerLARFormat.AutoScroll = True
        Me.rptViewerLARFormat.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerLARFormat.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewerLARFormat.Location = New System.Drawing.Point(0, 0)
        Me.rptViewerLARFormat.Name = "rptViewerLARFormat"
        Me.rptViewerLARFormat.ReportViewer.AllowSplitter = False
        Me.rptViewerLARFormat.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerLARFormat.ReportViewer.CurrentPage = 0
        Me.rptViewerLARFormat.ReportViewer.MultiplePageCols = 1
        Me.rptViewerLARFormat.ReportViewer.MultiplePageRows = 1
        Me.rptViewerLARFormat.ReportViewer.RulerVisible = False
        Me.rptViewerLARFormat.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewerLARFormat.Size = New System.Drawing.Size(781, 368)
        Me.rptViewerLARFormat.TabIndex = 1
        Me.rptViewerLARFormat.TableOfContents.Text = "Contents"
        Me.rptViewerLARFormat.TableOfContents.Width = 200
        Me.rptViewerLARFormat.TabTitleLength = 35
        Me.rptViewerLARFormat.Toolbar.DisplayToolTips = False
        Me.rptViewerLARFormat.Toolbar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerLARFormat.Toolbar.Visible = False
        '
        'rptViewerMSAOffice
        '
        Me.rptViewerMSAOffice.AccessibleDescription = "Active Report that displays the MSA/MD Record Format"
        Me.rptViewerMSAOffice.AccessibleName = "MSA/MD format report"
        Me.rptViewerMSAOffice.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptViewerMSAOffice.AutoScroll = True
        Me.rptViewerMSAOffice.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerMSAOffice.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewerMSAOffice.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerMSAOffice.Location = New System.Drawing.Point(0, 0)
        Me.rptViewerMSAOffice.Name = "rptViewerMSAOffice"
        Me.rptViewerMSAOffice.ReportViewer.AllowSplitter = False
        Me.rptViewerMSAOffice.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerMSAOffice.ReportViewer.CurrentPage = 0
        Me.rptViewerMSAOffice.ReportViewer.MultiplePageCols = 1
        Me.rptViewerMSAOffice.ReportViewer.MultiplePageRows = 1
        Me.rptViewerMSAOffice.ReportViewer.RulerVisible = False
        Me.rptViewerMSAOffice.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewerMSAOffice.Size = New System.Drawing.Size(781, 368)
        Me.rptViewerMSAOffice.TabIndex = 3
        Me.rptViewerMSAOffice.TableOfContents.Text = "Contents"
        Me.rptViewerMSAOffice.TableOfContents.Width = 200
        Me.rptViewerMSAOffice.TabTitleLength = 35
        Me.rptViewerMSAOffice.Toolbar.DisplayToolTips = False
        Me.rptViewerMSAOffice.Toolbar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerMSAOffice.Toolbar.Visible = False
        '
        'rptViewerCodeSheet
        '
        Me.rptViewerCodeSheet.AccessibleDescription = "Active Report that displays the descriptions for the codes used in the applicatio" & _
            "n"
        Me.rptViewerCodeSheet.AccessibleName = "Code sheet report"
        Me.rptViewerCodeSheet.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptViewerCodeSheet.AutoScroll = True
        Me.rptViewerCodeSheet.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerCodeSheet.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewerCodeSheet.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerCodeSheet.Location = New System.Drawing.Point(0, 0)
        Me.rptViewerCodeSheet.Name = "rptViewerCodeSheet"
        Me.rptViewerCodeSheet.ReportViewer.AllowSplitter = False
        Me.rptViewerCodeSheet.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerCodeSheet.ReportViewer.CurrentPage = 0
        Me.rptViewerCodeSheet.ReportViewer.MultiplePageCols = 1
        Me.rptViewerCodeSheet.ReportViewer.MultiplePageRows = 1
        Me.rptViewerCodeSheet.ReportViewer.RulerVisible = False
        Me.rptViewerCodeSheet.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewerCodeSheet.Size = New System.Drawing.Size(781, 368)
        Me.rptViewerCodeSheet.TabIndex = 4
        Me.rptViewerCodeSheet.TableOfContents.Text = "Contents"
        Me.rptViewerCodeSheet.TableOfContents.Width = 200
        Me.rptViewerCodeSheet.TabTitleLength = 35
        Me.rptViewerCodeSheet.Toolbar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'rptViewerDisks
        '
        Me.rptViewerDisks.AccessibleDescription = "Active Report that displays which states are on which database"
        Me.rptViewerDisks.AccessibleName = "Database report"
        Me.rptViewerDisks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptViewerDisks.AutoScroll = True
        Me.rptViewerDisks.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerDisks.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewerDisks.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerDisks.Location = New System.Drawing.Point(0, 0)
        Me.rptViewerDisks.Name = "rptViewerDisks"
        Me.rptViewerDisks.ReportViewer.AllowSplitter = False
        Me.rptViewerDisks.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerDisks.ReportViewer.CurrentPage = 0
        Me.rptViewerDisks.ReportViewer.MultiplePageCols = 1
        Me.rptViewerDisks.ReportViewer.MultiplePageRows = 1
        Me.rptViewerDisks.ReportViewer.RulerVisible = False
        Me.rptViewerDisks.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewerDisks.Size = New System.Drawing.Size(781, 368)
        Me.rptViewerDisks.TabIndex = 3
        Me.rptViewerDisks.TableOfContents.Text = "Contents"
        Me.rptViewerDisks.TableOfContents.Width = 200
        Me.rptViewerDisks.TabTitleLength = 35
        Me.rptViewerDisks.Toolbar.DisplayToolTips = False
        Me.rptViewerDisks.Toolbar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerDisks.Toolbar.Visible = False
        '
        'rptViewerInstitutions
        '
        Me.rptViewerInstitutions.AccessibleDescription = "Active Report that displays all instiutions"
        Me.rptViewerInstitutions.AccessibleName = "Institution list report"
        Me.rptViewerInstitutions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptViewerInstitutions.AutoScroll = True
        Me.rptViewerInstitutions.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerInstitutions.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewerInstitutions.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerInstitutions.Location = New System.Drawing.Point(0, 0)
        Me.rptViewerInstitutions.Name = "rptViewerInstitutions"
        Me.rptViewerInstitutions.ReportViewer.AllowSplitter = False
        Me.rptViewerInstitutions.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerInstitutions.ReportViewer.CurrentPage = 0
        Me.rptViewerInstitutions.ReportViewer.MultiplePageCols = 1
        Me.rptViewerInstitutions.ReportViewer.MultiplePageRows = 1
        Me.rptViewerInstitutions.ReportViewer.RulerVisible = False
        Me.rptViewerInstitutions.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewerInstitutions.Size = New System.Drawing.Size(781, 368)
        Me.rptViewerInstitutions.TabIndex = 4
        Me.rptViewerInstitutions.TableOfContents.Text = "Contents"
        Me.rptViewerInstitutions.TableOfContents.Width = 200
        Me.rptViewerInstitutions.TabTitleLength = 35
        Me.rptViewerInstitutions.Toolbar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'rptViewerMSAs
        '
        Me.rptViewerMSAs.AccessibleDescription = "Active Report that displays the MSA/MD list"
        Me.rptViewerMSAs.AccessibleName = "MSA/MD List Report"
        Me.rptViewerMSAs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptViewerMSAs.AutoScroll = True
        Me.rptViewerMSAs.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerMSAs.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewerMSAs.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerMSAs.Location = New System.Drawing.Point(0, 0)
        Me.rptViewerMSAs.Name = "rptViewerMSAs"
        Me.rptViewerMSAs.ReportViewer.AllowSplitter = False
        Me.rptViewerMSAs.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerMSAs.ReportViewer.CurrentPage = 0
        Me.rptViewerMSAs.ReportViewer.MultiplePageCols = 1
        Me.rptViewerMSAs.ReportViewer.MultiplePageRows = 1
        Me.rptViewerMSAs.ReportViewer.RulerVisible = False
        Me.rptViewerMSAs.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewerMSAs.Size = New System.Drawing.Size(781, 368)
        Me.rptViewerMSAs.TabIndex = 5
        Me.rptViewerMSAs.TableOfContents.Text = "Contents"
        Me.rptViewerMSAs.TableOfContents.Width = 200
        Me.rptViewerMSAs.TabTitleLength = 35
        Me.rptViewerMSAs.Toolbar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'cbxStateForMSA
        '
        Me.cbxStateForMSA.DisplayMember = "state_code"
        Me.cbxStateForMSA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxStateForMSA.Location = New System.Drawing.Point(470, 4)
        Me.cbxStateForMSA.Name = "cbxStateForMSA"
        Me.cbxStateForMSA.Size = New System.Drawing.Size(224, 22)
        Me.cbxStateForMSA.TabIndex = 1
        Me.cbxStateForMSA.Tag = ""
        '
        'lblSelectStateForMSA
        '
        Me.lblSelectStateForMSA.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectStateForMSA.Location = New System.Drawing.Point(391, 5)
        Me.lblSelectStateForMSA.Name = "lblSelectStateForMSA"
        Me.lblSelectStateForMSA.Size = New System.Drawing.Size(72, 16)
        Me.lblSelectStateForMSA.TabIndex = 0
        Me.lblSelectStateForMSA.Tag = ""
        Me.lblSelectStateForMSA.Text = "Select State:"
        Me.lblSelectStateForMSA.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rptViewerStates
        '
        Me.rptViewerStates.AccessibleDescription = "Active Report that displays the state list"
        Me.rptViewerStates.AccessibleName = "State list report"
        Me.rptViewerStates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptViewerStates.AutoScroll = True
        Me.rptViewerStates.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerStates.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewerStates.Location = New System.Drawing.Point(-1, -1)
        Me.rptViewerStates.Name = "rptViewerStates"
        Me.rptViewerStates.ReportViewer.AllowSplitter = False
        Me.rptViewerStates.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerStates.ReportViewer.CurrentPage = 0
        Me.rptViewerStates.ReportViewer.MultiplePageCols = 1
        Me.rptViewerStates.ReportViewer.MultiplePageRows = 1
        Me.rptViewerStates.ReportViewer.RulerVisible = False
        Me.rptViewerStates.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewerStates.Size = New System.Drawing.Size(781, 368)
        Me.rptViewerStates.TabIndex = 2
        Me.rptViewerStates.TableOfContents.Text = "Contents"
        Me.rptViewerStates.TableOfContents.Width = 200
        Me.rptViewerStates.TabTitleLength = 35
        Me.rptViewerStates.Toolbar.DisplayToolTips = False
        Me.rptViewerStates.Toolbar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerStates.Toolbar.Visible = False
        '
        'cbxStateForCounty
        '
        Me.cbxStateForCounty.DisplayMember = "state_code"
        Me.cbxStateForCounty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxStateForCounty.Location = New System.Drawing.Point(471, 3)
        Me.cbxStateForCounty.Name = "cbxStateForCounty"
        Me.cbxStateForCounty.Size = New System.Drawing.Size(224, 22)
        Me.cbxStateForCounty.TabIndex = 8
        '
        'lblSelectStateForCounty
        '
        Me.lblSelectStateForCounty.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectStateForCounty.Location = New System.Drawing.Point(395, 6)
        Me.lblSelectStateForCounty.Name = "lblSelectStateForCounty"
        Me.lblSelectStateForCounty.Size = New System.Drawing.Size(68, 16)
        Me.lblSelectStateForCounty.TabIndex = 7
        Me.lblSelectStateForCounty.Text = "Select State:"
        Me.lblSelectStateForCounty.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rptViewerCounties
        '
        Me.rptViewerCounties.AccessibleDescription = "Active Report that displays the county list"
        Me.rptViewerCounties.AccessibleName = "County list report"
        Me.rptViewerCounties.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptViewerCounties.AutoScroll = True
        Me.rptViewerCounties.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerCounties.Document = New DataDynamics.ActiveReports.Document.Document("ARNet Document")
        Me.rptViewerCounties.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rptViewerCounties.Location = New System.Drawing.Point(5, 2)
        Me.rptViewerCounties.Name = "rptViewerCounties"
        Me.rptViewerCounties.ReportViewer.AllowSplitter = False
        Me.rptViewerCounties.ReportViewer.BackColor = System.Drawing.SystemColors.Control
        Me.rptViewerCounties.ReportViewer.CurrentPage = 0
        Me.rptViewerCounties.ReportViewer.MultiplePageCols = 1
        Me.rptViewerCounties.ReportViewer.MultiplePageRows = 1
        Me.rptViewerCounties.ReportViewer.RulerVisible = False
        Me.rptViewerCounties.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.Normal
        Me.rptViewerCounties.Size = New System.Drawing.Size(781, 367)
        Me.rptViewerCounties.TabIndex = 6
        Me.rptViewerCounties.TableOfContents.Text = "Contents"
        Me.rptViewerCounties.TableOfContents.Width = 200
        Me.rptViewerCounties.TabTitleLength = 35
        Me.rptViewerCounties.Toolbar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'TabControlInformation
        '
        Me.TabControlInformation.AccessibleDescription = "Information sheet tab pages"
        Me.TabControlInformation.AccessibleName = "Information sheet tab pages"
        Me.TabControlInformation.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTabList
        Me.TabControlInformation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControlInformation.Controls.Add(Me.TabPageInstitutionRecordFormat)
        Me.TabControlInformation.Controls.Add(Me.TabPageLARFormat)
        Me.TabControlInformation.Controls.Add(Me.TabPageMSAOfficeFormat)
        Me.TabControlInformation.Controls.Add(Me.TabPageCodeSheet)
        Me.TabControlInformation.Controls.Add(Me.TabPageDiscs)
        Me.TabControlInformation.Controls.Add(Me.TabPageInstitutions)
        Me.TabControlInformation.Controls.Add(Me.TabPageMSAs)
        Me.TabControlInformation.Controls.Add(Me.TabPageStates)
        Me.TabControlInformation.Controls.Add(Me.TabPageCounties)
        Me.TabControlInformation.Location = New System.Drawing.Point(0, 0)
        Me.TabControlInformation.Name = "TabControlInformation"
        Me.TabControlInformation.Size = New System.Drawing.Size(789, 400)
        Me.TabControlInformation.TabIndex = 0
        '
        'TabPageInstitutionRecordFormat
        '
        Me.TabPageInstitutionRecordFormat.AccessibleDescription = "Institution Record Format"
        Me.TabPageInstitutionRecordFormat.AccessibleName = "Institution Record Format tab page"
        Me.TabPageInstitutionRecordFormat.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageInstitutionRecordFormat.Controls.Add(Me.rptViewerInstitutionFormat)
        Me.TabPageInstitutionRecordFormat.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageInstitutionRecordFormat.Image = Nothing
        Me.TabPageInstitutionRecordFormat.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageInstitutionRecordFormat.Location = New System.Drawing.Point(1, 26)
        Me.TabPageInstitutionRecordFormat.Name = "TabPageInstitutionRecordFormat"
        Me.TabPageInstitutionRecordFormat.Size = New System.Drawing.Size(786, 372)
        Me.TabPageInstitutionRecordFormat.TabFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageInstitutionRecordFormat.TabIndex = 1
        Me.TabPageInstitutionRecordFormat.Text = "Institution Record Format"
        Me.TabPageInstitutionRecordFormat.ThemesEnabled = False
        '
        'TabPageLARFormat
        '
        Me.TabPageLARFormat.AccessibleDescription = "LAR Record Format"
        Me.TabPageLARFormat.AccessibleName = "LAR Record Format tab page"
        Me.TabPageLARFormat.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageLARFormat.Controls.Add(Me.rptViewerLARFormat)
        Me.TabPageLARFormat.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageLARFormat.Image = Nothing
        Me.TabPageLARFormat.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageLARFormat.Location = New System.Drawing.Point(1, 26)
        Me.TabPageLARFormat.Name = "TabPageLARFormat"
        Me.TabPageLARFormat.Size = New System.Drawing.Size(786, 372)
        Me.TabPageLARFormat.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageLARFormat.TabIndex = 1
        Me.TabPageLARFormat.Text = "LAR Format"
        Me.TabPageLARFormat.ThemesEnabled = False
        '
        'TabPageMSAOfficeFormat
        '
        Me.TabPageMSAOfficeFormat.AccessibleDescription = "MSA Office Format"
        Me.TabPageMSAOfficeFormat.AccessibleName = "MSA Office Format tab page"
        Me.TabPageMSAOfficeFormat.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageMSAOfficeFormat.Controls.Add(Me.rptViewerMSAOffice)
        Me.TabPageMSAOfficeFormat.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageMSAOfficeFormat.Image = Nothing
        Me.TabPageMSAOfficeFormat.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageMSAOfficeFormat.Location = New System.Drawing.Point(1, 26)
        Me.TabPageMSAOfficeFormat.Name = "TabPageMSAOfficeFormat"
        Me.TabPageMSAOfficeFormat.Size = New System.Drawing.Size(786, 372)
        Me.TabPageMSAOfficeFormat.TabFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageMSAOfficeFormat.TabIndex = 2
        Me.TabPageMSAOfficeFormat.Text = "MSA/MD Office Format"
        Me.TabPageMSAOfficeFormat.ThemesEnabled = False
        '
        'TabPageCodeSheet
        '
        Me.TabPageCodeSheet.AccessibleDescription = "Code Sheet"
        Me.TabPageCodeSheet.AccessibleName = "Code Sheet tab page"
        Me.TabPageCodeSheet.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageCodeSheet.Controls.Add(Me.rptViewerCodeSheet)
        Me.TabPageCodeSheet.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageCodeSheet.Image = Nothing
        Me.TabPageCodeSheet.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageCodeSheet.Location = New System.Drawing.Point(1, 26)
        Me.TabPageCodeSheet.Name = "TabPageCodeSheet"
        Me.TabPageCodeSheet.Size = New System.Drawing.Size(786, 372)
        Me.TabPageCodeSheet.TabFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageCodeSheet.TabIndex = 3
        Me.TabPageCodeSheet.Text = "LAR Code Sheet"
        Me.TabPageCodeSheet.ThemesEnabled = False
        '
        'TabPageDiscs
        '
        Me.TabPageDiscs.AccessibleDescription = "Databases tab page lists which states are on which database"
        Me.TabPageDiscs.AccessibleName = "Databases tab page"
        Me.TabPageDiscs.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageDiscs.Controls.Add(Me.rptViewerDisks)
        Me.TabPageDiscs.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageDiscs.Image = Nothing
        Me.TabPageDiscs.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageDiscs.Location = New System.Drawing.Point(1, 26)
        Me.TabPageDiscs.Name = "TabPageDiscs"
        Me.TabPageDiscs.Size = New System.Drawing.Size(786, 372)
        Me.TabPageDiscs.TabFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageDiscs.TabIndex = 4
        Me.TabPageDiscs.Text = "Databases"
        Me.TabPageDiscs.ThemesEnabled = False
        '
        'TabPageInstitutions
        '
        Me.TabPageInstitutions.AccessibleDescription = "Institutions tab page lists all institutions"
        Me.TabPageInstitutions.AccessibleName = "Institutions tab page"
        Me.TabPageInstitutions.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageInstitutions.Controls.Add(Me.rptViewerInstitutions)
        Me.TabPageInstitutions.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageInstitutions.Image = Nothing
        Me.TabPageInstitutions.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageInstitutions.Location = New System.Drawing.Point(1, 26)
        Me.TabPageInstitutions.Name = "TabPageInstitutions"
        Me.TabPageInstitutions.Size = New System.Drawing.Size(786, 372)
        Me.TabPageInstitutions.TabFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageInstitutions.TabIndex = 6
        Me.TabPageInstitutions.Text = "Institutions"
        Me.TabPageInstitutions.ThemesEnabled = False
        '
        'TabPageMSAs
        '
        Me.TabPageMSAs.AccessibleDescription = "MSA/MD tab page lists all MSA/MDs and allows the user to filter by state"
        Me.TabPageMSAs.AccessibleName = "MSA/MD tab page"
        Me.TabPageMSAs.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageMSAs.Controls.Add(Me.lblSelectStateForMSA)
        Me.TabPageMSAs.Controls.Add(Me.cbxStateForMSA)
        Me.TabPageMSAs.Controls.Add(Me.rptViewerMSAs)
        Me.TabPageMSAs.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageMSAs.Image = Nothing
        Me.TabPageMSAs.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageMSAs.Location = New System.Drawing.Point(1, 26)
        Me.TabPageMSAs.Name = "TabPageMSAs"
        Me.TabPageMSAs.Size = New System.Drawing.Size(786, 372)
        Me.TabPageMSAs.TabFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageMSAs.TabIndex = 7
        Me.TabPageMSAs.Text = "MSA/MD"
        Me.TabPageMSAs.ThemesEnabled = False
        '
        'TabPageStates
        '
        Me.TabPageStates.AccessibleDescription = "States tab page lists all states"
        Me.TabPageStates.AccessibleName = "States tab page"
        Me.TabPageStates.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageStates.Controls.Add(Me.rptViewerStates)
        Me.TabPageStates.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageStates.Image = Nothing
        Me.TabPageStates.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageStates.Location = New System.Drawing.Point(1, 26)
        Me.TabPageStates.Name = "TabPageStates"
        Me.TabPageStates.Size = New System.Drawing.Size(786, 372)
        Me.TabPageStates.TabFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageStates.TabIndex = 8
        Me.TabPageStates.Text = "States"
        Me.TabPageStates.ThemesEnabled = False
        '
        'TabPageCounties
        '
        Me.TabPageCounties.AccessibleDescription = "Counties tab page lists all counties and allows the user to filter by state"
        Me.TabPageCounties.AccessibleName = "Counties tab page"
        Me.TabPageCounties.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.TabPageCounties.Controls.Add(Me.cbxStateForCounty)
        Me.TabPageCounties.Controls.Add(Me.lblSelectStateForCounty)
        Me.TabPageCounties.Controls.Add(Me.rptViewerCounties)
        Me.TabPageCounties.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageCounties.Image = Nothing
        Me.TabPageCounties.ImageSize = New System.Drawing.Size(16, 16)
        Me.TabPageCounties.Location = New System.Drawing.Point(1, 26)
        Me.TabPageCounties.Name = "TabPageCounties"
        Me.TabPageCounties.Size = New System.Drawing.Size(786, 372)
        Me.TabPageCounties.TabFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageCounties.TabIndex = 9
        Me.TabPageCounties.Text = "Counties"
        Me.TabPageCounties.ThemesEnabled = False
        '
        'frmInformation
        '
        Me.AccessibleDescription = "Information sheet contains multiple tab pages that display reference information" & _
            " such as raw data export formats."
        Me.AccessibleName = "Information sheet window"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Document
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(797, 405)
        Me.Controls.Add(Me.TabControlInformation)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmInformation"
        Me.ShowInTaskbar = False
        Me.TopMost = True
        CType(Me.TabControlInformation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlInformation.ResumeLayout(False)
        Me.TabPageInstitutionRecordFormat.ResumeLayout(False)
        Me.TabPageLARFormat.ResumeLayout(False)
        Me.TabPageMSAOfficeFormat.ResumeLayout(False)
        Me.TabPageCodeSheet.ResumeLayout(False)
        Me.TabPageDiscs.ResumeLayout(False)
        Me.TabPageInstitutions.ResumeLayout(False)
        Me.TabPageMSAs.ResumeLayout(False)
        Me.TabPageStates.ResumeLayout(False)
        Me.TabPageCounties.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cbxStateForMSA As System.Windows.Forms.ComboBox
    Friend WithEvents rptViewerCounties As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents rptViewerStates As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents lblSelectStateForMSA As System.Windows.Forms.Label
    Friend WithEvents cbxStateForCounty As System.Windows.Forms.ComboBox
    Friend WithEvents lblSelectStateForCounty As System.Windows.Forms.Label
    Friend WithEvents rptViewerMSAs As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents TabControlInformation As Syncfusion.Windows.Forms.Tools.TabControlAdv
    Friend WithEvents TabPageLARFormat As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents TabPageMSAOfficeFormat As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents TabPageCodeSheet As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents TabPageDiscs As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents TabPageInstitutions As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents TabPageMSAs As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents TabPageStates As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents TabPageCounties As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents TabPageInstitutionRecordFormat As Syncfusion.Windows.Forms.Tools.TabPageAdv
End Class
