''' <summary>
''' Holds the search-criteria panel, where the user picks an institution by RID or by name and
''' narrows the search by state, MSA and county. Each list is filled from a per-column database
''' query built from the other current criteria, and a list is re-queried only when the user enters
''' or clears it after a different column was last bound, as tracked by _strLastColumn.
''' CriteriaPreviousValue records each list's last accepted index, so a refused change can be rolled
''' back and a repeated selection can be ignored. The two suppression flags stop the change and
''' focus handlers from reacting to changes this control makes itself.
''' </summary>
Public Class ucSearch

#Region "Module level variables"
    ''' <summary>
    ''' When True, cbxMainCriteria_SelectedIndexChanged returns at once; it is set around every
    ''' programmatic index or data-source change and cleared right after.
    ''' </summary>
    Private _blnSuppressSelectedIndexChanged As Boolean = False
    ''' <summary>
    ''' Last accepted SelectedIndex per combo box; it is compared against to skip unchanged
    ''' selections and used to restore a selection the search form refuses.
    ''' </summary>
    Private CriteriaPreviousValue As New classMainCriteriaPreviousValue
    ''' <summary>
    ''' When True, cbx_GotFocus does nothing, so a rebind or selection change under way cannot start
    ''' another rebind.
    ''' </summary>
    Private _blnSuppressGotFocus As Boolean = False
    ''' <summary>
    ''' Column whose list was bound most recently ("RID", "State", "MSA" or "County"). A list that
    ''' differs from it is treated as stale and is re-queried when it is entered or cleared.
    ''' </summary>
    Public _strLastColumn As String = ""
#End Region

#Region "Properties"
    Public Property blnSuppressSelectedIndexChanged() As Boolean
        Get
            Return _blnSuppressSelectedIndexChanged
        End Get
        Set(ByVal value As Boolean)
            _blnSuppressSelectedIndexChanged = value
        End Set
    End Property

    Public Property strLastColumn() As String
        Get
            Return _strLastColumn
        End Get
        Set(ByVal value As String)
            _strLastColumn = value
        End Set
    End Property

    Public Property blnSuppressGotFocus() As Boolean
        Get
            Return _blnSuppressGotFocus
        End Get
        Set(ByVal value As Boolean)
            _blnSuppressGotFocus = value
        End Set
    End Property

#End Region

    Private Sub ucSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#Region "Module level procedures"
    ''' <summary>
    ''' Fills the RID and name lists from the cached data set, keeping only institutions with
    ''' records, and marks the institution lists as the last bound column.
    ''' </summary>
    Public Sub InitializeRIDComboBox()
        Try
            BindRIDandInstNameComboboxes(HMDARawData.dsCache, "record_count > 0")
            _strLastColumn = "RID"
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Both lists view the same institution_list table with the same filter but different sort
    ''' orders, by name or by RID. They share the rid_agency value column, so a value chosen in one
    ''' list can be selected in the other.
    ''' </summary>
    Private Sub BindRIDandInstNameComboboxes(ByVal ds As DataSet, ByVal strRowFilter As String)
        Dim cmvInstName As DataView
        Dim cmvRID As DataView

        cmvInstName = New DataView(ds.Tables("institution_list"), strRowFilter, "ts_name, respid, agycd", DataViewRowState.CurrentRows)
        cmvRID = New DataView(ds.Tables("institution_list"), strRowFilter, "respid, agycd, ts_name", DataViewRowState.CurrentRows)

        ' Assigning DataSource changes the selected index, so the change handler is muted until
        ' both lists are bound.
        _blnSuppressSelectedIndexChanged = True

        ' ValueMember and DisplayMember are set before DataSource so the first binding already
        ' uses the right columns.
        cbxInstName.ValueMember = "rid_agency"
        cbxInstName.DisplayMember = "ts_name"
        cbxInstName.DataSource = cmvInstName
        cbxRID.ValueMember = "rid_agency"
        cbxRID.DisplayMember = "respid"
        cbxRID.DataSource = cmvRID
        _blnSuppressSelectedIndexChanged = False
    End Sub

    ''' <summary>
    ''' Binds the state list from the state_list table, with no filter, while change events are
    ''' muted.
    ''' </summary>
    Private Sub BindStateCombobox(ByVal ds As DataSet)
        Dim cmvState As DataView

        blnSuppressSelectedIndexChanged = True
        cbxState.ValueMember = "state_code"
        cbxState.DisplayMember = "formatted_state_name"
        cmvState = New DataView(ds.Tables("state_list"))
        cbxState.DataSource = cmvState
        blnSuppressSelectedIndexChanged = False
    End Sub

    ''' <summary>
    ''' Binds the MSA list from msa_list in the same way as the state list.
    ''' </summary>
    Private Sub BindMSACombobox(ByVal ds As DataSet)
        Dim cmvMSA As DataView

        blnSuppressSelectedIndexChanged = True
        cbxMSA.ValueMember = "msa_code"
        cbxMSA.DisplayMember = "formatted_msa_name"
        cmvMSA = New DataView(ds.Tables("msa_list"))
        cbxMSA.DataSource = cmvMSA
        blnSuppressSelectedIndexChanged = False
    End Sub

    ''' <summary>
    ''' Binds the county list from county_list in the same way as the state list.
    ''' </summary>
    Private Sub BindCountyCombobox(ByVal ds As DataSet)
        Dim cmvCounty As DataView

        blnSuppressSelectedIndexChanged = True
        cbxCounty.ValueMember = "county_code"
        cbxCounty.DisplayMember = "formatted_county_name"
        cmvCounty = New DataView(ds.Tables("county_list"))
        cbxCounty.DataSource = cmvCounty
        blnSuppressSelectedIndexChanged = False
    End Sub

    ''' <summary>
    ''' Re-queries one list using the criteria now selected in the other lists, then rebinds only
    ''' that list. strColumnName is matched without regard to case; a name outside the five columns
    ''' still runs the query but binds nothing.
    ''' </summary>
    Private Sub RebindComboBox(ByVal strColumnName As String)
        Dim ds As DataSet
        Dim sps As classLARSearchParameters
        Dim strRowFilter As String = ""

        Try
            ' Blocks cbx_GotFocus until the Finally block, so binding cannot start a nested
            ' rebind.
            Me._blnSuppressGotFocus = True
            classReferenceManager._frmFrame.StatusBar1.Text = "Please Wait..."

            sps = CreateLARSearchParameters()
            ds = classDBManager.RetrieveCombobox(sps, strColumnName)

            Select Case strColumnName.ToLower
                Case "rid", "instname"
                    ' With no state, MSA or county criterion set, only institutions with records
                    ' are shown. Once any area criterion is set, the filter is empty and every
                    ' returned row is listed.
                    If sps.blnState = False And sps.blnMSA = False And sps.blnCounty = False Then
                        strRowFilter = "record_count > 0"
                    Else
                        strRowFilter = ""
                    End If
                    Me.BindRIDandInstNameComboboxes(ds, strRowFilter)
                    _strLastColumn = "RID"

                Case "state"
                    Me.BindStateCombobox(ds)

                Case "msa"
                    Me.BindMSACombobox(ds)

                Case "county"
                    Me.BindCountyCombobox(ds)
            End Select

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            Me._blnSuppressGotFocus = False
            classReferenceManager._frmFrame.StatusBar1.Text = "Ready"
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selection of one institution list to the other by their shared rid_agency value,
    ''' records the index, and shows the agency code. Callers invoke it only when the list has a
    ''' selected row, because the Substring below needs a non-empty value.
    ''' </summary>
    Private Sub SetInstitutionFields(ByVal cbxTemp As System.Windows.Forms.ComboBox)
        Dim strValue As String

        strValue = Convert.ToString(cbxTemp.SelectedValue)

        _blnSuppressSelectedIndexChanged = True

        If cbxTemp.Name = "cbxInstName" Then
            cbxRID.SelectedValue = strValue
            CriteriaPreviousValue.intRIDIndex = cbxRID.SelectedIndex
        Else
            cbxInstName.SelectedValue = strValue
            CriteriaPreviousValue.intInstNameIndex = cbxInstName.SelectedIndex
        End If

        _blnSuppressSelectedIndexChanged = False

        ' The agency code is the last character of the rid_agency value. For example, a value of
        ' "00012345679" gives "9", matching how ExtractMainCriteria builds the value as RID
        ' followed by agency code.
        lblAgencyCode.Text = strValue.Substring(strValue.Length - 1, 1)
    End Sub

    ''' <summary>
    ''' Maps a column name (a button or combo box name without its prefix) to its combo box; any
    ''' other name gives Nothing.
    ''' </summary>
    Private Function GetComboBoxReference(ByVal strName As String) As ComboBox
        Select Case strName
            Case "RID"
                Return cbxRID
            Case "InstName"
                Return cbxInstName
            Case "State"
                Return cbxState
            Case "MSA"
                Return cbxMSA
            Case "County"
                Return cbxCounty
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears both institution lists, their typed text and the agency code without firing the
    ''' change handler, then forgets their remembered indexes.
    ''' </summary>
    Public Sub ResetInstitutionFields()
        _blnSuppressSelectedIndexChanged = True

        ' Each reset to -1 is written twice here, as throughout this control, so a data-bound list
        ' is left with no selection.
        cbxRID.SelectedIndex = -1
        cbxRID.SelectedIndex = -1
        cbxRID.Text = ""
        cbxInstName.SelectedIndex = -1
        cbxInstName.SelectedIndex = -1
        cbxInstName.Text = ""

        _blnSuppressSelectedIndexChanged = False

        lblAgencyCode.Text = ""
        CriteriaPreviousValue.ResetInstitutionIndexes()
    End Sub

    ''' <summary>
    ''' Clears every criterion. The county list is disabled again because it is enabled only while a
    ''' state is selected.
    ''' </summary>
    Public Sub ResetSearchCriteria()
        ResetInstitutionFields()

        _blnSuppressSelectedIndexChanged = True

        cbxState.SelectedIndex = -1
        cbxState.SelectedIndex = -1
        cbxMSA.SelectedIndex = -1
        cbxMSA.SelectedIndex = -1
        cbxCounty.SelectedIndex = -1
        cbxCounty.SelectedIndex = -1
        cbxCounty.Enabled = False

        _blnSuppressSelectedIndexChanged = False

        CriteriaPreviousValue.ResetMainCriteriaIndexes()
    End Sub

    ''' <summary>
    ''' Handles the clear buttons for county, state, MSA and RID. The RID button clears both the RID
    ''' and name lists.
    ''' </summary>
    Private Sub btnClearComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                           Handles btnClearCounty.Click, btnClearState.Click, btnClearMSA.Click, _
                                           btnClearRID.Click
        Dim cbxTemp As System.Windows.Forms.ComboBox
        Dim strTempComboBoxName As String
        Dim blnIsDirty As Boolean
        Dim blnIsNeedToClear As Boolean

        Try
            ' Drops the 8-character "btnClear" prefix, so btnClearState gives "State", which names
            ' both the column and the target combo box.
            strTempComboBoxName = DirectCast(sender, System.Windows.Forms.Button).Name.Substring(8)
            cbxTemp = Me.GetComboBoxReference(strTempComboBoxName)

            If strTempComboBoxName = "RID" Then
                ' The institution pair counts as needing a clear if either list has a selection or
                ' an agency code is still shown.
                blnIsNeedToClear = cbxRID.SelectedIndex > -1 Or cbxInstName.SelectedIndex > -1 Or _
                                   (lblAgencyCode.Text <> "")

                ' RID and name share one data set, so either of those names as the last bound
                ' column keeps the pair current.
                blnIsDirty = (_strLastColumn <> "RID") And (_strLastColumn <> "InstName")
            Else
                blnIsNeedToClear = cbxTemp.SelectedIndex > -1
                blnIsDirty = _strLastColumn <> strTempComboBoxName
            End If

            If blnIsNeedToClear Then
                ' When the search form's ResetLarRecords returns False, nothing is cleared and the
                ' buttons and count are left untouched.
                If classReferenceManager._frmLarSearch.ResetLarRecords() = False Then
                    Exit Sub
                Else
                    classReferenceManager._frmLarSearch.ResetSnapShotVariables(cbxTemp.Name)
                End If

                ' A stale list is re-queried before being cleared, so it then offers the choices
                ' that match the remaining criteria.
                If blnIsDirty Then
                    RebindComboBox(strTempComboBoxName)
                    _strLastColumn = strTempComboBoxName
                End If

                Select Case strTempComboBoxName
                    Case "RID", "InstName"
                        Me.ResetInstitutionFields()
                    ' Clearing the state also clears the county and disables it, because a county
                    ' depends on a state.
                    Case "State"
                        Me._blnSuppressSelectedIndexChanged = True

                        cbxState.SelectedIndex = -1
                        cbxState.SelectedIndex = -1
                        CriteriaPreviousValue.intStateIndex = -1

                        cbxCounty.SelectedIndex = -1
                        cbxCounty.SelectedIndex = -1
                        CriteriaPreviousValue.intCountyIndex = -1

                        _blnSuppressSelectedIndexChanged = False
                        cbxCounty.Enabled = False
                        btnClearCounty.Visible = False
                    Case "County"
                        Me._blnSuppressSelectedIndexChanged = True

                        cbxCounty.SelectedIndex = -1
                        cbxCounty.SelectedIndex = -1
                        CriteriaPreviousValue.intCountyIndex = -1

                        ' Focus goes back to the county list after its selection is cleared.
                        cbxCounty.Focus()
                        _blnSuppressSelectedIndexChanged = False
                        btnClearCounty.Visible = False
                    Case Else
                        Me._blnSuppressSelectedIndexChanged = True

                        cbxTemp.SelectedIndex = -1
                        cbxTemp.SelectedIndex = -1
                        CriteriaPreviousValue.SetIndex(cbxTemp.Name, -1)

                        _blnSuppressSelectedIndexChanged = False
                End Select
            End If

            ' Runs after every click that is not aborted, including when there was nothing to
            ' clear.
            classReferenceManager._frmLarSearch.SetButtons()
            classReferenceManager._frmLarSearch.SetRecordCount()
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the first item whose text starts with strData, matching without regard to case as
    ''' FindString does, and highlights the untyped remainder. It returns -1 when nothing matches,
    ''' after clearing both institution lists, and 1 otherwise, including for empty input, which
    ''' also clears them.
    ''' </summary>
    Private Function PerformAutoComplete(ByVal strData As String, ByVal cbxTemp As ComboBox) As Integer
        Dim intIndex As Integer

        If strData.Length > 0 Then
            intIndex = cbxTemp.FindString(strData)

            If intIndex = -1 Then
                Me.ResetInstitutionFields()
                classReferenceManager._frmLarSearch.SetRecordCount()
                Return -1
            Else
                cbxTemp.SelectedIndex = intIndex
                CriteriaPreviousValue.SetIndex(cbxTemp.Name, cbxTemp.SelectedIndex)

                ' The caret stays after the typed prefix and the rest is selected. For example,
                ' typing "FIR" against "FIRST BANK" gives SelectionStart 3 and SelectionLength 10
                ' - 3 = 7, so the next keystroke replaces the suggestion.
                cbxTemp.SelectionStart = strData.Length
                cbxTemp.SelectionLength = cbxTemp.Text.Length - cbxTemp.SelectionStart
            End If

        Else
            Me.ResetInstitutionFields()
            classReferenceManager._frmLarSearch.SetRecordCount()
        End If

        Return 1
    End Function

    ''' <summary>
    ''' When the RID or name list is left, empty text clears the institution pair.
    ''' </summary>
    Private Sub cbxInstNameAndcbxRID_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles cbxInstName.Validating, cbxRID.Validating

        Try
            Dim temp As ComboBox
            Dim intResult As Integer

            temp = DirectCast(sender, ComboBox)

            If temp.Text = "" Or temp.Text Is Nothing Then
                Me.ResetInstitutionFields()
                classReferenceManager._frmLarSearch.SetRecordCount()
                Exit Sub
            End If

            ' Autocomplete runs only when the two lists disagree on the selected value or neither
            ' has one, which means the typed text has not yet settled on a single institution.
            If Convert.ToString(cbxInstName.SelectedValue) <> Convert.ToString(cbxRID.SelectedValue) _
                Or (cbxInstName.SelectedValue Is Nothing And cbxRID.SelectedValue Is Nothing) Then
                intResult = PerformAutoComplete(temp.Text, temp)
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)

        End Try

    End Sub

    ''' <summary>
    ''' Does incremental autocomplete while typing in the RID or name list.
    ''' </summary>
    Private Sub cbxInstNameAndRID_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles cbxInstName.KeyPress, cbxRID.KeyPress

        Try
            Dim temp As ComboBox
            Dim strData As String

            ' Control characters such as Backspace are left to the combo box's default handling.
            If Char.IsControl(e.KeyChar) Then
                Exit Sub
            End If

            temp = DirectCast(sender, ComboBox)
            ' The text as it will read after this keystroke: everything before the caret plus the
            ' new character.
            strData = temp.Text.Substring(0, temp.SelectionStart) & e.KeyChar

            ' A RID entry longer than 10 characters gets no autocomplete, and the key is left to
            ' default handling.
            If temp.Name = "cbxRID" AndAlso strData.Length > 10 Then
                Exit Sub
            End If

            PerformAutoComplete(strData, temp)
            ' Marks the key as handled because PerformAutoComplete has already set the text and
            ' selection.
            e.Handled = True
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shared change handler for all five criteria lists. It checks the change with the search
    ''' form, applies the dependent rules, records the new index, and marks this column as the last
    ''' bound.
    ''' </summary>
    Private Sub cbxMainCriteria_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cbxMSA.SelectedIndexChanged, cbxCounty.SelectedIndexChanged, cbxRID.SelectedIndexChanged, _
            cbxState.SelectedIndexChanged, cbxInstName.SelectedIndexChanged

        Try
            If Me._blnSuppressSelectedIndexChanged = True Then
                Exit Sub
            End If

            ' Set before the early exits; the Finally block clears it on every path.
            Me._blnSuppressGotFocus = True

            Dim objSender As ComboBox

            objSender = DirectCast(sender, ComboBox)
            ' Re-selecting the remembered index is not a change, so nothing is reset.
            If objSender.SelectedIndex = CriteriaPreviousValue.GetIndex(objSender.Name) Then
                Exit Sub
            End If

            ' If the search form refuses to reset its records, the list is put back to its
            ' remembered index with events muted and nothing else changes.
            If classReferenceManager._frmLarSearch.ResetLarRecords() = False Then
                Me._blnSuppressSelectedIndexChanged = True
                objSender.SelectedIndex = CriteriaPreviousValue.GetIndex(objSender.Name)
                Me._blnSuppressSelectedIndexChanged = False
                Exit Sub
            End If

            Select Case objSender.Name
                Case "cbxInstName", "cbxRID"
                    If objSender.SelectedIndex > -1 Then
                        Me.SetInstitutionFields(objSender)
                    Else
                        Me.ResetInstitutionFields()
                    End If
                ' Any state change clears the county, and the county list is enabled only while a
                ' state is selected.
                Case "cbxState"
                    _blnSuppressSelectedIndexChanged = True
                    cbxCounty.SelectedIndex = -1
                    cbxCounty.SelectedIndex = -1
                    _blnSuppressSelectedIndexChanged = False
                    CriteriaPreviousValue.intCountyIndex = -1

                    If cbxState.SelectedIndex > -1 Then
                        cbxCounty.Enabled = True
                    Else
                        cbxCounty.Enabled = False
                    End If

                Case "cbxCounty"
                    If cbxCounty.SelectedIndex > -1 Then
                        btnClearCounty.Visible = True
                    Else
                        btnClearCounty.Visible = False
                    End If

            End Select

            CriteriaPreviousValue.SetIndex(objSender.Name, objSender.SelectedIndex)
            classReferenceManager._frmLarSearch.ResetSnapShotVariables(objSender.Name)
            classReferenceManager._frmLarSearch.SetRecordCount()
            classReferenceManager._frmLarSearch.SetButtons()

            ' Drops the "cbx" prefix, so cbxState gives "State". This is the same naming the clear
            ' buttons and GotFocus use.
            _strLastColumn = objSender.Name.Substring(3)
            classReferenceManager._frmLarSearch.ClearLARRecords()
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            Me._blnSuppressGotFocus = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds search parameters from the current selections. Convert.ToInt32 turns a missing
    ''' SelectedValue into 0, so 0 means no state, MSA or county criterion, as in
    ''' ExtractMainCriteria.
    ''' </summary>
    Public Function CreateLARSearchParameters() As classLARSearchParameters
        Dim sps As New classLARSearchParameters

        sps.strRID = cbxRID.Text
        sps.strAgencyCode = lblAgencyCode.Text
        sps.strInstName = cbxInstName.Text
        sps.intState = Convert.ToInt32(cbxState.SelectedValue)
        sps.intMSA = Convert.ToInt32(cbxMSA.SelectedValue)
        sps.intCounty = Convert.ToInt32(cbxCounty.SelectedValue)

        Return sps
    End Function

    ''' <summary>
    ''' When a list gets focus after another column was bound, it is re-queried so its choices
    ''' reflect the other criteria, and its previous selection is kept where the new list still has
    ''' it.
    ''' </summary>
    Private Sub cbx_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cbxMSA.GotFocus, cbxCounty.GotFocus, cbxRID.GotFocus, _
        cbxState.GotFocus, cbxInstName.GotFocus

        Try
            If Me._blnSuppressGotFocus = True Then Exit Sub

            Dim cbxTemp As ComboBox
            Dim objSelectedValue As Object
            Dim blnIsDirty As Boolean
            Dim strName As String

            cbxTemp = DirectCast(sender, ComboBox)
            strName = cbxTemp.Name.Substring(3)

            If strName = "RID" Or strName = "InstName" Then
                blnIsDirty = (_strLastColumn <> "RID") And (_strLastColumn <> "InstName")
            Else
                blnIsDirty = _strLastColumn <> strName
            End If

            If blnIsDirty Then
                ' The value is saved before rebinding because a new DataSource changes the
                ' selection.
                objSelectedValue = cbxTemp.SelectedValue

                RebindComboBox(strName)

                If objSelectedValue IsNot Nothing Then
                    _blnSuppressSelectedIndexChanged = True
                    ' Restoring by value can leave SelectedIndex at -1 when the rebound list no
                    ' longer has that value. The institution branch below then clears the pair.
                    cbxTemp.SelectedValue = objSelectedValue

                    CriteriaPreviousValue.SetIndex(cbxTemp.Name, cbxTemp.SelectedIndex)
                    _blnSuppressSelectedIndexChanged = False

                    If strName = "RID" Or strName = "InstName" Then
                        If cbxTemp.SelectedIndex > -1 Then
                            Me.SetInstitutionFields(cbxTemp)
                        Else
                            ResetInstitutionFields()
                        End If
                    End If
                Else
                    If strName = "RID" Or strName = "InstName" Then
                        ResetInstitutionFields()
                    Else
                        _blnSuppressSelectedIndexChanged = True
                        cbxTemp.SelectedIndex = -1
                        cbxTemp.SelectedIndex = -1
                        CriteriaPreviousValue.SetIndex(cbxTemp.Name, -1)
                        _blnSuppressSelectedIndexChanged = False
                    End If
                End If
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Restores all criteria from a tab-separated string of six fields in this order: RID, agency
    ''' code, institution name, state, MSA and county. Empty fields mean no criterion; numeric
    ''' fields must parse as integers. A string with fewer than six fields, or a bad number, raises
    ''' an exception that passes to the caller.
    ''' </summary>
    Public Sub ExtractMainCriteria(ByVal strMainCriteria As String)
        Dim strArr() As String
        Dim sps As classLARSearchParameters
        Dim ds As DataSet
        Dim strRowFilter As String
        Dim ex As Exception
        Dim charArr(0) As Char

        charArr(0) = CChar(vbTab)

        strArr = strMainCriteria.Split(charArr)
        sps = New classLARSearchParameters

        Try
            If strArr(0) = "" Or strArr(0) Is Nothing Then
                sps.strRID = ""
            Else
                sps.strRID = strArr(0)
            End If

            If strArr(1) = "" Or strArr(1) Is Nothing Then
                sps.strAgencyCode = ""
            Else
                sps.strAgencyCode = strArr(1)
            End If

            If strArr(2) = "" Or strArr(2) Is Nothing Then
                sps.strInstName = ""
            Else
                sps.strInstName = strArr(2)
            End If

            If strArr(3) = "" Or strArr(3) Is Nothing Then
                sps.intState = 0
            Else
                sps.intState = Convert.ToInt32(strArr(3))
            End If

            If strArr(4) = "" Or strArr(4) Is Nothing Then
                sps.intMSA = 0
            Else
                sps.intMSA = Convert.ToInt32(strArr(4))
            End If

            If strArr(5) = "" Or strArr(5) Is Nothing Then
                sps.intCounty = 0
            Else
                sps.intCounty = Convert.ToInt32(strArr(5))
            End If

            ' The institution lists are loaded only when both the RID and the agency code are
            ' present, because together they form the rid_agency value to select.
            If sps.strRID <> "" And sps.strAgencyCode <> "" Then
                ds = classDBManager.RetrieveCombobox(sps, "rid")
                strRowFilter = ""

                If sps.blnState = False And sps.blnMSA = False And sps.blnCounty = False Then
                    strRowFilter = "record_count > 0"
                Else
                    strRowFilter = ""
                End If

                Me.BindRIDandInstNameComboboxes(ds, strRowFilter)

                ' Selects the same institution in both lists. For example, RID "0001234567" with
                ' agency "9" selects value "00012345679".
                cbxRID.SelectedValue = sps.strRID & sps.strAgencyCode
                cbxInstName.SelectedValue = sps.strRID & sps.strAgencyCode
                lblAgencyCode.Text = sps.strAgencyCode
                CriteriaPreviousValue.intRIDIndex = cbxRID.SelectedIndex
                CriteriaPreviousValue.intInstNameIndex = cbxInstName.SelectedIndex

            End If

            ' Each area list is queried and bound only for a positive code, and its resulting
            ' index is recorded so later change events compare against it.
            If sps.intState > 0 Then
                ds = classDBManager.RetrieveCombobox(sps, "state")
                Me.BindStateCombobox(ds)
                cbxState.SelectedValue = sps.intState
                CriteriaPreviousValue.intStateIndex = cbxState.SelectedIndex
                ' A restored state makes the county list usable, as a manual state choice does.
                cbxCounty.Enabled = True
            End If

            If sps.intMSA > 0 Then
                ds = classDBManager.RetrieveCombobox(sps, "msa")
                Me.BindMSACombobox(ds)
                cbxMSA.SelectedValue = sps.intMSA
                CriteriaPreviousValue.intMSAIndex = cbxMSA.SelectedIndex
            End If

            If sps.intCounty > 0 Then
                ds = classDBManager.RetrieveCombobox(sps, "county")
                Me.BindCountyCombobox(ds)
                cbxCounty.SelectedValue = sps.intCounty
                CriteriaPreviousValue.intCountyIndex = cbxCounty.SelectedIndex
            End If

            classReferenceManager._frmLarSearch.SetRecordCount()

        Catch ex
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Puts every list back to its remembered index with the change handler muted, assigning only
    ''' where the current index differs.
    ''' </summary>
    Public Sub MainCriteriaComboboxBugFix()
        _blnSuppressSelectedIndexChanged = True

        If cbxRID.SelectedIndex <> CriteriaPreviousValue.intRIDIndex Then
            cbxRID.SelectedIndex = CriteriaPreviousValue.intRIDIndex
        End If

        If cbxInstName.SelectedIndex <> CriteriaPreviousValue.intInstNameIndex Then
            cbxInstName.SelectedIndex = CriteriaPreviousValue.intInstNameIndex
        End If

        If cbxState.SelectedIndex <> CriteriaPreviousValue.intStateIndex Then
            cbxState.SelectedIndex = CriteriaPreviousValue.intStateIndex
        End If

        If cbxMSA.SelectedIndex <> CriteriaPreviousValue.intMSAIndex Then
            cbxMSA.SelectedIndex = CriteriaPreviousValue.intMSAIndex
        End If

        If cbxCounty.SelectedIndex <> CriteriaPreviousValue.intCountyIndex Then
            cbxCounty.SelectedIndex = CriteriaPreviousValue.intCountyIndex
        End If

        _blnSuppressSelectedIndexChanged = False
    End Sub

#End Region

End Class
