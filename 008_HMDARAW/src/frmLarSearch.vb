Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Tools

Public Class frmLarSearch
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created with the form and placed into pnlSearch and pnlAdvancedSearch by the constructor.
    ''' </summary>
    Public _ucSearch As New ucSearch
    Public _ucAdvancedSearch As New ucAdvancedSearch

    ' this array is used to output the salient and popular fields into the snapshot file
    ' an export file type of DAT does not use these variables
    Public strSnapShotCols(35) As String
    ''' <summary>
    ''' One report instance is reused for every loan; Load attaches its document to the viewer.
    ''' </summary>
    Public _rptLoanDetail As New rptLoanDetail
    ' this is LARRow Collection class which represents all the columns of HMDA-LAR file 
    Public LarRowCollection As New classLarRowCollection
    ''' <summary>
    ''' Holds the main-criteria count from SetRecordCount; -1 means no count.
    ''' </summary>
    Private _intMainCriteriaRecordCount As Integer
    Private _blnSnapShot As Boolean = False
    Private _blnSnapShotAdvanced As Boolean = False
    Private _strRIDAndAgency As String = ""
    ''' <summary>
    ''' Checked by dgLAR_RowEnter; while True, row entry does nothing.
    ''' </summary>
    Private _blnSuppressCMPositionChanged As Boolean = False

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' place the search criteria user controls into their panels
        _ucSearch.Location = New Point(16, 0)
        pnlSearch.Controls.Add(_ucSearch)
        _ucAdvancedSearch.Location = New Point(0, 2)
        pnlAdvancedSearch.Controls.Add(_ucAdvancedSearch)

        ' header row height and column widths of the LAR results grid
        dgLAR.Model.RowHeights(0) = 45
        ' Widths are looked up by MappingName, so a renamed column needs its name changed here
        ' too.
        dgLAR.Model.ColWidths("sequence") = 68
        dgLAR.Model.ColWidths("year") = 50
        dgLAR.Model.ColWidths("respid") = 88
        dgLAR.Model.ColWidths("agycd") = 53
        dgLAR.Model.ColWidths("loan_type") = 45
        dgLAR.Model.ColWidths("property_type") = 58
        dgLAR.Model.ColWidths("loan_purpose") = 58
        dgLAR.Model.ColWidths("occupancy") = 73
        dgLAR.Model.ColWidths("loan_amount") = 53
        dgLAR.Model.ColWidths("preapprovals") = 80
        dgLAR.Model.ColWidths("action_type") = 50
        dgLAR.Model.ColWidths("msa_code") = 60
        dgLAR.Model.ColWidths("state_code") = 50
        dgLAR.Model.ColWidths("county_code") = 50
        dgLAR.Model.ColWidths("tract_code") = 65
        dgLAR.Model.ColWidths("applicant_ethnicity") = 70
        dgLAR.Model.ColWidths("co_applicant_ethnicity") = 70
        dgLAR.Model.ColWidths("applicant_race_1") = 70
        dgLAR.Model.ColWidths("applicant_race_2") = 70
        dgLAR.Model.ColWidths("applicant_race_3") = 70
        dgLAR.Model.ColWidths("applicant_race_4") = 70
        dgLAR.Model.ColWidths("applicant_race_5") = 70
        dgLAR.Model.ColWidths("co_applicant_race_1") = 70
        dgLAR.Model.ColWidths("co_applicant_race_2") = 70
        dgLAR.Model.ColWidths("co_applicant_race_3") = 70
        dgLAR.Model.ColWidths("co_applicant_race_4") = 70
        dgLAR.Model.ColWidths("co_applicant_race_5") = 70
        dgLAR.Model.ColWidths("applicant_sex") = 70
        dgLAR.Model.ColWidths("co_applicant_sex") = 70
        dgLAR.Model.ColWidths("applicant_income") = 63
        dgLAR.Model.ColWidths("purchaser_type") = 68
        dgLAR.Model.ColWidths("denial_reason_1") = 60
        dgLAR.Model.ColWidths("denial_reason_2") = 60
        dgLAR.Model.ColWidths("denial_reason_3") = 60
        dgLAR.Model.ColWidths("rate_spread") = 50
        dgLAR.Model.ColWidths("HOEPA_status") = 53
        dgLAR.Model.ColWidths("lien_status") = 50
        dgLAR.Model.ColWidths("edit_status") = 50
        dgLAR.Model.ColWidths("population") = 75
        dgLAR.Model.ColWidths("minority_population") = 70
        dgLAR.Model.ColWidths("minority_population_percent") = 70
        dgLAR.Model.ColWidths("median_income") = 83
        dgLAR.Model.ColWidths("tract_msa_income_percent") = 60
        dgLAR.Model.ColWidths("owner_occ_units") = 95
        dgLAR.Model.ColWidths("owner_occ_1_to_4_family") = 88
        dgLAR.Model.ColWidths("app_date_pre_2004") = 85
        ' The grid is bound to LarRowCollection; record counts on this screen come from that
        ' collection, not from the grid.
        dgLAR.DataSource = LarRowCollection
    End Sub

    Public Property intMainCriteriaRecordCount() As Integer
        Get
            Return (_intMainCriteriaRecordCount)
        End Get
        Set(ByVal Value As Integer)
            _intMainCriteriaRecordCount = Value
        End Set
    End Property
    Public Property blnSnapShot() As Boolean
        Get
            Return (_blnSnapShot)
        End Get
        Set(ByVal Value As Boolean)
            _blnSnapShot = Value
        End Set
    End Property
    Public Property blnSnapShotAdvanced() As Boolean
        Get
            Return (_blnSnapShotAdvanced)
        End Get
        Set(ByVal Value As Boolean)
            _blnSnapShotAdvanced = Value
        End Set
    End Property
    Public Property strRIDAndAgency() As String
        Get
            Return (_strRIDAndAgency)
        End Get
        Set(ByVal Value As String)
            _strRIDAndAgency = Value
        End Set
    End Property
    Public Property blnSuppressCMPositionChanged() As Boolean
        Get
            Return (_blnSuppressCMPositionChanged)
        End Get
        Set(ByVal Value As Boolean)
            _blnSuppressCMPositionChanged = Value
        End Set

    End Property
    '''***************************************************************
    '''* Name: frmLarSearch_Load 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.EventArgs
    '''*             Handles MyBase.Load
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Form Load Event
    '''****************************************************************
    Private Sub frmLarSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The window title is built from the product year and the application name.
        Me.Text = HMDARawData.intProductYear.ToString & " " & HMDARawData.strAppName & " RAW DATA -- LAR SEARCH"

        If HMDARawData.strAppName = "PMIC" Then
            ' Columns are hidden by position, not by name, so these indexes follow the order in
            ' GridBoundColumns; moving a column changes which one is hidden.
            dgLAR.SetColHidden(10, 10, True)
            dgLAR.SetColHidden(35, 36, True)
        End If
        'this is to attach an instance of LoanDetail report with report viewer
        rptViewer.Document = _rptLoanDetail.Document
    End Sub
    '''***************************************************************
    '''* Name: frmLarSearch_Closing 
    '''* Type: Sub
    '''* Parameters: ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs _
    '''*     Handles MyBase.Closing
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Form Closing Event
    '''****************************************************************
    Private Sub frmLarSearch_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' This handler always lets the form close.
        e.Cancel = False
    End Sub
    '''***************************************************************
    '''* Name: frmLarSearch_Activated 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.EventArgs _
    '''*     Handles MyBase.Activated
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Form Activated Event
    '''****************************************************************
    Private Sub frmLarSearch_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' the following if condition turns the print menu off when no LAR records are retrieved
        If classReferenceManager._frmLarSearch.GetDataGridRecordCount < 1 Then
            ' With no rows there is nothing to print.
            classReferenceManager._frmFrame.EnablePrint(False)
        Else
            classReferenceManager._frmFrame.EnablePrint(True)
        End If
    End Sub
    '''***************************************************************
    '''* Name: ResetDataGrid 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This routine resets the data grid collection object to nothing or
    '''* empty - then enables the control to refresh
    '''****************************************************************
    Public Sub ResetDataGrid()
        ' clear all rows of the collection used as the DataSource of the grid
        LarRowCollection.ClearAllRows()

        'Remove any ranges, if they exist - dataGrid.UnSelect need to be invoked on the dataGrid.
        If dgLAR.Selections.Ranges.Count > 0 Then
            ' Only the first selection range is removed.
            dgLAR.Selections.Remove(dgLAR.Selections.Ranges(0))
        End If
        ' The advanced panel's scroll position is read before the grid refresh and set back after
        ' it.
        Dim intIncrement As Integer = pnlAdvancedSearch.VerticalScroll.Value

        dgLAR.Refresh()
        pnlAdvancedSearch.AutoScrollPosition = New Point(0, intIncrement)
    End Sub
    '''***************************************************************
    '''* Name: ClearLARRecords 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This routine resets the dataGrid to nothing or
    '''*          empty - then causes a refresh of the grid
    '''****************************************************************
    Public Sub ClearLARRecords()
        ' The detail tab is disabled because no row is left to show.
        TabPageDetail.TabEnabled = False
        Call ResetDataGrid()
        lblRetrieved.Text = ""
        lblMaxCount.Text = ""
        lblStatus.Text = ""
        'Disable the "Print..."option on the File menu of main window
        classReferenceManager._frmFrame.EnablePrint(False)
    End Sub
    '''***************************************************************
    '''* Name: ResetStatusLabels 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This routine resets the status labels in the LAR Screen
    '''****************************************************************
    Public Sub ResetStatusLabels()
        lblTotalCount.Text = ""
        lblRetrieved.Text = ""
        lblMaxCount.Text = ""
        lblStatus.Text = ""
    End Sub
    '''***************************************************************
    '''* Name: ResetScreen 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This routine resets the LAR Screen
    '''****************************************************************
    Public Sub ResetScreen()
        Try
            'Display the wait cursor
            classReferenceManager._frmFrame.StatusBar1.Text = "Please Wait..."
            Me.Cursor = Cursors.WaitCursor
            Call ResetStatusLabels()
            Call ClearLARRecords()
            ' The advanced panel is hidden and its button text set back to match.
            pnlAdvancedSearch.Visible = False
            btnAdvanced.Text = "&Advanced"
            _ucSearch.InitializeRIDComboBox()
            _ucSearch.ResetSearchCriteria()
            _ucAdvancedSearch.ResetAdvancedSearchCriteria()
            ' SetButtons reads the criteria to decide which buttons to enable, so it must run
            ' after they are reset.
            Call SetButtons()
            Call ClearAllSnapShotVariables()
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            ' Runs even after an error, so the cursor and status text never stay in the busy
            ' state.
            Me.Cursor = Cursors.Default
            classReferenceManager._frmFrame.StatusBar1.Text = "Ready"
        End Try
    End Sub
    '''***************************************************************
    '''* Name: ResetLarRecords 
    '''* Type: Function
    '''* Parameters: NONE
    '''* Returns: Boolean
    '''* Purpose: This routine prompts the user as to whether or not he/she
    '''*          wants to reset the LAR Records, based on the current selection
    '''*          indicate.  If they select no, really no reason for processing to 
    '''*          continue - obviously.  However, selecting "Yes" just means 
    '''*          that the ClearLARRecords will be called so the new selection
    '''*          retrieval can occur
    '''****************************************************************
    Public Function ResetLarRecords() As Boolean
        'Reset grid, reset labels, blank the following dataGrid,dataSet, labels
        '        lblStatus.Text and the Max Error label
        Dim intReply As Integer

        ' With an empty grid there is nothing to lose, so no prompt is shown and True is returned.
        If GetDataGridRecordCount() > 0 Then

            intReply = MessageBox.Show("You are about to lose the LAR records retrieved with the previous selection. " _
                    & Chr(13) & vbCrLf & "Do you want to continue?", "Reset the LAR Records?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' MessageBox.Show returns a DialogResult, stored here as an Integer; DialogResult.No
            ' and vbNo are both 7, so the comparison holds.
            If intReply = vbNo Then
                Return False
            Else
                Call ClearLARRecords()
            End If

        End If
        Return True
    End Function
    '''***************************************************************
    '''* Name: SetRecordCount 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This routine calls the service class to retrieve the total
    '''*          record count, based on the search criteria input by the user
    '''*          and then displays the given count in the total record count
    '''*          text field.  If the returned count is -1, this indicates
    '''*          that no updates are allowed to the screen control; therefore
    '''*          the record count is set to nothing
    '''****************************************************************
    Public Sub SetRecordCount()
        Try
            ' The count uses only the main criteria from _ucSearch; advanced criteria do not
            ' change it.
            _intMainCriteriaRecordCount = classDBManager.RetrieveRecordCount(_ucSearch.CreateLARSearchParameters())
            ' -1 means no count is to be shown, so the label is blanked rather than showing -1.
            If _intMainCriteriaRecordCount = -1 Then
                lblTotalCount.Text = ""
            Else
                lblTotalCount.Text = "Record Count: " & _intMainCriteriaRecordCount
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
            ' On failure the label is blanked so no earlier count stays on screen.
            lblTotalCount.Text = ""
        End Try
    End Sub
    '''***************************************************************
    '''* Name: SetControls 
    '''* Type: Sub
    '''* Parameters: ByVal blnSwitch As Boolean
    '''* Returns: NONE
    '''* Purpose: This routine sets the enabling of the controls based on the 
    '''*          passed switch
    '''****************************************************************
    Public Sub SetControls(ByVal blnSwitch As Boolean)
        Dim intIncr As Integer
        ' The detail tab is enabled only when controls are switched on and the grid holds rows.
        TabPageSearch.TabEnabled = blnSwitch
        If blnSwitch = False Then
            TabPageDetail.TabEnabled = False
        Else
            If GetDataGridRecordCount() > 0 Then
                TabPageDetail.TabEnabled = True
            Else
                TabPageDetail.TabEnabled = False
            End If

        End If
        dgLAR.Enabled = blnSwitch
        'Enable/Disable the menus except for File/Exit and Help Menu
        classReferenceManager._frmFrame.menuFile.Enabled = blnSwitch
        classReferenceManager._frmFrame.menuUtils.Enabled = blnSwitch

        classReferenceManager._frmFrame.menuHelp.Enabled = blnSwitch

        ' Enable/Disable the Toolbar items
        For intIncr = 0 To classReferenceManager._frmFrame.ToolBarRawData.Buttons.Count - 1
            ' Every toolbar button follows the switch, with no exceptions.
            classReferenceManager._frmFrame.ToolBarRawData.Buttons(intIncr).Enabled = blnSwitch
        Next
        ' end of SetControls routine
    End Sub
    '''***************************************************************
    '''* Name: SetButtons 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This routine enables or disables the appropriate buttons 
    '''*          on the LAR Screen based on the screen criteria entered/selected
    '''*          by/for the user
    '''*          "Load SnapShot" control is always enabled and is handled separately
    '''****************************************************************
    Public Sub SetButtons()
        'Enable/Disable buttons
        Dim blnEnabled As Boolean = False
        Dim searchParam As classLARSearchParameters = _ucSearch.CreateLARSearchParameters()

        ' Any one of these five main criteria is enough to enable Export, Save Snapshot, Display
        ' LAR and Advanced.
        If searchParam.blnRID Then
            blnEnabled = True
        ElseIf searchParam.blnInstName Then
            blnEnabled = True
        ElseIf searchParam.blnAgencyCode Then
            blnEnabled = True
        ElseIf searchParam.blnState Then
            blnEnabled = True
        ElseIf searchParam.blnMSA Then
            blnEnabled = True
        End If
        btnExport.Enabled = blnEnabled
        btnSaveSnapshot.Enabled = blnEnabled
        btnDisplayLAR.Enabled = blnEnabled
        btnAdvanced.Enabled = blnEnabled

        ' With no main criterion left, an open advanced panel is closed and cleared; if the user
        ' keeps the retrieved rows, the method stops here and leaves the panel and print state as
        ' they were.
        If btnAdvanced.Enabled = False AndAlso pnlAdvancedSearch.Visible = True Then
            Dim advSearchParam As classAdvancedLARSearchParameters = _ucAdvancedSearch.CreateAdvancedLARSearchParameters()
            If advSearchParam.blnHasAdvanced Then
                If Not classReferenceManager._frmLarSearch.ResetLarRecords() Then
                    Exit Sub
                End If
            End If
            ' A snapshot is dropped here only if it includes advanced criteria.
            If blnSnapShotAdvanced Then
                Call ClearAllSnapShotVariables()
            End If
            _ucAdvancedSearch.ResetAdvancedSearchCriteria()
            pnlAdvancedSearch.Visible = False
            btnAdvanced.Text = "&Advanced"
        End If
        ' Print is offered only when criteria exist and rows are shown.
        If blnEnabled And GetDataGridRecordCount() > 0 Then
            'Enable the "Print..."option on the File menu of main window
            classReferenceManager._frmFrame.EnablePrint(True)
        Else
            'Disable the "Print..."option on the File menu of main window
            classReferenceManager._frmFrame.EnablePrint(False)
        End If

    End Sub
    '''***************************************************************
    '''* Name: btnAdvanced_Click 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.EventArgs _
    '''*     Handles btnAdvanced.Click
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Advanced Button Click
    '''*          or clicking the toggle between advanced and reset advanced buttons
    '''****************************************************************
    Private Sub btnAdvanced_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdvanced.Click
        Try
            ' A visible panel means this click closes and clears the advanced criteria; a hidden
            ' one means it opens them.
            If pnlAdvancedSearch.Visible Then
                Dim _advSearchParam As classAdvancedLARSearchParameters = _ucAdvancedSearch.CreateAdvancedLARSearchParameters
                If _advSearchParam.blnHasAdvanced Then
                    ' Declining the prompt leaves the panel, the criteria and the rows untouched.
                    If Not classReferenceManager._frmLarSearch.ResetLarRecords() Then
                        Exit Sub
                    End If
                End If
                If blnSnapShotAdvanced Then
                    Call ClearAllSnapShotVariables()
                End If
                _ucAdvancedSearch.ResetAdvancedSearchCriteria()
                pnlAdvancedSearch.Visible = False
                btnAdvanced.Text = "&Advanced"
                ' The total count is taken again from the main criteria, and the max count label
                ' is blanked.
                classReferenceManager._frmLarSearch.SetRecordCount()
                lblMaxCount.Text = ""
            Else
                btnAdvanced.Text = "Reset &Advanced"
                ' Scrolled to the top before it is shown, so the panel always opens at its first
                ' criteria.
                pnlAdvancedSearch.AutoScrollPosition = New Point(0, 0)
                pnlAdvancedSearch.Visible = True

                _ucAdvancedSearch.ResetAdvancedSearchCriteria()
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub
    '''***************************************************************
    '''* Name: btnInstSearch_Click 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.EventArgs _
    '''*     Handles btnInstSearch.Click
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Institution Search _
    '''****************************************************************
    Public Sub btnInstSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInstSearch.Click
        Try

            Call HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)
            ' A new search form is created on every click and disposed after it closes.
            classReferenceManager._frmTSSearch = New frmTSSearch
            classReferenceManager._frmTSSearch.ShowInTaskbar = False
            classReferenceManager._frmTSSearch.TopLevel = True

            If classReferenceManager._frmTSSearch.ShowDialog() = DialogResult.OK Then
                ' wait for a doevents here to allow time to resize the dataGrid
                Application.DoEvents()
                ' An empty value means no institution was chosen, and the screen is left as it
                ' was.
                If _strRIDAndAgency <> "" Then
                    ' ResetScreen reloads the RID combo box and clears the criteria, so it must
                    ' run before the chosen institution is set, or the selection would be wiped.
                    ResetScreen()
                    _ucSearch.cbxRID.SelectedValue = _strRIDAndAgency
                    ' The last character of the value is shown as the agency code; for a value
                    ' ending in 9 the label shows 9.
                    _ucSearch.lblAgencyCode.Text = _strRIDAndAgency.Substring(_strRIDAndAgency.Length - 1, 1)
                End If

            End If

            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            classReferenceManager._frmTSSearch.Dispose()
            Me.Activate()
            pnlSearch.Focus()

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            Call HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
        End Try
    End Sub
    ' end of btnInstSearch_Click
    '''***************************************************************
    '''* Name: btnReset_Click 
    '''* Type: Sub
    '''* Parameters: ByVal sender As Object, ByVal e As System.EventArgs _
    '''*     Handles btnReset.Click
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Reset Button Click
    '''*
    '''****************************************************************
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Call ResetScreen()
    End Sub
    '''***************************************************************
    '''* Name: btnDisplayLAR_Click 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.EventArgs _
    '''*     Handles btnDisplayLAR.Click
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Display LAR Button Click
    '''*
    '''****************************************************************
    Private Sub btnDisplayLAR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisplayLAR.Click
        Call classReferenceManager._classDisplayLAR.DisplayLAR()
    End Sub
    '''***************************************************************
    '''* Name: btnSaveSnapshot_Click 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.EventArgs _
    '''*     Handles btnSaveSnapshot.Click
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Save Snapshot Click event
    '''*
    '''****************************************************************
    Private Sub btnSaveSnapshot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveSnapshot.Click
        Call classReferenceManager._classSnapshot.SaveSnapShot()
    End Sub
    '''***************************************************************
    '''* Name: btnLoadSnapshot_Click 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.EventArgs _
    '''*     Handles btnLoadSnapshot.Click
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Load Snapshot Button Click
    '''*
    '''****************************************************************
    Private Sub btnLoadSnapshot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoadSnapshot.Click
        Call classReferenceManager._classSnapshot.LoadSnapShot()
    End Sub
    '''***************************************************************
    '''* Name: btnExport_Click 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.EventArgs _
    '''*     Handles btnExport.Click
    '''* Returns: NONE
    '''* Purpose: This routine handles the processing for the Export Button Click
    '''*
    '''****************************************************************
    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' Rows are exported from the grid only when retrieval has completed and rows are present;
        ' otherwise export goes through ExportFromDisk.
        If classReferenceManager._classDisplayLAR.blnRetrieveComplete = False Or _
            classReferenceManager._frmLarSearch.GetDataGridRecordCount() <= 0 Then
            ' this case procedure handles export action from all screens
            classReferenceManager._classExport.ExportFromDisk()
        Else
            ' this case procedure handles export action from LAR Screen
            classReferenceManager._classExport.ExportFromLARDataset()
        End If
    End Sub
    '''***************************************************************
    '''* Name: dgLAR_CurrentCellActivating 
    '''* Type: Sub
    '''* Parameters: ByVal sender As Object, _
    '''*             ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs _
    '''*             Handles dgLAR.CurrentCellActivating
    '''*
    '''* Returns: NONE
    '''*
    '''* Purpose: Hard sets the column sender to the first column.
    '''*          This event insures that when the user clicks on a row, the row stays highlighted
    '''*          , neither further expands to allow a data value to be read, nor goes
    '''*          to an edit mode for the column, where the user can now input data.
    '''****************************************************************
    Private Sub dgLAR_CurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles dgLAR.CurrentCellActivating
        ' Forcing column 0 keeps the current cell off the data columns, so a click highlights the
        ' row without opening a cell for reading or editing.
        e.ColIndex = 0
        Exit Sub
    End Sub
    '''***************************************************************
    '''* Name: dgLAR_CurrentCellMoving 
    '''* Type: Sub
    '''* Parameters: ByVal sender As Object, _
    '''*             ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovingEventArgs _
    '''*             Handles dgLAR.CurrentCellMoving
    '''*
    '''* Returns: NONE
    '''*
    '''* Purpose: Hard sets the column sender to the first column.
    '''*          This event insures that when the user clicks on a row, the row stays highlighted
    '''*          , neither further expands to allow a data value to be read, nor goes
    '''*          to an edit mode for the column, where the user can now input data.
    '''*          also disabling keyboard contrls for the grid.
    '''****************************************************************
    Private Sub dgLAR_CurrentCellMoving(ByVal sender As Object, _
        ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovingEventArgs) _
        Handles dgLAR.CurrentCellMoving
        ' Every move lands in column 0, the same rule as CurrentCellActivating, so the current
        ' cell never reaches a data column.
        e.ColIndex = 0
    End Sub

    '''***************************************************************
    '''* Name: GetDataGridRecordCount 
    '''* Type: Function
    '''* Parameters: NONE
    '''* Returns: Integer -- indicating the number of records retrieved in the
    '''*          LAR Results grid
    '''* Purpose: This routine returns the current record count of the LAR results
    '''*          grid
    '''****************************************************************
    Public Function GetDataGridRecordCount() As Integer
        ' Counts rows in LarRowCollection, the grid's data source, so an empty collection gives 0.
        GetDataGridRecordCount = LarRowCollection.RowCount()
    End Function

    Public Sub dgLAR_RowEnter(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles dgLAR.RowEnter
        'the below suppression var is setup during grid sort processing
        'Need to avoid calling cm.position property - messing up the grid sort processing
        If _blnSuppressCMPositionChanged = True Then
            Exit Sub
        End If

        Dim intRow As Integer

        If e Is Nothing Then
            ' A call with no event arguments is treated as entering the first data row, row 1.
            intRow = 1
        Else
            intRow = e.RowIndex
        End If
        If GetDataGridRecordCount() > 0 Then
            'Remove any ranges, if they exist - dataGrid.UnSelect need to be invoked on the dataGrid.
            If dgLAR.Selections.Ranges.Count > 0 Then
                dgLAR.Selections.Remove(dgLAR.Selections.Ranges(0))
            End If
            ' Selects the whole row, so the highlight covers the entered row rather than a single
            ' cell.
            dgLAR.Selections.Add(GridRangeInfo.Row(intRow))
            ' Grid row 0 is the column header, so data starts at row 1 and grid row n maps to
            ' collection index n - 1; for example, grid row 3 shows LarRowCollection(2).
            If intRow > 0 Then
                ' The detail report is rebuilt here only while the Loan Application Detail tab,
                ' index 1, is showing; the tab change handler rebuilds it when that tab is opened.
                If TabControlAdvLAR.SelectedIndex = 1 Then
                    ' the below method updates the loanDetail report based on the row index selected in dataGrid
                    RefreshLoanDetailReport(intRow - 1)
                End If
            End If
        End If
    End Sub


    '''***************************************************************
    '''* Name: SetDataGridFocus 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This routine sets the focus to the first row of the LAR results grid
    '''****************************************************************
    Public Sub SetDataGridFocus()
        If GetDataGridRecordCount() > 0 Then
            dgLAR.Focus()

            ' Row 1 is the first data row, since row 0 is the header.
            dgLAR.CurrentCell.MoveTo(1, 0)

        End If
    End Sub
    '''***************************************************************
    '''* Name: dgLAR_KeyDown 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs _
    '''*             Handles dgLAR.KeyDown
    '''* Returns: NONE
    '''* Purpose: This routine handles trapping a Tab or Shift-Tab keypress and forces the tabbing to occur
    '''*          to the next control (the previous one on Shift-Tab).  This keeps the focus on the controls while processing is 
    '''*           occurring
    '''****************************************************************
    Private Sub dgLAR_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgLAR.KeyDown
        If e.KeyCode = Keys.Tab Then
            Me.SelectNextControl(Me.dgLAR, Not e.Shift, True, True, True)
            e.Handled = True
        End If
    End Sub
    '''***************************************************************
    '''* Name: GetCurrentRow 
    '''* Type: Function
    '''* Parameters: NONE
    '''* Returns:  Integer - value of the current row of the dataGrid
    '''* Purpose: This routine returns the current dataGrid row in the LAR screen
    '''*
    '''****************************************************************
    Public Function GetCurrentRow() As Integer
        ' this retrieves screen row index
        GetCurrentRow = dgLAR.CurrentCell.RowIndex
    End Function
    '''***************************************************************
    '''* Name: ResetSnapShotVariables 
    '''* Type: Sub
    '''* Parameters: ByVal strColName As String
    '''* Returns: NONE
    '''* Purpose: This routine resets the snapShot variables when there are certain 
    '''*          columns are modified 
    '''*
    '''****************************************************************
    Public Sub ResetSnapShotVariables(ByVal strColName As String)
        If strSnapShotCols Is Nothing Then Exit Sub
        ' A match anywhere in the saved list drops the whole snapshot state; cleared slots hold
        ' empty strings, so an empty name matches whenever any slot is unused.
        If Array.IndexOf(strSnapShotCols, strColName) >= 0 Then
            Call ClearAllSnapShotVariables()
        End If
    End Sub
    '''***************************************************************
    '''* Name: ClearAllSnapShotVariables 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This routine resets the all snapShot flag variables to false
    '''*          These variables are basically used for generically keeping track of the
    '''*          SnapShot related activates. This Function is  called when user clicks the
    '''*          "Reset" button or " Institution Search" button or any actions that causes
    '''*          to reset default primary keys for the main criteria.
    '''****************************************************************
    Public Sub ClearAllSnapShotVariables()
        lblSnapShot.Visible = False
        blnSnapShot = False
        blnSnapShotAdvanced = False
        ' resetting the snapShotarray
        Call ClearSnapShotArray()
    End Sub
    '''***************************************************************
    '''* Name: ClearSnapShotArray 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This routine is used for resetting the snapshot column array to empty string 
    '''*
    '''****************************************************************
    Public Sub ClearSnapShotArray()
        ' GetUpperBound(0) is 35 here, so all 36 slots are blanked.
        For intSBAIncr As Integer = 0 To strSnapShotCols.GetUpperBound(0)
            strSnapShotCols(intSBAIncr) = ""
        Next intSBAIncr
    End Sub
    '''***************************************************************
    '''* Name: BuildSnapShotArray 
    '''* Type: Sub
    '''* Parameters: NONE
    '''* Returns: NONE
    '''* Purpose: This array object prepares the actual snapshot array and prepares the header
    '''*          columns field names into a string, this method is called when SaveSnapShot button is 
    '''*          clicked
    '''****************************************************************
    Public Sub BuildSnapShotArray()
        Dim _counter As Integer = 0
        Dim ctl As System.Windows.Forms.Control
        ' Set back to False first, so it ends True only if an advanced criterion is recorded
        ' below.
        blnSnapShotAdvanced = False
        'resetting the snapShotarray
        Call ClearSnapShotArray()
        For Each ctl In _ucSearch.Controls
            ' Every control name in _ucSearch must be at least three characters long, or Substring
            ' throws; only combo boxes holding text are recorded, in the order they appear in
            ' Controls.
            If ctl.Name.Substring(0, 3) = "cbx" And ctl.Text <> "" Then
                ' strSnapShotCols holds 36 names, indexes 0 to 35, so the main and advanced
                ' criteria recorded together must not go past that.
                strSnapShotCols(_counter) = ctl.Name
                _counter += 1
            End If
        Next ctl

        ' process advanced search criteria column headers 
        For Each ctl In _ucAdvancedSearch.Controls
            ' skip in between math operator controls in ucAdvancedSearch,
            ' checking for the Combobox controls or text box controls
            If ctl.Name.IndexOf("Operator") < 0 And ctl.Name.Substring(0, 3) = "cbx" Or ctl.Name.Substring(0, 3) = "txt" Then
                Select Case ctl.Name
                    'For Rate spread
                    Case "txtRateSpread"
                        ' A rate spread counts when it is above zero, or when the operator is "=
                        ' NA", which needs no number; the text must hold a number or
                        ' Convert.ToSingle throws.
                        If Convert.ToSingle(ctl.Text) > 0 Or _ucAdvancedSearch.cbxRateSpreadOperator.Text = "= NA" Then
                            strSnapShotCols(_counter) = ctl.Name
                            _counter += 1
                            blnSnapShotAdvanced = True
                        End If
                        'Tract 
                    Case "txtTract"
                        ' A tract number counts unless the "List..." operator is chosen, in which
                        ' case txtTractList is recorded instead; "= NA" counts on its own.
                        If (Convert.ToSingle(ctl.Text) > 0 And _ucAdvancedSearch.cbxTractOperator.Text <> "List...") _
                            Or _ucAdvancedSearch.cbxTractOperator.Text = "= NA" Then
                            strSnapShotCols(_counter) = ctl.Name
                            _counter += 1
                            blnSnapShotAdvanced = True
                        End If
                    Case "txtTractList"
                        ' The tract list counts only while the "List..." operator is chosen.
                        If (ctl.Text <> "" And _ucAdvancedSearch.cbxTractOperator.Text = "List...") Then
                            strSnapShotCols(_counter) = ctl.Name
                            _counter += 1
                            blnSnapShotAdvanced = True
                        End If

                    Case "txtLoanAmount"
                        ' Loan amount has no NA case; it counts only when above zero, and its text
                        ' must be a whole number.
                        If Convert.ToInt32(ctl.Text) > 0 Then
                            strSnapShotCols(_counter) = ctl.Name
                            _counter += 1
                            blnSnapShotAdvanced = True
                        End If
                    Case "txtApplicantIncome"
                        ' Same rule as rate spread, but the text must be a whole number.
                        If Convert.ToInt32(ctl.Text) > 0 Or _ucAdvancedSearch.cbxApplicantIncomeOperator.Text = "= NA" Then
                            strSnapShotCols(_counter) = ctl.Name
                            _counter += 1
                            blnSnapShotAdvanced = True
                        End If
                    Case Else
                        ' Any other combo box or text box counts as soon as it holds text.
                        If ctl.Text <> "" Then
                            strSnapShotCols(_counter) = ctl.Name
                            _counter += 1
                            blnSnapShotAdvanced = True
                        End If
                End Select
            End If

        Next ctl

    End Sub
    '''***************************************************************
    '''* Name: RefreshLoanDetailReport 
    '''* Type: Sub
    '''* Parameters: Integer
    '''* Returns: None
    '''* Purpose: This event is raised when Row Index of the LAR ListBox is changed on the LAR Screen
    '''*         when value of Tab Index is changed using the ChangeTab Button or from ChangeTab Menu Items
    '''****************************************************************

    Public Sub RefreshLoanDetailReport(ByVal intRowIndex As Integer)
        ' A new one-row table is built on every refresh, so the report only ever holds the
        ' selected loan.
        Dim LarRowCollLAr As New dsLarData.lar_dataDataTable
        Dim rowLar As dsLarData.lar_dataRow

        rowLar = LarRowCollLAr.Newlar_dataRow
        ' bug fix 1.5609 filling the dataset object with the values from the LARRowCollection.LAR strongly typed dataset
        rowLar.sequence = LarRowCollection(intRowIndex).sequence
        ' Fields are copied one by one; a column added to LarRowCollection reaches the report only
        ' if it is also copied here.
        rowLar.respid = LarRowCollection(intRowIndex).respid
        rowLar.agycd = LarRowCollection(intRowIndex).agycd
        rowLar.msa_code = LarRowCollection(intRowIndex).msa_code
        'MSA
        rowLar.state_code = LarRowCollection(intRowIndex).state_code
        'State
        rowLar.county_code = LarRowCollection(intRowIndex).county_code
        'County
        rowLar.tract_code = LarRowCollection(intRowIndex).tract_code
        'Tract
        rowLar.year = LarRowCollection(intRowIndex).year
        'Year
        rowLar.loan_type = LarRowCollection(intRowIndex).loan_type
        'Loan Type
        rowLar.property_type = LarRowCollection(intRowIndex).property_type
        'Property Type
        rowLar.loan_purpose = LarRowCollection(intRowIndex).loan_purpose
        'Loan Purpose
        rowLar.occupancy = LarRowCollection(intRowIndex).occupancy
        'Occupancy
        rowLar.loan_amount = LarRowCollection(intRowIndex).loan_amount
        'Loan Amount
        rowLar.preapprovals = LarRowCollection(intRowIndex).preapprovals
        'Preapproval
        rowLar.action_type = LarRowCollection(intRowIndex).action_type
        rowLar.applicant_ethnicity = LarRowCollection(intRowIndex).applicant_ethnicity
        rowLar.co_applicant_ethnicity = LarRowCollection(intRowIndex).co_applicant_ethnicity
        rowLar.applicant_race_1 = LarRowCollection(intRowIndex).applicant_race_1
        rowLar.applicant_race_2 = LarRowCollection(intRowIndex).applicant_race_2
        rowLar.applicant_race_3 = LarRowCollection(intRowIndex).applicant_race_3
        rowLar.applicant_race_4 = LarRowCollection(intRowIndex).applicant_race_4
        rowLar.applicant_race_5 = LarRowCollection(intRowIndex).applicant_race_5
        rowLar.co_applicant_race_1 = LarRowCollection(intRowIndex).co_applicant_race_1
        rowLar.co_applicant_race_2 = LarRowCollection(intRowIndex).co_applicant_race_2
        rowLar.co_applicant_race_3 = LarRowCollection(intRowIndex).co_applicant_race_3
        rowLar.co_applicant_race_4 = LarRowCollection(intRowIndex).co_applicant_race_4
        rowLar.co_applicant_race_5 = LarRowCollection(intRowIndex).co_applicant_race_5
        rowLar.applicant_sex = LarRowCollection(intRowIndex).applicant_sex
        rowLar.co_applicant_sex = LarRowCollection(intRowIndex).co_applicant_sex
        rowLar.applicant_income = LarRowCollection(intRowIndex).applicant_income
        rowLar.purchaser_type = LarRowCollection(intRowIndex).purchaser_type
        rowLar.denial_reason_1 = LarRowCollection(intRowIndex).denial_reason_1
        rowLar.denial_reason_2 = LarRowCollection(intRowIndex).denial_reason_2
        rowLar.denial_reason_3 = LarRowCollection(intRowIndex).denial_reason_3
        rowLar.rate_spread = LarRowCollection(intRowIndex).rate_spread
        rowLar.HOEPA_status = LarRowCollection(intRowIndex).HOEPA_status
        rowLar.lien_status = LarRowCollection(intRowIndex).lien_status
        rowLar.edit_status = LarRowCollection(intRowIndex).edit_status
        rowLar.population = LarRowCollection(intRowIndex).population
        rowLar.minority_population_percent = LarRowCollection(intRowIndex).minority_population_percent
        rowLar.median_income = LarRowCollection(intRowIndex).median_income
        rowLar.tract_msa_income_percent = LarRowCollection(intRowIndex).tract_msa_income_percent
        rowLar.owner_occ_units = LarRowCollection(intRowIndex).owner_occ_units
        rowLar.owner_occ_1_to_4_family = LarRowCollection(intRowIndex).owner_occ_1_to_4_family
        rowLar.app_date_pre_2004 = LarRowCollection(intRowIndex).app_date_pre_2004

        LarRowCollLAr.Rows.Add(rowLar)
        ' DataSource must be set before Run, since Run reads the table assigned here.
        _rptLoanDetail.DataSource = LarRowCollLAr
        _rptLoanDetail.Run()
        _rptLoanDetail.blnSuppressLoanDetailReport = False
    End Sub
    '''***************************************************************
    '''* Name: TabControlAdvLAR_SelectedIndexChanging 
    '''* Type: Sub
    '''* Parameters: ByVal sender As Object, ByVal args As Syncfusion.Windows.Forms.Tools.SelectedIndexChangingEventArgs _
    '''*             Handles TabControlAdvLAR.SelectedIndexChanging
    '''* Returns: NONE
    '''* Purpose: Checks to insure user has selected LAR records and displayed them, prior to entering 
    '''*          the Loan Detail Tab
    '''****************************************************************
    Private Sub TabControlAdvLAR_SelectedIndexChanging(ByVal sender As Object, ByVal args As Syncfusion.Windows.Forms.Tools.SelectedIndexChangingEventArgs) Handles TabControlAdvLAR.SelectedIndexChanging
        ' Index 1 is the detail tab; switching to it is cancelled while the grid holds no rows, so
        ' the report is never asked for a row that does not exist.
        If args.NewSelectedIndex = 1 Then
            If Me.GetDataGridRecordCount <= 0 Then
                MessageBox.Show("Please retrieve the LAR records for viewing Loan Application Detail!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                args.Cancel = True
            End If
        End If
    End Sub
    '''***************************************************************
    '''* Name: TabControlAdvLAR_SelectedIndexChanged 
    '''* Type: Sub
    '''* Parameters: ByVal sender As System.Object, ByVal e As System.EventArgs _ 
    '''*  Handles TabControlAdvLAR.SelectedIndexChanged 
    '''* Returns: NONE
    '''* Purpose: Processes normal tab changes from Search Tab to Loan Detail Page,
    '''*         or loads Loan Detail Report in new tab window, depending upon whether
    '''*         or not data is present in the LAR grid.
    '''****************************************************************
    Private Sub TabControlAdvLAR_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControlAdvLAR.SelectedIndexChanged
        Dim intPageIndex As Integer = 0
        Dim intTabIndex As Integer = TabControlAdvLAR.SelectedIndex
        Try

            Call HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)

            If intTabIndex = 1 Then

                ' The report is restarted here before RefreshLoanDetailReport runs it again for
                ' the selected row.
                _rptLoanDetail.Restart()
                'Waits for _rptLoanDetail to run
                Application.DoEvents()

                Dim intRowCount As Integer = GetCurrentRow()

                ' GetCurrentRow returns a grid row index; 0 is the header, so only rows from 1 up
                ' select a loan, and grid row n is LarRowCollection(n - 1).
                If intRowCount > 0 Then
                    ' the below method updates the loanDetail report based on the row index selected in dataGrid
                    RefreshLoanDetailReport(intRowCount - 1)
                End If

            End If

            ' Index 0 is the Search tab; these calls run every time the user comes back to it.
            If intTabIndex = 0 Then
                _ucAdvancedSearch.AdvancedCriteriaComboboxBugFix()
                _ucSearch.MainCriteriaComboboxBugFix()
            End If

            ' For Each gives no index, so intPageIndex counts pages in TabPages order to find the
            ' selected one.
            For Each crPage As TabPageAdv In TabControlAdvLAR.TabPages
                ' Bold the selected page
                If intPageIndex = intTabIndex Then
                    ' Only the selected tab is bold; every other tab is set back to regular on
                    ' each change.
                    crPage.TabFont = New Font(crPage.Font, FontStyle.Bold)
                Else
                    ' put others in regular also
                    crPage.TabFont = New Font(crPage.Font, FontStyle.Regular)
                End If
                intPageIndex += 1
            Next

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            Call HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
        End Try

    End Sub
    ' end of tab index changed method


End Class
