' Shows reference material for the raw-data application as ActiveReports documents, one per tab of
' a tabbed form. When a tab is selected, its report is built once and the flag array records that
' it is done. The application name picks between HMDA and PMIC report variants. The MSA and county
' tabs first fill a state combo box that has an extra "<All States>" row; picking a state then
' runs the MSA or county query and builds that list report. The frame's print command is turned
' off while a tab is being built and turned back on afterward.
Imports System.Data.SqlServerCe
Public Class frmInformation

    ''' <summary>
    ''' One flag per tab position, indexes 0 to 9, set once that tab's content has been built; the
    ''' Select Case below only handles indexes 0 to 8.
    ''' </summary>
    Dim blnTabPageIsInitialized(9) As Boolean

    Private Sub frmInformation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The caption combines the product year, the application name and a fixed suffix, for
        ' example a year of 2010 with HMDA gives "2010 HMDA RAW DATA -- INFORMATION".
        Me.Text = intProductYear.ToString & " " & strAppName & " RAW DATA -- INFORMATION"

        Call FormatActiveReportToolbar(rptViewerCodeSheet)
        Call FormatActiveReportToolbar(rptViewerInstitutions)
        Call FormatActiveReportToolbar(rptViewerMSAs)
        Call FormatActiveReportToolbar(rptViewerCounties)

        ' Only the PMIC application shows the disk viewer's toolbar, trimmed the same way as the
        ' other viewers.
        If strAppName = "PMIC" Then
            rptViewerDisks.Toolbar.Visible = True
            Call FormatActiveReportToolbar(rptViewerDisks)
        End If

        ' Calling the handler directly builds and bolds the tab that is selected when the form
        ' opens, without waiting for the user to change tabs.
        Call TabControlInformation_SelectedIndexChanged(Nothing, Nothing)

    End Sub

    Private Sub frmInformation_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        ' Turns print back on whenever the form is activated, since tab building turns it off for
        ' a while.
        classReferenceManager._frmFrame.EnablePrint(True)

    End Sub

    Private Sub TabControlInformation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlInformation.SelectedIndexChanged

        Try

            Dim intCounter, intSelectedPageIndex As Integer
            Dim objTabPage As Syncfusion.Windows.Forms.Tools.TabPageAdv

            ' Print stays off while the page builds; the Finally block turns it back on even when
            ' building fails.
            classReferenceManager._frmFrame.EnablePrint(False)
            intSelectedPageIndex = Me.TabControlInformation.SelectedIndex

            'Initialize the tab pages (only do this once)
            If Not Me.blnTabPageIsInitialized(intSelectedPageIndex) Then

                ' Tabs 6 and 8 only fill their state combo box here; their list reports are built
                ' later by the combo box SelectedIndexChanged handlers.
                Select Case intSelectedPageIndex

                    Case 0
                        Call DisplayInstitutionRecordFormat()
                    Case 1
                        Call DisplayLARRecordFormat()
                    Case 2
                        Call DisplayMSAOffice()
                    Case 3
                        Call DisplayCodeSheet()
                    Case 4
                        Call DisplayDisc()
                    Case 5
                        Call DisplayInstitutionList()
                    Case 6
                        Call BindStateForMSACombobox()
                    Case 7
                        Call DisplayStateList()
                    Case 8
                        Call BindStateForCountyCombobox()

                End Select

                ' This line is reached only if the display call did not throw, so a tab that
                ' failed is built again the next time it is selected.
                blnTabPageIsInitialized(intSelectedPageIndex) = True

            End If

            'Make the selected tab page bold
            For Each objTabPage In Me.TabControlInformation.TabPages
                ' intCounter starts at 0 and follows the tab order, so a selected index of 2 makes
                ' the third tab bold and sets all the others to regular. A new Font is created for
                ' every tab on every change.
                If intCounter = intSelectedPageIndex Then
                    objTabPage.TabFont = New System.Drawing.Font(objTabPage.Font, FontStyle.Bold)
                Else
                    objTabPage.TabFont = New System.Drawing.Font(objTabPage.Font, FontStyle.Regular)
                End If
                intCounter = intCounter + 1
            Next

        Catch ex As Exception

            ' Any failure from a display routine ends up here and is shown and logged as a
            ' warning, so the form stays open.
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)

        Finally

            classReferenceManager._frmFrame.EnablePrint(True)

        End Try

    End Sub

    ''' <summary>
    ''' Hides viewer toolbar tools by their position in the Tools collection, so this depends on the
    ''' viewer's default tool order. Positions 0 to 14 and 23 are hidden and positions 15 to 22 stay
    ''' visible.
    ''' </summary>
    Public Sub FormatActiveReportToolbar(ByVal rptViewer As DataDynamics.ActiveReports.Viewer.Viewer)

        rptViewer.Toolbar.Tools(0).Visible = False  'Return To Parent
        rptViewer.Toolbar.Tools(1).Visible = False  'Previous Parent (Disabled)
        rptViewer.Toolbar.Tools(2).Visible = False  'Parameters
        rptViewer.Toolbar.Tools(3).Visible = False  'Refresh
        rptViewer.Toolbar.Tools(4).Visible = False  'First
        rptViewer.Toolbar.Tools(5).Visible = False  'Previous
        rptViewer.Toolbar.Tools(6).Visible = False  'Page Number control and label
        rptViewer.Toolbar.Tools(7).Visible = False  'Next
        rptViewer.Toolbar.Tools(8).Visible = False  'Last
        rptViewer.Toolbar.Tools(9).Visible = False  'Separator
        rptViewer.Toolbar.Tools(10).Visible = False  'Export
        rptViewer.Toolbar.Tools(11).Visible = False  'Save
        rptViewer.Toolbar.Tools(12).Visible = False  'Separator
        rptViewer.Toolbar.Tools(13).Visible = False  'Zoom control
        rptViewer.Toolbar.Tools(14).Visible = False  'Separator
        rptViewer.Toolbar.Tools(23).Visible = False  'Background Color

    End Sub

    Private Sub DisplayInstitutionRecordFormat()

        ' Any application name other than "HMDA" gets the PMIC layout.
        If strAppName = "HMDA" Then

            Dim rptInstitutionRecordFormat As rptInstitutionRecordFormatHMDA
            rptInstitutionRecordFormat = New rptInstitutionRecordFormatHMDA
            ' Run generates the pages. The viewer is given the resulting Document before the
            ' report object is disposed.
            rptInstitutionRecordFormat.Run()
            rptViewerInstitutionFormat.Document = rptInstitutionRecordFormat.Document
            rptInstitutionRecordFormat.Dispose()

        Else

            Dim rptInstitutionRecordFormat As rptInstitutionRecordFormatPMIC
            rptInstitutionRecordFormat = New rptInstitutionRecordFormatPMIC
            rptInstitutionRecordFormat.Run()
            rptViewerInstitutionFormat.Document = rptInstitutionRecordFormat.Document
            rptInstitutionRecordFormat.Dispose()

        End If

    End Sub

    Private Sub DisplayLARRecordFormat()

        ' The same HMDA-or-PMIC choice as the institution format, here for the LAR record layout.
        If strAppName = "HMDA" Then

            Dim rptLARRecordFormat As rptLARRecordFormatHMDA
            rptLARRecordFormat = New rptLARRecordFormatHMDA
            rptLARRecordFormat.Run()
            rptViewerLARFormat.Document = rptLARRecordFormat.Document
            rptLARRecordFormat.Dispose()

        Else

            Dim rptLARRecordFormat As rptLARRecordFormatPMIC
            rptLARRecordFormat = New rptLARRecordFormatPMIC
            rptLARRecordFormat.Run()
            rptViewerLARFormat.Document = rptLARRecordFormat.Document
            rptLARRecordFormat.Dispose()

        End If

    End Sub

    Private Sub DisplayMSAOffice()

        Dim rptMSAOffice As rptMSAOfficeFormat

        ' Only one MSA office report exists, so no variant is chosen here.
        rptMSAOffice = New rptMSAOfficeFormat
        rptMSAOffice.Run()
        rptViewerMSAOffice.Document = rptMSAOffice.Document
        rptMSAOffice.Dispose()

    End Sub

    Private Sub DisplayCodeSheet()

        If strAppName = "HMDA" Then

            Dim rptCodeSheetForm As rptCodeSheetHMDA
            rptCodeSheetForm = New rptCodeSheetHMDA
            rptCodeSheetForm.Run()
            rptViewerCodeSheet.Document = rptCodeSheetForm.Document
            rptCodeSheetForm.Dispose()

        Else

            Dim rptCodeSheetForm As rptCodeSheetPMIC
            rptCodeSheetForm = New rptCodeSheetPMIC
            rptCodeSheetForm.Run()
            rptViewerCodeSheet.Document = rptCodeSheetForm.Document
            rptCodeSheetForm.Dispose()

        End If

    End Sub

    Private Sub DisplayDisc()

        Dim dtDisc As DataTable
        Dim dv As DataView
        Dim rptDisc As rptDisks

        ' The disk report is bound to the state list for disks from the database, wrapped in an
        ' unsorted DataView.
        dtDisc = classDBManager.RetrieveStateListForDisk()
        dv = New DataView(dtDisc)
        rptDisc = New rptDisks
        rptDisc.DataSource = dv
        rptDisc.Run()
        rptViewerDisks.Document = rptDisc.Document
        rptDisc.Dispose()

    End Sub

    Private Sub DisplayInstitutionList()

        Dim dv As DataView
        Dim rptInstitutionList As rptInstitutions
        ' A wait message is created up front so the Finally block can close it whether or not the
        ' report builds.
        Dim objForm As frmDisplayMessage = New frmDisplayMessage

        Try

            objForm.UpdateDisplayForm("", "Building Report.  Please wait...", "")
            objForm.Show()
            ' DoEvents lets the message form paint before the report build holds the UI thread.
            Application.DoEvents()

            rptInstitutionList = New rptInstitutions
            ' Reads the institution list from the cached dataset, with no filter and no sort,
            ' current rows only.
            dv = New DataView(dsCache.Tables("institution_list"), "", "", DataViewRowState.CurrentRows)
            rptInstitutionList.DataSource = dv
            rptInstitutionList.Run()
            rptViewerInstitutions.Document = rptInstitutionList.Document
            rptInstitutionList.Dispose()

        Catch ex As Exception

            ' Passes the error up to the tab handler, which logs it and leaves this tab unmarked.
            Throw ex

        Finally

            If Not objForm Is Nothing Then
                If objForm.Visible Then objForm.Close()
            End If

        End Try

    End Sub

#Region "MSA and County Code"

    Private Sub BindStateForMSACombobox()

        Try

            Dim dv As DataView
            Dim drv As DataRowView

            ' Works on a copy of the cached table, so the added "<All States>" row never reaches
            ' dsCache.
            dv = New DataView(dsCache.Tables("state_list_for_ts").Copy())

            'Add the <All states> value to the combo box
            drv = dv.AddNew()
            ' The -1 code stands for all states and is the value passed to RetrieveMSAList when
            ' that row is chosen.
            drv("state_code") = -1
            drv("formatted_state_name") = "<All States>"
            drv.EndEdit()
            ' Sorting by state_code puts the -1 row first when state_code is numeric.
            dv.Sort = "state_code"

            ' Value and display members are set before DataSource so the items bind to the right
            ' columns.
            cbxStateForMSA.ValueMember = "state_code"
            cbxStateForMSA.DisplayMember = "formatted_state_name"
            cbxStateForMSA.DataSource = dv

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    Private Sub DisplayMSAList()

        Try

            Dim dv As DataView
            Dim rptMSAList As rptMSAs

            ' The first two characters of the displayed name are sent as the state text ("<A" for
            ' the all-states row), together with the numeric selected value. The rows are sorted
            ' by msa_code.
            dv = New DataView(classDBManager.RetrieveMSAList(cbxStateForMSA.Text.Substring(0, 2), _
                                                             Convert.ToInt32(cbxStateForMSA.SelectedValue)), _
                              "", "msa_code", DataViewRowState.CurrentRows)
            AddRowNumber(dv)
            rptMSAList = New rptMSAs
            rptMSAList.DataSource = dv
            rptMSAList.Run()
            rptViewerMSAs.Document = rptMSAList.Document
            rptMSAList.Dispose()

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    Private Sub DisplayStateList()

        Try

            Dim dv As DataView
            Dim rptStateList As rptStates

            dv = New DataView(classDBManager.RetrieveStateList(), "", "state_code", DataViewRowState.CurrentRows)
            AddRowNumber(dv)
            rptStateList = New rptStates
            rptStateList.DataSource = dv
            rptStateList.Run()
            rptViewerStates.Document = rptStateList.Document
            rptStateList.Dispose()

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    Private Sub BindStateForCountyCombobox()

        Dim dv As DataView
        Dim drv As DataRowView
        Dim objForm As frmDisplayMessage = New frmDisplayMessage

        Try

            ' The same wait message as the institution list is shown while the county state list
            ' is bound.
            objForm.UpdateDisplayForm("", "Building Report.  Please wait...", "")
            objForm.Show()
            Application.DoEvents()

            ' Same copy-and-add pattern as the MSA combo box, so the two combo boxes have separate
            ' row sets.
            dv = New DataView(dsCache.Tables("state_list_for_ts").Copy())

            'Add the <All states> value to the combo box
            drv = dv.AddNew()
            drv("state_code") = -1
            drv("formatted_state_name") = "<All States>"
            drv.EndEdit()
            dv.Sort = "state_code"

            cbxStateForCounty.ValueMember = "state_code"
            cbxStateForCounty.DisplayMember = "formatted_state_name"
            cbxStateForCounty.DataSource = dv

        Catch ex As Exception

            Throw ex

        Finally

            If Not objForm Is Nothing Then
                If objForm.Visible Then objForm.Close()
            End If

        End Try

    End Sub

    Private Sub DisplayCountyList()

        Dim strSelectedStateCode As String
        Dim dv As DataView
        Dim rptCountyList As rptCounties

        ' Choosing "<All States>" gives "<A", which the check below uses to pick the sort order.
        strSelectedStateCode = cbxStateForCounty.Text.Substring(0, 2)
        dv = New DataView((classDBManager.RetrieveCountyList(strSelectedStateCode, Convert.ToInt32(cbxStateForCounty.SelectedValue))))
        ' The helper column must exist before the Sort strings below refer to it.
        Call AddCountyCodeSortColumn(dv)

        ' For all states, rows are grouped by state first. For a single state, they are ordered by
        ' the county columns only.
        If strSelectedStateCode = "<A" Then
            dv.Sort = "state_code, county_code_sort, county_code"
        Else
            dv.Sort = "county_code_sort, county_code, state_code"
        End If

        AddRowNumber(dv)
        rptCountyList = New rptCounties
        rptCountyList.DataSource = dv
        rptCountyList.Run()
        rptViewerCounties.Document = rptCountyList.Document
        rptCountyList.Dispose()

    End Sub

    Private Sub AddCountyCodeSortColumn(ByVal dv As DataView)

        ' The column is added to the table that RetrieveCountyList returned, and its expression is
        ' computed for every row.
        dv.Table.Columns.Add("county_code_sort", System.Type.GetType("System.Int32"))
        ' County code 0 sorts as 999 and every other code as 1, so code-0 rows come last. For
        ' example, codes 0, 5 and 3 get 999, 1 and 1, which sorts them as 3, 5, 0.
        dv.Table.Columns("county_code_sort").Expression = "IIF(county_code = 0, 999, 1)"

    End Sub

    Private Sub cbxStateForMSA_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxStateForMSA.SelectedIndexChanged

        Try

            Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' SelectedIndex is -1 when no item is selected, and then no report is built.
            If cbxStateForMSA.SelectedIndex > -1 Then
                DisplayMSAList()
                ' After the report is built, focus goes back to the combo box, and DoEvents
                ' processes the messages that piled up while it ran.
                cbxStateForMSA.Focus()
                System.Windows.Forms.Application.DoEvents()

            End If

        Catch ex As Exception

            ' Errors from the MSA list are logged as a warning so the form stays usable.
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)

        Finally

            Me.Cursor = System.Windows.Forms.Cursors.Default

        End Try

    End Sub

    Private Sub cbxStateForCounty_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxStateForCounty.SelectedIndexChanged

        Try

            Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' Same guard as the MSA handler: with no selection, no county report is built.
            If cbxStateForCounty.SelectedIndex > -1 Then
                DisplayCountyList()
                cbxStateForCounty.Focus()
                System.Windows.Forms.Application.DoEvents()

            End If

        Catch ex As Exception

            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)

        Finally

            ' The wait cursor set above is reset here whether the county report succeeded or
            ' failed.
            Me.Cursor = System.Windows.Forms.Cursors.Default

        End Try

    End Sub

#End Region

End Class
