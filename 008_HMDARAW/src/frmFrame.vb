''' <summary>
''' The MDI main window. It hosts the search and information screens, routes menu and toolbar
''' commands to them, and releases database resources when it closes.
''' </summary>
Public Class frmFrame

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmFrame_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        'This method handles the problems associated with the snapshot
        'screen' is maximized. If it is maximized, reports draw
        'their contents as the search screen appears. Thus, if
        'snapshot screen is opened and after that if you open search
        'form, SnapShot Screen is moved to back side, strange happens.
        If Not classReferenceManager._frmTSSearch Is Nothing Then
            ' A hidden search form is left where it is, so only a visible one is raised above the
            ' other windows.
            If classReferenceManager._frmTSSearch.Visible Then
                classReferenceManager._frmTSSearch.BringToFront()
            End If
        End If
    End Sub


    Private Sub frmFrame_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Mono raises Load a second time when ShowInTaskbar below recreates the window.
        Static blnLoaded As Boolean
        If blnLoaded Then Return Else blnLoaded = True

        '*********************************************************
        'Display warnings if the flag is set at the time of opening
        'the database result
        '*********************************************************
        If intWarningCount <= 0 Then MenuItemDisplayWarnings.Checked = False

        'Show/hide menu items depending on the application name
        If strAppName = "HMDA" Then
            Me.MenuItemAgency8.Visible = False
            Me.MenuItemExportLARCD.Visible = False
        Else
            Me.MenuItemAgency1.Visible = False
            Me.MenuItemAgency2.Visible = False
            Me.MenuItemAgency3.Visible = False
            Me.MenuItemAgency5.Visible = False
            Me.MenuItemAgency7.Visible = False
            Me.MenuItemAgency9.Visible = False
            Me.MenuItemExportLARCDs.Visible = False
        End If

        ' The comparison ignores case. The separator is hidden along with Database Options, so the
        ' Utils menu does not end on a separator line.
        If strCheckCD.ToUpper = "NO" Then
            Me.MenuItemDataBaseOptions.Visible = False
            Me.MenuItemUtilsSeparator3.Visible = False
        End If

        '*********************************************************
        'Load the main LAR search screen and display it after
        'adjusting in the MDI form
        '*********************************************************
        classReferenceManager._frmLarSearch.MdiParent = Me
        ' The LAR search form is shown and its messages are processed before it is docked and its
        ' advanced panel hidden, so those changes apply to a form that is already displayed.
        classReferenceManager._frmLarSearch.Show()

        System.Windows.Forms.Application.DoEvents()

        'Adjust the screen so that the toolbar is visible
        classReferenceManager._frmLarSearch.Dock = System.Windows.Forms.DockStyle.Fill
        'Make the Search panel invisible
        classReferenceManager._frmLarSearch.pnlAdvancedSearch.Visible = False

        'The advanced search screen flags were added sepcifically for this project
        'The snapshot flag is set to false when the program opens. Once you
        'create a snapshot, the label directs the user to create new snapshot from
        'basic search screen only. But after a while if this screen goes out of
        'focus this flag is set to FALSE. The flag is reset in the the master large
        'search screen Activated function 20060415
        classReferenceManager._frmLarSearch.ClearAllSnapShotVariables()

        'Load the toolbar buttons
        Me.ToolBarRawData.ImageList = Me.ImageList1
        ' These positions (0 to 5) must stay in the same order as eToolBarButtonsForTheProject and
        ' as the six images in ImageList1. Moving a button changes both its icon and the action it
        ' runs.
        ToolBarRawData.Buttons(0).Text = "LAR Search"
        ToolBarRawData.Buttons(0).ImageIndex = 0
        ToolBarRawData.Buttons(1).Text = "Ins. Search"
        ToolBarRawData.Buttons(1).ImageIndex = 1
        ToolBarRawData.Buttons(2).Text = "Information"
        ToolBarRawData.Buttons(2).ImageIndex = 2
        ToolBarRawData.Buttons(3).Text = "Print"
        ToolBarRawData.Buttons(3).ImageIndex = 3
        ToolBarRawData.Buttons(4).Text = "Help"
        ToolBarRawData.Buttons(4).ImageIndex = 4
        ToolBarRawData.Buttons(5).Text = "Exit"
        ToolBarRawData.Buttons(5).ImageIndex = 5
        ToolBarRawData.Refresh()

        'Stop showing scrollbars to the frame.
        Me.AutoScroll = False
        ' Scrollbars are turned off so the docked child fills the client area without a scrolled
        ' frame.
        Me.VScroll = False
        Me.HScroll = False

        'May be red or green error, close all dialogs
        classReferenceManager._frmDisplayMessage.Close()

        'We will bring up the initial screen here!
        Call ShowSplash()

        'Status screen was showing red border. Looks terrible from RHS.
        classReferenceManager._frmFrame.WindowState = FormWindowState.Maximized
        classReferenceManager._frmFrame.ShowInTaskbar = True

        '**********************************************************************
        'Reset the criteria of the basic and advanced search screens
        '**********************************************************************
        classReferenceManager._frmLarSearch._ucSearch.ResetSearchCriteria()
        ' Both search screens start with cleared criteria every time the frame loads.
        classReferenceManager._frmLarSearch._ucAdvancedSearch.ResetAdvancedSearchCriteria()

        If strTips.ToUpper = "YES" Then
            ' The tip dialog is modal, so the rest of Load waits until it is closed.
            Call MenuItemTip_Click(Nothing, Nothing)
        End If

        Application.DoEvents()

    End Sub

    Private Sub frmFrame_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Mono's Application.Exit below raises Closing on this form again.
        Static blnClosing As Boolean
        If blnClosing Then Return Else blnClosing = True

        'Close all MDI children forms, if any.
        Dim frmChild As Form
        ' Child forms close before ApplicationCleanUp, while the connections and data sets they
        ' may still use are open. Closing is never cancelled, so the application always exits from
        ' here.
        For Each frmChild In Me.MdiChildren
            frmChild.Close()
        Next

        'Call routine to close connections to Database, release memory and cleanup
        Call ApplicationCleanUp()
        'Close the entire application
        System.Windows.Forms.Application.Exit()

    End Sub


    Private Sub MenuItemLarSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemLarSearch.Click
        'Bring the active window if exist!
        Call DisplayLARSearchScreen()
    End Sub

    Private Sub MenuItemInstitutionSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemInstitutionSearch.Click
        ' Institution search always goes through the LAR search form's button handler, so it
        ' depends on that form existing.
        classReferenceManager._frmLarSearch.btnInstSearch_Click(Nothing, Nothing)
    End Sub

    Private Sub MenuItemInformation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemInformation.Click
        'Shows available HMDA institutions as well as reference samples 
        Call DisplayInformationScreen()
    End Sub

    Private Sub menuitemPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemPrint.Click
        Call PrintDocument()
    End Sub

    Private Sub MenuItemExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemExit.Click
        Me.Close()
    End Sub


    Private Sub MenuItemPrintSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemPrintSetup.Click

        'Display a dialog box for printer setup.

        Dim ctlPrinter As New ucPrinters
        Dim frmTemp As New System.Windows.Forms.Form

        Try

            With frmTemp
                .Width = ctlPrinter.Width
                .Height = ctlPrinter.Height
                .WindowState = System.Windows.Forms.FormWindowState.Normal
                .StartPosition = FormStartPosition.CenterScreen
                .ControlBox = True
                .MaximizeBox = False
                .MinimizeBox = False
                .Text = "Printer Setup"
                .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
                .TopMost = True  'In case HMDA title screen is thrown off the screen!
                .Controls.Add(ctlPrinter)
                ' The printer control is the only control added, so item 0 is that control.
                .Controls.Item(0).Dock = DockStyle.Fill
                .ShowInTaskbar = False
                .TopMost = True
                .ShowDialog()
            End With

        Catch exp As Exception
            MessageBox.Show(exp.Message, "Unable to open printer setup dialog")
        Finally
            frmTemp.Dispose()
            ctlPrinter.Dispose()
        End Try

    End Sub

    Private Sub DisplayLARSearchScreen()
        Dim frmTemp As Form
        frmTemp = IsFormLoaded("frmLarSearch")
        ' Nothing happens if the LAR search form is not open. Unlike the Information screen, it is
        ' never recreated here.
        If frmTemp IsNot Nothing Then ActivateMDIChildForm(frmTemp)
    End Sub

    Private Sub DisplayInformationScreen()

        Dim frmTemp As Form

        frmTemp = IsFormLoaded("frmInformation")

        ' Only one Information screen exists at a time. It is found by its form Name, and an
        ' existing one is activated instead of opening a second copy.
        If frmTemp Is Nothing Then
            classReferenceManager._frmInformation = New frmInformation
            classReferenceManager._frmInformation.MdiParent = Me
            classReferenceManager._frmInformation.Show()
            classReferenceManager._frmInformation.Dock = DockStyle.Fill
            System.Windows.Forms.Application.DoEvents()
        Else
            ActivateMDIChildForm(frmTemp)
        End If

    End Sub

    Private Sub PrintDocument()

        Try

            ' The branch follows the active child window's Name. Any exception is shown and logged
            ' as a warning, and Finally restores the cursor even on the Information branch, which
            ' never changed it.
            Select Case ActiveMdiChild.Name

                Case "frmLarSearch"
                    Dim intCurrentRow As Integer

                    ' Only the LAR branch sets the wait cursor. The reset below is repeated in
                    ' Finally so that a failed print does not leave the cursor stuck.
                    Call SetCursorForMainLARScreenControls(System.Windows.Forms.Cursors.WaitCursor)

                    '******************************************************************************
                    ' Refresh the loan details report with the current row on 
                    ' the lar search grid. 20110923
                    '******************************************************************************
                    intCurrentRow = classReferenceManager._frmLarSearch.GetCurrentRow()
                    ' GetCurrentRow is treated as one-based, so the report is refreshed with the
                    ' zero-based index; for example, grid row 3 refreshes index 2. When it returns
                    ' 0 or less, the report is not refreshed and prints whatever it last held.
                    If intCurrentRow > 0 Then classReferenceManager._frmLarSearch.RefreshLoanDetailReport(intCurrentRow - 1)

                    classReferenceManager._frmLarSearch._rptLoanDetail.Document.Name = "Loan Application Detail"
                    ' Printer settings are reinitialized first and the default printer name is set
                    ' afterwards, so the name is not reset by the reinitialize call.
                    classReferenceManager._frmLarSearch._rptLoanDetail.Document.Printer.Reinitialize()
                    classReferenceManager._frmLarSearch._rptLoanDetail.Document.Printer.PrinterName = DefaultPrinterName
                    classReferenceManager._frmLarSearch._rptLoanDetail.Document.Print(True, True)
                    Call SetCursorForMainLARScreenControls(System.Windows.Forms.Cursors.Default)

                Case "frmInformation"

                    ' Each tab index selects its own report viewer, from 0 (institution format) to
                    ' 8 (counties). A tab added past 8, or reordered, prints nothing until a
                    ' matching case is added here.
                    Select Case classReferenceManager._frmInformation.TabControlInformation.SelectedIndex

                        Case 0
                            classReferenceManager._frmInformation.rptViewerInstitutionFormat.Document.Name = "Institution Record Format"
                            classReferenceManager._frmInformation.rptViewerInstitutionFormat.Document.Printer.Reinitialize()
                            classReferenceManager._frmInformation.rptViewerInstitutionFormat.Document.Printer.PrinterName = DefaultPrinterName
                            classReferenceManager._frmInformation.rptViewerInstitutionFormat.Document.Print(True, True)
                        Case 1
                            classReferenceManager._frmInformation.rptViewerLARFormat.Document.Name = "LAR Format"
                            classReferenceManager._frmInformation.rptViewerLARFormat.Document.Printer.Reinitialize()
                            classReferenceManager._frmInformation.rptViewerLARFormat.Document.Printer.PrinterName = DefaultPrinterName
                            classReferenceManager._frmInformation.rptViewerLARFormat.Document.Print(True, True)
                        Case 2
                            classReferenceManager._frmInformation.rptViewerMSAOffice.Document.Name = "MSA/MD Office Format"
                            classReferenceManager._frmInformation.rptViewerMSAOffice.Document.Printer.Reinitialize()
                            classReferenceManager._frmInformation.rptViewerMSAOffice.Document.Printer.PrinterName = DefaultPrinterName
                            classReferenceManager._frmInformation.rptViewerMSAOffice.Document.Print(True, True)
                        Case 3
                            classReferenceManager._frmInformation.rptViewerCodeSheet.Document.Name = "Code Sheet"
                            classReferenceManager._frmInformation.rptViewerCodeSheet.Document.Printer.Reinitialize()
                            classReferenceManager._frmInformation.rptViewerCodeSheet.Document.Printer.PrinterName = DefaultPrinterName
                            classReferenceManager._frmInformation.rptViewerCodeSheet.Document.Print(True, True)
                        Case 4
                            classReferenceManager._frmInformation.rptViewerDisks.Document.Name = "Databases"
                            classReferenceManager._frmInformation.rptViewerDisks.Document.Printer.Reinitialize()
                            classReferenceManager._frmInformation.rptViewerDisks.Document.Printer.PrinterName = DefaultPrinterName
                            classReferenceManager._frmInformation.rptViewerDisks.Document.Print(True, True)
                        Case 5
                            classReferenceManager._frmInformation.rptViewerInstitutions.Document.Name = "Institutions"
                            classReferenceManager._frmInformation.rptViewerInstitutions.Document.Printer.Reinitialize()
                            classReferenceManager._frmInformation.rptViewerInstitutions.Document.Printer.PrinterName = DefaultPrinterName
                            classReferenceManager._frmInformation.rptViewerInstitutions.Document.Print(True, True)
                        Case 6
                            classReferenceManager._frmInformation.rptViewerMSAs.Document.Name = "MSA/MDs"
                            classReferenceManager._frmInformation.rptViewerMSAs.Document.Printer.Reinitialize()
                            classReferenceManager._frmInformation.rptViewerMSAs.Document.Printer.PrinterName = DefaultPrinterName
                            classReferenceManager._frmInformation.rptViewerMSAs.Document.Print(True, True)
                        Case 7
                            classReferenceManager._frmInformation.rptViewerStates.Document.Name = "States"
                            classReferenceManager._frmInformation.rptViewerStates.Document.Printer.Reinitialize()
                            classReferenceManager._frmInformation.rptViewerStates.Document.Printer.PrinterName = DefaultPrinterName
                            classReferenceManager._frmInformation.rptViewerStates.Document.Print(True, True)
                        Case 8
                            classReferenceManager._frmInformation.rptViewerCounties.Document.Name = "Counties"
                            classReferenceManager._frmInformation.rptViewerCounties.Document.Printer.Reinitialize()
                            classReferenceManager._frmInformation.rptViewerCounties.Document.Printer.PrinterName = DefaultPrinterName
                            classReferenceManager._frmInformation.rptViewerCounties.Document.Print(True, True)
                    End Select

            End Select

        Catch exp As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", exp, True)
        Finally
            Call SetCursorForMainLARScreenControls(System.Windows.Forms.Cursors.Default)
        End Try

    End Sub

    Public Sub EnablePrint(ByVal blnSwitch As Boolean)
        Me.menuitemPrint.Enabled = blnSwitch
        ' Print is hidden on the toolbar rather than disabled. Together with the disabled menu
        ' item set in the designer, both stay unavailable until this is called with True.
        Me.ToolBarRawData.Buttons.Item(3).Visible = blnSwitch 'Disable. Will enable only if snapshot is created
    End Sub

    Private Sub MenuItemExportAllInstRecords_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemExportAllInstRecords.Click
        classReferenceManager._classExport.ExportAllInstitution()
    End Sub

    Private Sub MenuItemCD1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemCD1.Click
        ' Database numbers 1 to 3 match the three entries of the Export LAR Databases submenu.
        Call classReferenceManager._classExport.ExportLARCD(1)
    End Sub

    Private Sub MenuItemCD2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemCD2.Click
        Call classReferenceManager._classExport.ExportLARCD(2)
    End Sub

    Private Sub MenuItemCD3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemCD3.Click
        Call classReferenceManager._classExport.ExportLARCD(3)
    End Sub

    Private Sub MenuItemExportLARCD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemExportLARCD.Click
        ' The single-database export always exports database 1.
        Call classReferenceManager._classExport.ExportLARCD(1)
    End Sub

    Private Sub MenuItemExportAllMSAOffices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemExportAllMSAOffices.Click
        classReferenceManager._classExport.ExportAllMSAOffices()
    End Sub

    Private Sub MenuItemExportAllMSADescr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemExportAllMSADescr.Click
        classReferenceManager._classExport.ExportAllMSADescription()
    End Sub

    Private Sub MenuItemAgency1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAgency1.Click
        ' Each agency item passes the number shown in its menu text. There are no items for 4 or
        ' 6.
        Call classReferenceManager._classExport.ExportAgency(1)
    End Sub

    Private Sub MenuItemAgency2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAgency2.Click
        Call classReferenceManager._classExport.ExportAgency(2)
    End Sub

    Private Sub MenuItemAgency3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAgency3.Click
        Call classReferenceManager._classExport.ExportAgency(3)
    End Sub

    Private Sub MenuItemAgency5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAgency5.Click
        Call classReferenceManager._classExport.ExportAgency(5)
    End Sub

    Private Sub MenuItemAgency7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAgency7.Click
        Call classReferenceManager._classExport.ExportAgency(7)
    End Sub

    Private Sub MenuItemAgency8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAgency8.Click
        Call classReferenceManager._classExport.ExportAgency(8)
    End Sub

    Private Sub MenuItemAgency9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAgency9.Click
        Call classReferenceManager._classExport.ExportAgency(9)
    End Sub

    Private Sub MenuItemDisplayWarnings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemDisplayWarnings.Click
        If Me.MenuItemDisplayWarnings.Checked = True Then
            Me.MenuItemDisplayWarnings.Checked = False
            ' intWarningCount is kept in step with the check mark: 0 means unchecked. Load relies
            ' on this and unchecks the item whenever the count is 0 or less.
            intWarningCount = 0
        Else
            Me.MenuItemDisplayWarnings.Checked = True
            intWarningCount = 5000
        End If
    End Sub


    Private Sub MenuItemDataBaseOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemDataBaseOptions.Click
        'Add new CD to the Export CD list!
        Dim _frmNewCD As New frmDBOptions
        _frmNewCD.ShowDialog()
    End Sub

    Private Sub MenuItemAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAbout.Click
        Dim _frmAbout As New frmAbout
        _frmAbout.ShowInTaskbar = False
        _frmAbout.TopMost = True
        _frmAbout.ShowDialog()
    End Sub

    Private Sub MenuItemTip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemTip.Click
        Dim _frmTips As New frmTips
        _frmTips.ShowDialog()
    End Sub


    Private Sub MenuItemHelpContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemHelpContents.Click
        Dim strFileName As String
        Try

            'Build the path of the application's help file
            If strAppDir = "" Then
                strFileName = strAppName & "raw.chm"
            Else
                ' A separator is added only when strAppDir lacks a trailing backslash. An empty
                ' strAppDir gives a bare file name such as "HMDAraw.chm", which is resolved
                ' relative to the current directory.
                If strAppDir.Substring(strAppDir.Length - 1, 1) = "\" Then
                    strFileName = strAppDir & strAppName & "raw.chm"
                Else
                    strFileName = strAppDir & "\" & strAppName & "raw.chm"
                End If
            End If

            System.Windows.Forms.Help.ShowHelp(Me, strFileName, HelpNavigator.TableOfContents)

        Catch exp As System.Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", exp, True)
        End Try


    End Sub


    Private Sub MenuItemUsingHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemUsingHelp.Click
        '********************************************************************************************************
        'Since the Microsoft Knowledge Base indicates that there is a problem with the file version control,
        'we'll just pump in a generic help file provided in the system directory if possible.
        'We'll bring in the helpfile object for our code
        'This is not critical, so we'll let it go unresolved for now!!
        '********************************************************************************************************

        Dim strWindowsDirectory As String = ""

        Try

            'Create a help file object that points to Microsoft Help
            strWindowsDirectory = System.Environment.SystemDirectory
            ' The system directory is given a trailing backslash so that the file name can be
            ' appended directly.
            If strWindowsDirectory.Substring(strWindowsDirectory.Length - 1, 1) <> "\" Then
                strWindowsDirectory = strWindowsDirectory & "\"
            End If

            System.Windows.Forms.Help.ShowHelp(Me, strWindowsDirectory & "winhelp.hlp", HelpNavigator.TableOfContents)

        Catch exp As Exception
            MessageBox.Show("The windows help file is unavailable.", strAppTitle, _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    Private Sub ToolBarRawData_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBarRawData.ButtonClick

        ' The button's position in the Buttons collection is matched against
        ' eToolBarButtonsForTheProject, so the enum values must follow the order of the buttons
        ' set up in Load and in the designer.
        Select Case Me.ToolBarRawData.Buttons.IndexOf(e.Button)

            Case eToolBarButtonsForTheProject.LARSearch
                Call DisplayLARSearchScreen()
            Case eToolBarButtonsForTheProject.InstitutionSearch
                classReferenceManager._frmLarSearch.btnInstSearch_Click(Nothing, Nothing)
            Case eToolBarButtonsForTheProject.Information
                Call DisplayInformationScreen()
            Case eToolBarButtonsForTheProject.Print
                Call PrintDocument()
            Case eToolBarButtonsForTheProject.Help
                MenuItemHelpContents_Click(Nothing, Nothing)
            Case eToolBarButtonsForTheProject.ExitApplication
                Me.Close()
                ' Close runs the Closing handler, which already cleans up and exits.
                System.Windows.Forms.Application.Exit()
        End Select

    End Sub

    Private Sub ActivateMDIChildForm(ByVal frmTemp As Form)

        ' Activate is skipped when the form is already the active child.
        If Me.ActiveMdiChild.Name <> frmTemp.Name Then
            frmTemp.Activate()
        End If

    End Sub

    ''' <summary>
    ''' Returns the first MDI child whose Name matches exactly, or Nothing when there is no match.
    ''' </summary>
    Public Function IsFormLoaded(ByVal strFormName As String) As Form
        'Traverse through all the MDI children opened so far to make sure that we are not opening a new form

        Dim frmForm As Form
        If Me.MdiChildren.Length > 0 Then
            For Each frmForm In Me.MdiChildren
                If frmForm.Name = strFormName Then
                    Return frmForm
                End If
            Next
        End If
        Return Nothing
    End Function

    Private Sub ApplicationCleanUp()

        'Closes all database connections and releases resources
        Dim icount As Integer

        Try

            'Close database connections if the state is open
            If Not conSqlCe(0) Is Nothing Then
                classDBOperations.CloseDatabaseConnection()
                conSqlCe(0).Dispose() : conSqlCe(0) = Nothing
            End If

            'Disconnect CD connections
            If strAppName = "HMDA" Then
                For icount = 1 To intCDCount
                    ' Slots 1 to intCDCount are disposed without checking for Nothing. Any
                    ' exception here leaves the snapshot connection, data sets and cache
                    ' unreleased, because the Catch ends cleanup early.
                    conSqlCe(icount).Dispose() : conSqlCe(icount) = Nothing
                Next
            End If

            'Close snapshot database connection
            If Not conSnapShot Is Nothing Then
                classDBOperations.CloseSnapshotDatabaseConnection()
                conSnapShot.Dispose() : conSnapShot = Nothing
            End If

            'Cleanup code sheet table pointers
            If Not dsLARCodeSheet Is Nothing Then
                dsLARCodeSheet.Dispose()
                dsLARCodeSheet = Nothing
            End If

            If Not (dsSnapshot1 Is Nothing) Then
                dsSnapshot1.Dispose()
                dsSnapshot1 = Nothing
            End If

            'We have opened atable connection to this table during the code sheet
            'cleanup process. Disconnect from this table with the last call. 02172005
            Call SetCache(False)

        Catch exp As System.Exception
            ' Any cleanup failure is reported here, and the application still exits from Closing.
            MessageBox.Show(exp.Message, "RAW DATA", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

End Class
