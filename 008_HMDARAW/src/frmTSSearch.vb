' Lets the user look up institutions by one of up to five sets of criteria, lists the matches in a
' bound grid and shows the details of the selected row. Each search radio button swaps its own
' reusable user control into pnlSearch. btnSearch copies that control's inputs into a
' classParamObjectTS, rejects text with quote, bracket or comment characters, and passes the
' object to classDBManager.RetrieveTSSearchResults. The CurrencyManager cm over the grid's data
' source is the shared cursor: its position drives the row highlight and detail labels, and the
' LAR search, MSA office and print buttons all read cm.Current. The application name, "PMIC" or
' "HMDA", decides which columns, labels and search options appear.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Resources
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class frmTSSearch
    ''' <summary>
    ''' Built in Load from a private copy of state_list_for_ts, with an All row (code 0) added and
    ''' any state 99 removed; btnSearch sorts it by state_code to look up a state's abbreviation.
    ''' </summary>
    Public dvState As System.Data.DataView
    ''' <summary>
    ''' Built in Load from a private copy of msa_list with an All row whose msa_code is "0".
    ''' </summary>
    Public dvMSA As System.Data.DataView
    ''' <summary>
    ''' A separate copy from dvState, so deleting state 99 from dvState leaves this list complete.
    ''' </summary>
    Public dvStateWithNA As System.Data.DataView    'combobox used with Not Applicable option
    ''' <summary>
    ''' Each search user control is created once and kept for the form's life; the panel click
    ''' handlers swap them in and out of pnlSearch, so a control keeps its input unless its handler
    ''' clears it.
    ''' </summary>
    Dim _ucByInstName As ucByInstName = New ucByInstName
    Dim _ucByHomeOfficeLocation As ucByHomeOfficeLocation = New ucByHomeOfficeLocation
    Dim _ucByLoanLocation As ucByLoanLocation = New ucByLoanLocation
    Dim _ucByOtherDetails As ucByOtherDetails = New ucByOtherDetails
    Dim _ucByRssdTopHolder As ucByRssdTopHolder = New ucByRssdTopHolder
    ''' <summary>
    ''' Set True when a search runs and False when the institution-name panel is loaded.
    ''' </summary>
    Dim blnSearchPerformed As Boolean
    ''' <summary>
    ''' Number of the panel now shown in pnlSearch: 0 for none, 1 to 5 for the five options. Each
    ''' click handler exits early when its own number is current, so clicking the checked option
    ''' again keeps the user's input; btnReset sets it to 0 to force a reload.
    ''' </summary>
    Dim intCurrentRadioButton As Integer = 0
    ''' <summary>
    ''' One report object serves every print request and is disposed when the form closes.
    ''' </summary>
    Dim rpt As New rptInstDetails

    ''' <summary>
    ''' Sets fixed widths for the named grid columns and captures the CurrencyManager after the
    ''' designer code has bound the grid.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        dgInstitution.Model.ColWidths("respid") = 90
        dgInstitution.Model.ColWidths("respondent_rssdid") = 120
        dgInstitution.Model.ColWidths("agycd") = 65
        dgInstitution.Model.ColWidths("ts_name") = 250
        dgInstitution.Model.ColWidths("ts_address") = 250
        dgInstitution.Model.ColWidths("ts_city") = 120
        dgInstitution.Model.ColWidths("ts_state") = 85
        dgInstitution.Model.ColWidths("respondent_fips") = 85
        dgInstitution.Model.ColWidths("ts_zip") = 70
        dgInstitution.Model.ColWidths("ts_tax_id") = 90
        dgInstitution.Model.ColWidths("parent_rssdid") = 120
        dgInstitution.Model.ColWidths("parent_name") = 250
        dgInstitution.Model.ColWidths("parent_address") = 250
        dgInstitution.Model.ColWidths("parent_city") = 120
        dgInstitution.Model.ColWidths("parent_state") = 95
        dgInstitution.Model.ColWidths("parent_zip") = 80
        dgInstitution.Model.ColWidths("panel_assets") = 80
        dgInstitution.Model.ColWidths("panel_other_lender") = 55
        dgInstitution.Model.ColWidths("topholder_rssdid") = 120
        dgInstitution.Model.ColWidths("topholder_name") = 250
        dgInstitution.Model.ColWidths("topholder_city") = 120
        dgInstitution.Model.ColWidths("topholder_state") = 95
        dgInstitution.Model.ColWidths("topholder_country") = 250
        ' This must run after InitializeComponent, because the grid's DataSource is set there;
        ' until this line cm is Nothing, which is why dvPanelTS1_ListChanged checks for it.
        cm = CType(Me.BindingContext(dgInstitution.DataSource), CurrencyManager)
    End Sub

#Region "Form Load Methods"
    ''' <summary>
    ''' Adapts the layout to the application name, builds the state and MSA lists, hides the detail
    ''' area and loads the first search panel. Any failure is logged and closes the form.
    ''' </summary>
    Private Sub frmTSSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intIndex As Int32
        Try
            If HMDARawData.strAppName = "PMIC" Then
                ' Column indexes are positional, so adding or reordering grid columns changes
                ' which columns PMIC hides.
                dgInstitution.SetColHidden(3, 3, True)
                dgInstitution.SetColHidden(11, 16, True)
                dgInstitution.SetColHidden(19, 23, True)
                dgInstitution.SetColHidden(17, 17, True)
                lblPanelAssetsValue.Visible = False
                lblPanelAssets.Visible = False
                lblRSSDID.Visible = False
                lblRSSDIDValue.Visible = False
            End If

            If HMDARawData.strAppName = "PMIC" Then
                ' For PMIC the top holder option is removed from the group entirely, so it can
                ' never be checked and its branch in btnSearch never runs.
                GroupBox1.Controls.Remove(rbtnByRssdTopHolder)
            End If

            If HMDARawData.strAppName = "HMDA" Then
                ' Under HMDA the top holder button is placed at y = 88, directly above the
                ' other-details button.
                With rbtnByRssdTopHolder
                    .AccessibleDescription = "By RSSD and top holder search option"
                    .AccessibleName = "By RSSD and top holder search option"
                    .AccessibleRole = AccessibleRole.RadioButton
                    .Font = New Font("Arial", 8.25!)
                    .Location = New System.Drawing.Point(16, 88)
                    .Name = "rbtnByRssdTopHolder"
                    .Size = New System.Drawing.Size(212, 24)
                    .TabIndex = 4
                    .Text = "By RSSD ID, Top Holder Name"
                    .UseVisualStyleBackColor = True
                End With
            End If

            ' The default position sits below the top holder option; PMIC moves it up to 88 to
            ' fill the gap left by the removed button.
            rbtnByOtherDetails.Location = New System.Drawing.Point(16, 112)

            If HMDARawData.strAppName = "PMIC" Then
                rbtnByOtherDetails.Location = New System.Drawing.Point(16, 88)
            End If

            ' Attached here rather than in the designer; from then on every change to the bound
            ' list refits all column widths to their content.
            AddHandler dgInstitution.Binder.BindingListChanged, AddressOf dgInstitution_Binder_BindingListChanged

            'create new dataview reference to the state_list, if one is created, when the other is changed,
            'the other would automatically change as well, so two dataview are created referencing to the same source
            'dvState and dvStateWithNA will be used for All State and NA addition to the state list
            dvState = New DataView(HMDARawData.dsCache.Tables("state_list_for_ts").Copy)
            ' Calling Copy means both views sit over their own tables, so neither the All rows nor
            ' the state 99 deletion ever reach HMDARawData.dsCache.
            dvStateWithNA = New DataView(HMDARawData.dsCache.Tables("state_list_for_ts").Copy)
            AddAllRowStateCombobox(dvState)
            AddAllRowStateCombobox(dvStateWithNA)

            'remove state 99 from the TS search state combobox, actually there should be no state 99 in TS tables.
            dvState.Sort = "state_code"
            ' DataView.Find needs the Sort set just above and returns -1 when no row has code 99,
            ' in which case nothing is deleted.
            intIndex = dvState.Find("99")
            If intIndex > -1 Then
                dvState.Delete(intIndex)
            End If

            ' A copy as well, so the added All row stays out of the cached msa_list table.
            dvMSA = New DataView(HMDARawData.dsCache.Tables("msa_list").Copy)
            AddAllRowMSACombobox(dvMSA)

            ' Starts with the detail group boxes and labels hidden and empty.
            ResetInstitutionDetail(False)
            ' Windows clicks the checked option when the dialog focuses it, which loads its panel;
            ' Mono does not, so the first panel is loaded here (a later click returns at once).
            rbtnInstitutionName_Click(Nothing, Nothing)
        Catch ex As Exception
            ' A failure anywhere in loading is shown and logged, and the dialog is closed rather
            ' than shown half built.
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
            Me.Close()
        End Try
    End Sub

    Private Sub frmTSSearch_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Releases the shared report instance; whichever way the form closes, this handler is
        ' where it is freed.
        rpt.Dispose()
    End Sub

    ''' <summary>
    ''' Adds the All Row to the combobox
    ''' </summary>
    ''' <param name="dv">it should be a reference to dvState or dvStateWithNA</param>
    ''' <remarks>dvStateWithNA (for my combobox ... formatted_state_name,state_code)
    ''' has to contain all records from state_list table
    ''' therefore, two separate data view is declared in this  from
    ''' xWithNA contains static and Not Applicable records
    ''' x contains all states but Not Applicable record</remarks>
    Public Sub AddAllRowStateCombobox(ByRef dv As DataView)
        ' AddNew creates a pending row in the view's table, and EndEdit commits it. Sorting by
        ' state_code then places the All row, code 0, ahead of any positive state code.
        Dim drv As DataRowView = dv.AddNew()
        drv("state_code") = 0
        drv("formatted_state_name") = "00 - All (ALL)"
        drv.EndEdit()
        dv.Sort = "state_code"
    End Sub

    ''' <summary>
    ''' Adds the All Row to the combobox
    ''' </summary>
    ''' <param name="dv">it should be a reference to dvMSA</param>
    ''' <remarks></remarks>
    Public Sub AddAllRowMSACombobox(ByRef dv As DataView)
        ' Same pattern as the state list; converting the All row's "0" to an integer gives 0.
        Dim drv As DataRowView = dv.AddNew()
        drv("msa_code") = "0"
        drv("formatted_msa_name") = "All"
        drv.EndEdit()
        dv.Sort = "msa_code"
    End Sub
#End Region

#Region "Form Button Click Methods"
    ''' <summary>
    ''' Executes corresponding database query to determine institution search results based on the user's additional qualifying criteria.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' Only the fields for the checked option are filled, plus strSearchType naming which
        ' option it was.
        Dim param As New classParamObjectTS
        Dim intIndex As Int32
        Dim intResultCount As Integer

        Try
            Cursor = Cursors.WaitCursor
            ' The grid, details and counts are cleared first, and Refresh repaints so the user
            ' sees the empty form while the query runs.
            blnSearchPerformed = True
            ResetDataGrid()
            ResetInstitutionDetail(False)
            lblTSCount.Text = ""
            lblLARCount.Text = ""
            Me.Refresh()

            If rbtnByLoanLocation.Checked Then
                ' An All selection gives 0 for either MSA or state.
                param.intMSA = Convert.ToInt32(_ucByLoanLocation.cbxMSA.SelectedValue)
                param.intState = Convert.ToInt32(_ucByLoanLocation.cbxState.SelectedValue)
                param.strSearchType = "ByLoanLocation"
            ElseIf rbtnHomeOfficeLocation.Checked Then
                param.intState = Convert.ToInt32(_ucByHomeOfficeLocation.cbxState.SelectedValue)
                param.strCity = _ucByHomeOfficeLocation.txtCity.Text

                ' A -1 result means a warning has already been shown; Exit Sub skips the query,
                ' and the Finally block still restores the cursor.
                If classReferenceManager._frmTSSearch.CheckInvalidCharacters(param.strCity, "City") = -1 Then Exit Sub

                ' 0 is the All row, so an abbreviation is looked up only for a specific state;
                ' Find needs the sort on state_code and returns -1 when the code is absent,
                ' leaving strStateAbv unset.
                If param.intState > 0 Then
                    dvState.Sort = "state_code"
                    intIndex = dvState.Find(param.intState)
                    If intIndex > -1 Then
                        param.strStateAbv = Convert.ToString(dvState.Item(intIndex).Item("state_name_abv"))
                    End If
                End If

                param.strSearchType = "HomeOfficeLocation"
            ElseIf rbtnInstitutionName.Checked Then
                param.strRID = _ucByInstName.txtRID.Text
                param.strInstName = _ucByInstName.txtInstName.Text
                If HMDARawData.strAppName = "HMDA" Then
                    ' Under HMDA the agency comes from the combobox; PMIC has no agency choice and
                    ' always searches agency 8.
                    param.strAgencyCode = Convert.ToString(_ucByInstName.cbxAgencyCode.SelectedValue)
                Else
                    param.strAgencyCode = Convert.ToString(8)
                End If

                ' Every text field is screened before any query runs; the first field that fails
                ' stops the search.
                If classReferenceManager._frmTSSearch.CheckInvalidCharacters(param.strRID, "Respondent ID") = -1 Then Exit Sub
                If classReferenceManager._frmTSSearch.CheckInvalidCharacters(param.strAgencyCode, "Agency Code") = -1 Then Exit Sub
                If classReferenceManager._frmTSSearch.CheckInvalidCharacters(param.strInstName, "Institution Name") = -1 Then Exit Sub

                param.strSearchType = "InstitutionName"
            ElseIf rbtnByOtherDetails.Checked Then
                param.strTaxID = _ucByOtherDetails.txtTaxID.Text
                param.strAssetSymbol = Convert.ToString(_ucByOtherDetails.cbxAssetsOperator.SelectedItem)
                ' Convert.ToInt64 throws on an empty or non-numeric assets field; the Catch below
                ' shows the error and no query runs.
                param.lngAsset = Convert.ToInt64(_ucByOtherDetails.txtAssets.Text)
                If HMDARawData.strAppName = "HMDA" Then
                    ' Index 0 in the other-lender combobox means no filter and is sent as -1; PMIC
                    ' always sends 4.
                    If _ucByOtherDetails.cbxOLC.SelectedIndex = 0 Then
                        param.intOtherLenderCode = -1
                    Else
                        param.intOtherLenderCode = Convert.ToInt32(_ucByOtherDetails.cbxOLC.SelectedValue)
                    End If
                Else
                    param.intOtherLenderCode = 4
                End If
                param.strSearchType = "ByOtherDetails"

                If classReferenceManager._frmTSSearch.CheckInvalidCharacters(param.strTaxID, "Tax ID") = -1 Then Exit Sub
            ElseIf rbtnByRssdTopHolder.Checked Then
                param.strRespRssd = _ucByRssdTopHolder.txtRespRssd.Text
                param.strThName = _ucByRssdTopHolder.txtThName.Text
                param.strThRssd = _ucByRssdTopHolder.txtThRssd.Text

                If classReferenceManager._frmTSSearch.CheckInvalidCharacters(param.strRespRssd, "Respondent RSSD") = -1 Then Exit Sub
                If classReferenceManager._frmTSSearch.CheckInvalidCharacters(param.strThName, "Top Holder Name") = -1 Then Exit Sub
                If classReferenceManager._frmTSSearch.CheckInvalidCharacters(param.strThRssd, "Top Holder RSSD") = -1 Then Exit Sub

                param.strSearchType = "RssdTopHolder"
            End If

            ' Runs the query for the chosen search type; the outcome is read back through the
            ' bound grid's CurrencyManager.
            classDBManager.RetrieveTSSearchResults(param)

            ' cm.Count is the number of rows in the grid's bound list.
            intResultCount = GetDataGridRecordCount()

            ' Zero rows disable the three buttons that act on a selected institution.
            If intResultCount <= 0 Then
                MessageBox.Show("Your search parameters did not return any institutions.", "Invalid Search", MessageBoxButtons.OK, MessageBoxIcon.Error)
                btnLarSearch.Enabled = False
                btnMSAOffices.Enabled = False
                btnPrintInstDetail.Enabled = False
                ResetInstitutionDetail(False)
            Else
                ' Results are ordered by agency code, then respondent ID.
                dvPanelTS1.Sort = "agycd, respid"
                btnLarSearch.Enabled = True
                btnMSAOffices.Enabled = True
                btnPrintInstDetail.Enabled = True
                dgInstitution.Focus()
                ' Row 1 is the first data row; the CurrentCellActivating handler moves the column
                ' to 0 anyway.
                dgInstitution.CurrentCell.Activate(1, 1)
                RefreshInstDetail()
            End If

            ' The count label is set for empty results as well, showing 0.
            lblTSCount.Text = "Number of Institutions Retrieved: " & intResultCount.ToString
            Me.Refresh()
            Application.DoEvents()
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Clears Institution Search grid for data, labels for Institution and LAR counts and Institution Detail. Default selection
    ''' is a Search by Institution Name. Sets cursor to IBeam control to prepare user for search criteria entry input.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Returns the form to its opening state, with the institution-name panel loaded and
        ' cleared and the grid sort removed.
        ResetDataGrid()
        ResetInstitutionDetail(False)
        _ucByLoanLocation.ResetComboboxes()
        lblTSCount.Text = ""
        lblLARCount.Text = ""
        btnSearch.Enabled = True
        btnPrintInstDetail.Enabled = False
        btnMSAOffices.Enabled = False
        btnLarSearch.Enabled = False
        ' Resetting to 0 stops rbtnInstitutionName_Click from exiting early. Setting Checked does
        ' not raise Click, so the handler is called directly on the next line.
        intCurrentRadioButton = 0
        rbtnInstitutionName.Checked = True
        rbtnInstitutionName_Click(Nothing, Nothing)
        dvPanelTS1.Sort = ""
    End Sub

    ''' <summary>
    ''' Will check to verify that an Institution row is selected in the grid and display related MSA/MD Office List.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnMSAOffices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMSAOffices.Click
        Dim drv As DataRowView
        ' Position is -1 when the grid has no rows.
        If cm.Position > -1 Then
            drv = CType(cm.Current, DataRowView)
            ' The new form is stored in classReferenceManager and shown modally for the selected
            ' respondent and agency.
            classReferenceManager._frmMSAOffice = New frmMSAOffice(Convert.ToString(drv("respid")), Convert.ToString(drv("agycd")))
            classReferenceManager._frmMSAOffice.ShowDialog()
        Else
            MessageBox.Show("Please select an institution for MSA/MD Office list.", "Invalid Institution", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Will check to verify that an Institution row is selected in the grid, set LAR Search RIDAndAgency string to selected row and perform LAR search per user additional
    ''' qualifying criteria.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnLarSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLarSearch.Click
        If cm.Position > -1 Then
            Dim drv As DataRowView = CType(cm.Current, DataRowView)
            ' The key is respid and agycd joined with no separator; respid "12345" with agency "9"
            ' gives "123459".
            classReferenceManager._frmLarSearch.strRIDAndAgency = Convert.ToString(drv("respid")) & Convert.ToString(drv("agycd"))
            ' OK tells the caller to run the LAR search with the key set just above; the form is
            ' then disposed and closed.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Dispose()
            Me.Close()
        Else
            MessageBox.Show("Please select an institution for LAR search.", "Invalid Institution", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Will check to verify that an Institution row is selected in the grid (from Institution Search grid) and print the Institution Detail.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnPrintInstDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintInstDetail.Click
        Try
            If cm.Position > -1 Then
                Dim drv As DataRowView = CType(cm.Current, DataRowView)
                ' Printing failures are rethrown by PrintActiveReport and reported by the Catch
                ' here.
                PrintActiveReport(Convert.ToString(drv("respid")), Convert.ToString(drv("agycd")))
            Else
                MessageBox.Show("Please select a TS for printing!", "Invalid TS", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Closes Institution Search by simulating a cancel.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel leaves strRIDAndAgency untouched, so the caller can tell that no institution was
        ' chosen.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Dispose()
        Me.Close()
    End Sub
#End Region

#Region "Institution Search Grid Methods"
    Private Sub dgInstitution_CurrentCellActivating(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles dgInstitution.CurrentCellActivating
        ' Keeps the current cell in column 0 whatever cell is clicked, so activating a cell
        ' changes only the row.
        e.ColIndex = 0
    End Sub

    Private Sub dgInstitution_CurrentCellMoving(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovingEventArgs) Handles dgInstitution.CurrentCellMoving
        ' Same rule for keyboard or programmatic moves: only the row changes, never the column.
        e.ColIndex = 0
    End Sub

    ''' <summary>
    ''' Counts rows through cm, so the result is the number of rows in the grid's bound list.
    ''' </summary>
    Public Function GetDataGridRecordCount() As Integer
        Return cm.Count
    End Function

    ''' <summary>
    ''' Will Search Results Grid to alphabetical correct location and set list box into correct position.
    ''' </summary>
    ''' <param name="strFieldName"></param>
    ''' <param name="strValue"></param>
    ''' <remarks></remarks>
    Public Sub FindRowInDataGrid(ByVal strFieldName As String, ByVal strValue As String)
        ' Works in two steps. First it takes the first value, in sorted order, that starts with
        ' strValue in a fresh view over the whole table. Then it finds that exact value in
        ' dvPanelTS1, now re-sorted by the same field, and moves the cursor there. For example,
        ' "First" on ts_name with rows "First State" and "First Bank" picks "First Bank". The grid
        ' also stays sorted by strFieldName afterwards.
        Dim drv As DataView
        Dim intIndex As Integer
        Dim objValue As String = ""
        Try
            ' VB string comparison treats Nothing as equal to "", so a Nothing value exits here
            ' too.
            If strValue Is Nothing Or strValue = "" Or GetDataGridRecordCount() < 1 Then Exit Sub
            'Find Matching row in result table
            drv = New DataView(DsPanelTS1.hmda_panel_ts)
            drv.Sort = strFieldName
            drv.RowFilter = strFieldName & " LIKE '" & strValue & "*'"

            ' With no prefix match objValue stays "", and the exact search below then moves the
            ' cursor only if a row has an empty value.
            If drv.Count > 0 Then objValue = Convert.ToString(drv(0)(strFieldName))

            'find row in datagrid table
            dvPanelTS1.Sort = strFieldName
            intIndex = dvPanelTS1.Find(objValue)
            If intIndex > -1 Then
                cm.Position = intIndex
                ' Grid rows are one ahead of list positions because row 0 is the header, so
                ' position 4 becomes top row 5.
                dgInstitution.SetTopRow(cm.Position + 1)
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the highlight and the detail panel in step with the cursor. The first selection range
    ''' is replaced by the whole grid row at position + 1, for example position 0 becomes grid row
    ''' 1.
    ''' </summary>
    Private Sub cm_PositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cm.PositionChanged
        If cm.Count > 0 Then
            If dgInstitution.Selections.Ranges.Count > 0 Then dgInstitution.Selections.Remove(dgInstitution.Selections.Ranges(0))
            dgInstitution.Selections.Add(GridRangeInfo.Row(cm.Position + 1))
            RefreshInstDetail()
        End If
    End Sub

    Public Sub ResetDataGrid()
        ' Clearing the table empties the grid through its binding; scrolling is reset so the next
        ' results start at the top left.
        DsPanelTS1.hmda_panel_ts.Rows.Clear()
        dgInstitution.SetCurrentHScrollPixelPos(0)
        dgInstitution.SetCurrentVScrollPixelPos(0)
    End Sub

    Private Sub dgInstitution_CellDoubleClick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles dgInstitution.CellDoubleClick
        ' A double-click runs the LAR search, which closes the dialog, only when HitTest returns
        ' 3.
        If dgInstitution.HitTest(New Point(e.MouseEventArgs.X, e.MouseEventArgs.Y)) = 3 Then
            btnLarSearch_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A Reset, such as a reload or a new sort, scrolls to the top and puts the cursor on the first
    ''' row; with no rows the LAR count label is cleared.
    ''' </summary>
    Private Sub dvPanelTS1_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dvPanelTS1.ListChanged
        If e.ListChangedType = ListChangedType.Reset Then
            If cm Is Nothing Then Exit Sub
            If cm.Count > 0 Then
                dgInstitution.SetTopRow(1)
                cm.Position = 0
            Else
                lblLARCount.Text = ""
            End If
        End If
    End Sub

    Private Sub dgInstitution_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgInstitution.MouseUp
        ' Clicking the row that is already current raises no PositionChanged, so the first row's
        ' highlight and details are refreshed here instead.
        If cm.Position = 0 Then
            If dgInstitution.Selections.Ranges.Count > 0 Then dgInstitution.Selections.Remove(dgInstitution.Selections.Ranges(0))
            dgInstitution.Selections.Add(GridRangeInfo.Row(cm.Position + 1))
            RefreshInstDetail()
        End If
    End Sub

    Private Sub dgInstitution_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgInstitution.KeyDown
        If e.KeyCode = Keys.Tab Then 'Override TAB-key function, repace grid cell navigation with winform control navigation.
            ' Tab moves focus to the next control on the form and Shift+Tab to the previous one,
            ' instead of moving between grid cells.
            Me.SelectNextControl(dgInstitution, Not e.Shift, True, True, True)
            e.Handled = True
        End If
    End Sub

    Private Sub dgInstitution_Binder_BindingListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        ' Refits every column to its content whenever the bound list changes.
        dgInstitution.Model.ColWidths.ResizeToFit(GridRangeInfo.Table)
    End Sub
#End Region

#Region "Panel Click Methods"
    ''' <summary>
    ''' When the user clicks Search by Institution Name radiobutton, clear user control Institution Name and Respondent 
    ''' ID data from memory and controls; set default Agency code to entire group; set cusor Institution Name txtbox 
    ''' control.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub rbtnInstitutionName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnInstitutionName.Click
        ' Loads the institution-name control into the panel. Only one control is kept in
        ' pnlSearch, so removing index 0 drops the previous panel.
        Try
            If intCurrentRadioButton = 1 Then Exit Sub
            lblInstructions.Text = "Enter the details and/or partial information:"
            If pnlSearch.Controls.Count > 0 Then pnlSearch.Controls.RemoveAt(0)
            pnlSearch.Controls.Add(_ucByInstName)
            _ucByInstName.txtInstName.Text = ""
            _ucByInstName.txtRID.Text = ""
            If HMDARawData.strAppName = "HMDA" Then
                ' The agency combobox is reset only under HMDA; PMIC searches use the fixed agency
                ' 8.
                _ucByInstName.cbxAgencyCode.SelectedIndex = 0
            End If
            _ucByInstName.txtInstName.Focus()
            intCurrentRadioButton = 1
            ' This option is the default one that btnReset and Load return to, and it is the only
            ' panel that clears the search flag.
            blnSearchPerformed = False
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' When the user clicks Search by Home Office Location radiobutton, clear user control City and StateAbrv data from
    ''' memory and controls and set cursor to City txtbox.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub rbtnHomeOfficeLocation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnHomeOfficeLocation.Click
        Try
            ' Loads the home office control with an empty city and state index 0.
            If intCurrentRadioButton = 2 Then Exit Sub
            lblInstructions.Text = "Enter the details and/or partial information:"
            If pnlSearch.Controls.Count > 0 Then pnlSearch.Controls.RemoveAt(0)
            pnlSearch.Controls.Add(_ucByHomeOfficeLocation)
            _ucByHomeOfficeLocation.txtCity.Text = ""
            _ucByHomeOfficeLocation.cbxState.SelectedIndex = 0
            _ucByHomeOfficeLocation.txtCity.Focus()
            intCurrentRadioButton = 2
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' When the user clicks Search by Loan Location radiobutton, clear user control MSA ID and StateAbrv data
    ''' from memory and controls and set cursor to MSA combobox.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub rbtnByLoanLocation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnByLoanLocation.Click
        Try
            ' The comboboxes are reset and then set to index 0, so both start on their first
            ' entry.
            If intCurrentRadioButton = 3 Then Exit Sub
            lblInstructions.Text = "Enter the details and/or partial information:"
            If pnlSearch.Controls.Count > 0 Then pnlSearch.Controls.RemoveAt(0)
            pnlSearch.Controls.Add(_ucByLoanLocation)
            _ucByLoanLocation.ResetComboboxes()
            _ucByLoanLocation.cbxState.SelectedIndex = 0
            _ucByLoanLocation.cbxMSA.SelectedIndex = 0
            _ucByLoanLocation.cbxState.Focus()
            intCurrentRadioButton = 3
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    Private Sub rbtnByOtherDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnByOtherDetails.Click
        Try
            ' Clears the tax ID and assets fields; the other-lender combobox exists only under
            ' HMDA.
            If intCurrentRadioButton = 4 Then Exit Sub
            lblInstructions.Text = "Enter the details and/or partial information:"
            If pnlSearch.Controls.Count > 0 Then pnlSearch.Controls.RemoveAt(0)
            pnlSearch.Controls.Add(_ucByOtherDetails)
            _ucByOtherDetails.txtTaxID.Text = ""
            _ucByOtherDetails.txtAssets.Text = ""
            _ucByOtherDetails.cbxAssetsOperator.SelectedIndex = 0
            If HMDARawData.strAppName = "HMDA" Then
                _ucByOtherDetails.cbxOLC.SelectedIndex = 0
            End If
            _ucByOtherDetails.txtTaxID.Focus()
            intCurrentRadioButton = 4
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    Private Sub rbtnByRssdTopHolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnByRssdTopHolder.Click
        Try
            ' Top holder panel; under PMIC this button has been removed, so only HMDA reaches this
            ' handler.
            If intCurrentRadioButton = 5 Then Exit Sub
            lblInstructions.Text = "Enter the details and/or partial information:"
            If pnlSearch.Controls.Count > 0 Then pnlSearch.Controls.RemoveAt(0)
            pnlSearch.Controls.Add(_ucByRssdTopHolder)
            _ucByRssdTopHolder.txtRespRssd.Text = ""
            _ucByRssdTopHolder.txtThName.Text = ""
            _ucByRssdTopHolder.txtThRssd.Text = ""
            _ucByRssdTopHolder.txtRespRssd.Focus()
            intCurrentRadioButton = 5
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub
#End Region

#Region "Institution Detail Methods"
    ''' <summary>
    ''' Shows the current row's details and LAR count, or hides the detail area when no row is
    ''' current.
    ''' </summary>
    Public Sub RefreshInstDetail()
        Dim drv As DataRowView
        If cm.Position > -1 Then
            drv = CType(cm.Current, DataRowView)
            DisplayInstitutionDetail(drv)
            ' record_count holds the LAR total shown for the institution.
            lblLARCount.Text = "Total # of LAR Records: " & Convert.ToString(drv("record_count"))
        Else
            ResetInstitutionDetail(False)
        End If
    End Sub

    ''' <summary>
    ''' Checks that the field entered does not contain inavlid characters (single quotes, double quotes or left and right
    ''' brackets). Returns -1 if an inavlid character is found.
    ''' </summary>
    ''' <param name="strInput"></param>
    ''' <param name="strFieldName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckInvalidCharacters(ByVal strInput As String, ByVal strFieldName As String, Optional ByVal blnDisplayMessage As Boolean = True) As Integer
        If strInput.IndexOf("""") > -1 Or strInput.IndexOf("'") > -1 Or strInput.IndexOf("[") > -1 Or strInput.IndexOf("]") > -1 Or strInput.IndexOf("/*") > -1 Or strInput.IndexOf("*/") > -1 Then
            If blnDisplayMessage Then MessageBox.Show("You cannot enter single quotes, double quotes, brackets, the characters '*/' in the " & strFieldName & " field!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -1
        End If
        Return 1
    End Function

    ''' <summary>
    ''' The bind source is the parent table and selection from the Institutions must be synchronized to insure that all pertinent 
    ''' Institution info is displayed
    ''' </summary>
    ''' <param name="drv"></param>
    ''' <remarks></remarks>
    Private Sub DisplayInstitutionDetail(ByVal drv As DataRowView)
        ' Resetting first with True clears every value and shows the labels, so any field not set
        ' below stays blank.
        ResetInstitutionDetail(True)
        lblRIDValue.Text = Convert.ToString(drv("respid"))
        lblAgencyValue.Text = RetrieveFormattedAgencyCode(Convert.ToString(drv("agycd")))
        lblRSSDIDValue.Text = Convert.ToString(drv("respondent_rssdid"))
        lblInstTypeValue.Text = RetrieveFormattedInstType(Convert.ToInt32(drv("panel_other_lender")), Convert.ToString(drv("agycd")), Convert.ToInt32(drv("depostype")))
        Dim panel_validity_edit_ind As String = Convert.ToString(drv("validity_error"))
        ' Y and N are matched case-insensitively; any other value, including empty, shows nothing.
        If panel_validity_edit_ind.ToUpper = "Y" Then
            lblValidityEditValue.Text = "Yes"
        ElseIf panel_validity_edit_ind.ToUpper = "N" Then
            lblValidityEditValue.Text = "No"
        Else
            lblValidityEditValue.Text = ""
        End If
        lblPanelNameValue.Text = Convert.ToString(drv("panel_name"))
        lblPanelCityStateValue.Text = Convert.ToString(drv("panel_city")) & ", " & Convert.ToString(drv("panel_state"))
        lblPanelRegionValue.Text = Convert.ToString(drv("panel_region"))
        lblPanelAssetsValue.Text = Convert.ToString(drv("panel_assets"))
        lblTransmittalNameValue.Text = Convert.ToString(drv("ts_name"))
        lblTransmittalAddressValue.Text = Convert.ToString(drv("ts_address"))
        ' The city, state and zip are joined, so Dover, DE and 19901 show as "Dover, DE - 19901".
        lblTransmittalCityStateZipValue.Text = Convert.ToString(drv("ts_city")) & ", " & Convert.ToString(drv("ts_state")) & " - " & Convert.ToString(drv("ts_zip"))
        lblTransmittalTaxIDValue.Text = Convert.ToString(drv("ts_tax_id"))

    End Sub

    Private Sub ResetInstitutionDetail(ByVal blnSwitch As Boolean)
        ' blnSwitch only decides visibility; every value label is always emptied. The RSSD and
        ' assets labels are toggled only under HMDA, so under PMIC they stay hidden as Load set
        ' them.
        gboxPanelInformation.Visible = blnSwitch
        gboxTransmittalInfomation.Visible = blnSwitch
        lblLARCount.Text = ""
        lblRIDValue.Text = ""
        lblAgencyValue.Text = ""
        lblRSSDIDValue.Text = ""
        lblInstTypeValue.Text = ""
        lblValidityEditValue.Text = ""
        lblRID.Visible = blnSwitch
        If HMDARawData.strAppName = "HMDA" Then
            lblRSSDID.Visible = blnSwitch
        End If
        lblAgency.Visible = blnSwitch
        lblInstType.Visible = blnSwitch
        lblValidityEdit.Visible = blnSwitch
        lblPanelNameValue.Text = ""
        lblPanelCityStateValue.Text = ""
        lblPanelRegionValue.Text = ""
        lblPanelAssetsValue.Text = ""
        lblPanelName.Visible = blnSwitch
        lblPanelCityState.Visible = blnSwitch
        lblPanelRegion.Visible = blnSwitch
        If HMDARawData.strAppName = "HMDA" Then
            lblPanelAssets.Visible = blnSwitch
        End If
        lblTransmittalNameValue.Text = ""
        lblTransmittalAddressValue.Text = ""
        lblTransmittalCityStateZipValue.Text = ""
        lblTransmittalTaxIDValue.Text = ""
        lblTransmittalName.Visible = blnSwitch
        lblTransmittalAddress.Visible = blnSwitch
        lblTransmittalTaxID.Visible = blnSwitch
    End Sub
#End Region

    ''' <summary>Prints the institution detail report for the given respondent ID and agency code.
    ''' </summary>
    Private Sub PrintActiveReport(ByVal strRID As String, ByVal strAgencyCode As String)
        Dim dv As DataView

        Try
            ' Filters the full result table to the exact respondent and agency, so the report
            ' covers only that institution.
            dv = New DataView(DsPanelTS1.hmda_panel_ts)
            dv.RowFilter = "respid = '" + strRID + "' and agycd = '" + strAgencyCode + "'"

            rpt.DataSource = dv
            ' The report must be run before its Document exists to name and print.
            rpt.Run()

            'name the document
            rpt.Document.Name = "Institution Detail"
            rpt.Document.Printer.Reinitialize() 'Forces reading of default printer, if user has changed it
            rpt.Document.Printer.PrinterName = HMDARawData.DefaultPrinterName 'Set to value read from Application Settings
            rpt.Document.Print(True, True)
        Catch ex As Exception
            ' Rethrown so btnPrintInstDetail_Click shows and logs the error.
            Throw ex
        End Try
    End Sub

    Public Function RetrieveFormattedAgencyCode(ByVal strAgencyCode As String) As String
        Dim strReturn As String = ""
        ' Agency codes that are not listed return "", and code 8 returns the bare digit.
        Select Case strAgencyCode
            Case "1" : strReturn = "1 - OCC"
            Case "2" : strReturn = "2 - FRS"
            Case "3" : strReturn = "3 - FDIC"
            Case "5" : strReturn = "5 - NCUA"
            Case "7" : strReturn = "7 - HUD"
            Case "8" : strReturn = "8"
            Case "9" : strReturn = "9 - CFPB"
        End Select
        Return strReturn
    End Function

    Public Function RetrieveFormattedInstType(ByVal intPanelOtherLender As Integer, ByVal strAgencyCode As String, ByVal intDeposType As Integer) As String
        Dim strReturn As String = ""
        ' The other-lender code chooses the text, and codes 0, 1 and 2 also depend on a second
        ' field: the deposit type for 0 and the agency for 1 and 2. An inner value that is not
        ' listed gives "", for example 1 with agency "7"; an unlisted outer code returns its own
        ' number, for example 4 gives "4".
        Select Case intPanelOtherLender
            Case 0
                Select Case intDeposType
                    Case 1 : strReturn = "Commercial Bank"
                    Case 2 : strReturn = "Thrift Company"
                    Case 3 : strReturn = "Credit Union"
                End Select
            Case 1
                Select Case strAgencyCode
                    Case "1", "2", "3", "5", "9" : strReturn = "Mortgage Company owned by Depository Institution"
                End Select
            Case 2
                Select Case strAgencyCode
                    Case "2", "9" : strReturn = "Mortgage Company owned by a Bank Holding Company or Thrift Holding Company"
                End Select
            Case 3
                strReturn = "Independent and Regulated by HUD"
            Case 5
                strReturn = "Affiliated with Depository and Nondepository Institutions, Regulated by HUD"
            Case Else
                strReturn = intPanelOtherLender.ToString
        End Select

        Return strReturn
    End Function
End Class
