' Handles editing of the advanced LAR search criteria: checking typed values, clearing combo and
' text criteria, building a tract list, and moving criteria to and from a parameters object or a
' tab-separated string. Before any accepted change, the search form's ResetLarRecords is asked
' whether loaded records may be discarded. If it returns False, the control puts back the value
' held in AdvancedCriteriaPreviousValue. AdvancedCriteriaPreviousValue is the shared per-control
' memory of the last accepted value, and every accepted edit, clear and restore updates it.
' _blnSuppressSelectedIndexChanged is raised around each programmatic change so those changes are
' not treated as user edits.
Imports System.ComponentModel


Partial Public Class ucAdvancedSearch
    Inherits System.Windows.Forms.UserControl

#Region "Events - Advanced Search"

    ''' <summary>
    ''' Runs when one of the five criteria text boxes is validated, and is also called directly by
    ''' btnBuildTractList_Click. An unchanged value exits at once. A changed value goes through the
    ''' ResetLarRecords prompt: a refusal cancels validation and restores the old text, and an
    ''' acceptance stores the new value and clears the loaded records.
    ''' </summary>
    Private Sub txtAdvancedCriteriaTextBox_Validating(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles txtApplicantIncome.Validating, txtLoanAmount.Validating, txtTract.Validating, txtTractList.Validating, txtRateSpread.Validating

        Try
            ' Set while the restore below writes text into the box, so that programmatic change
            ' returns here immediately instead of prompting a second time.
            If _blnSuppressSelectedIndexChanged = True Then Exit Sub

            Dim txtTempLoan As TextBox = CType(sender, TextBox)

            'if no change do not prompt to cancel snapshot list
            If txtTempLoan.Text <> "" Then
                ' The comparison uses the same type as the stored value: whole numbers for amount
                ' and income, Single for tract and rate spread, and raw text for the tract list.
                ' For example, typing "250" when 250 is stored exits without a prompt. Text that
                ' does not convert throws, and the Catch logs it. Empty text skips this block, so
                ' clearing a box always reaches the prompt.
                Select Case txtTempLoan.Name
                    Case "txtLoanAmount", "txtApplicantIncome"
                        If Convert.ToInt32(txtTempLoan.Text) = AdvancedCriteriaPreviousValue.GetIntegerValue(txtTempLoan.Name) Then Exit Sub
                    Case "txtTract", "txtRateSpread"
                        If Convert.ToSingle(txtTempLoan.Text) = AdvancedCriteriaPreviousValue.GetSingleValue(txtTempLoan.Name) Then Exit Sub
                    Case "txtTractList"
                        If txtTempLoan.Text = AdvancedCriteriaPreviousValue.GetStringValue(txtTempLoan.Name) Then Exit Sub
                End Select
            End If

            ' False means the user chose to keep the current records. Setting e.Cancel holds focus
            ' in the box, and the text reverts to the last accepted value.
            If classReferenceManager._frmLarSearch.ResetLarRecords = False Then
                e.Cancel = True
                _blnSuppressSelectedIndexChanged = True

                Select Case txtTempLoan.Name
                    Case "txtLoanAmount", "txtApplicantIncome"
                        txtTempLoan.Text = AdvancedCriteriaPreviousValue.GetIntegerValue(txtTempLoan.Name).ToString
                    Case "txtTract", "txtRateSpread"
                        txtTempLoan.Text = AdvancedCriteriaPreviousValue.GetSingleValue(txtTempLoan.Name).ToString
                    Case "txtTractList"
                        txtTempLoan.Text = AdvancedCriteriaPreviousValue.GetStringValue(txtTempLoan.Name).ToString
                End Select
                _blnSuppressSelectedIndexChanged = False
            Else
                ' Snapshot columns are reset only when both the snapshot and the advanced-snapshot
                ' flags are on.
                If classReferenceManager._frmLarSearch.blnSnapShot = True And classReferenceManager._frmLarSearch.blnSnapShotAdvanced = True Then
                    'Removes SnapShot list column "selected advanced criteria" 
                    classReferenceManager._frmLarSearch.ResetSnapShotVariables(txtTempLoan.Name)
                End If

                ' Saving the accepted text makes the next validation of this same value exit early
                ' at the comparison above.
                Select Case txtTempLoan.Name
                    Case "txtLoanAmount", "txtApplicantIncome"
                        AdvancedCriteriaPreviousValue.SetIntegerValue(txtTempLoan.Name, txtTempLoan.Text)
                    Case "txtTract", "txtRateSpread"
                        AdvancedCriteriaPreviousValue.SetSingleValue(txtTempLoan.Name, txtTempLoan.Text)
                    Case "txtTractList"
                        AdvancedCriteriaPreviousValue.SetStringValue(txtTempLoan.Name, txtTempLoan.Text)
                End Select

                ' The advanced-filtered records are being discarded, so the label goes back to the
                ' count from the main criteria alone.
                classReferenceManager._frmLarSearch.lblTotalCount.Text = "Maximum Record Count: " & classReferenceManager._frmLarSearch.intMainCriteriaRecordCount


                ' Clearing happens last, after the new value and the snapshot state have been
                ' recorded.
                classReferenceManager._frmLarSearch.ClearLARRecords()
            End If

        Catch Ex As Exception
            _classErrorService.DisplayAndLogErrorMessage("WARNING", Ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shared handler for every combo "clear" button. Dropping the eight characters of "btnClear"
    ''' from the button name gives the combo suffix, for example btnClearLoanType gives "LoanType",
    ''' which GetComboBoxReference resolves.
    ''' </summary>
    Private Sub btnClearAdvancedComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearActionType.Click, btnClearApplicantEthnicity.Click, btnClearApplicantRace1.Click, btnClearApplicantRace2.Click, btnClearApplicantRace3.Click, btnClearApplicantRace4.Click, btnClearApplicantRace5.Click, btnClearApplicantSex.Click, btnClearCoapplicantEthnicity.Click, btnClearCoapplicantRace2.Click, btnClearCoapplicantRace3.Click, btnClearCoapplicantRace4.Click, btnClearCoapplicantRace5.Click, btnClearCoapplicantRace1.Click, btnClearCoapplicantSex.Click, btnClearLoanPurpose.Click, btnClearLoanType.Click, btnClearOccupancy.Click, btnClearPreapprovals.Click, btnClearPropertyType.Click, btnClearEditStatus.Click, btnClearHOEPA.Click, btnClearPurchaserType.Click, btnClearDenialReason.Click, btnClearLien.Click, btnClearApplicationDatePre2004.Click
        Try
            Dim btnTemp As Button = CType(sender, Button)
            Dim cbxTemp As ComboBox = GetComboBoxReference(btnTemp.Name.Substring(8))
            ' Only a combo with a selection leads to the reset prompt. If the user refuses, the
            ' handler exits with the selection untouched and the operator is not reset either.
            If cbxTemp.SelectedIndex > -1 Then
                If classReferenceManager._frmLarSearch.ResetLarRecords = False Then Exit Sub

                If classReferenceManager._frmLarSearch.blnSnapShot = True And classReferenceManager._frmLarSearch.blnSnapShotAdvanced = True Then
                    classReferenceManager._frmLarSearch.ResetSnapShotVariables(cbxTemp.Name)
                End If
                ' The deselect runs under suppression, and index -1 is stored as the previous
                ' value so that AdvancedCriteriaComboboxBugFix later restores this combo to blank
                ' rather than to its old choice.
                _blnSuppressSelectedIndexChanged = True
                cbxTemp.SelectedIndex = -1
                cbxTemp.SelectedIndex = -1

                AdvancedCriteriaPreviousValue.SetIndex(cbxTemp.Name, -1)
                _blnSuppressSelectedIndexChanged = False
            End If

            ' Race combos are skipped here, matching ExtractAdvancedCriteria, which sets no
            ' operator for any race box.
            If cbxTemp.Name.ToLower.IndexOf("race") < 0 Then
                SetComboBoxOperatorDefault(cbxTemp.Name)
            End If

        Catch ex As Exception
            _classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clears one numeric or tract criterion. First it decides whether that criterion is really in
    ''' effect, and the reset prompt appears only if it is. For example, a loan amount of "0" or ""
    ''' counts as undefined: there is no prompt, and only the operator is reset.
    ''' </summary>
    Private Sub btnClearTextBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearApplicantIncome.Click, btnClearRateSpread.Click, btnClearLoanAmount.Click, btnClearTract.Click

        ' Starts as False, so any name not matched below leaves the criterion undefined.
        Dim blnCriteriaDefined As Boolean
        Try
            Dim btnTemp As Button = CType(sender, Button)
            Dim txtTemp As TextBox = GetTextboxReference(btnTemp.Name.Substring(8))

            Select Case txtTemp.Name
                Case "txtLoanAmount"
                    If txtTemp.Text <> "" Then
                        blnCriteriaDefined = Convert.ToInt32(txtTemp.Text) > 0
                    Else
                        blnCriteriaDefined = False
                    End If
                Case "txtApplicantIncome"
                    ' The "= NA" operator is a complete criterion without any number, so it counts
                    ' as defined even when the box is empty.
                    If cbxApplicantIncomeOperator.Text = "= NA" Then
                        blnCriteriaDefined = True
                    Else
                        If txtTemp.Text <> "" Then
                            blnCriteriaDefined = Convert.ToInt32(txtTemp.Text) > 0
                        Else
                            blnCriteriaDefined = False
                        End If
                    End If
                Case "txtTract"
                    If cbxTractOperator.Text = "= NA" Then
                        blnCriteriaDefined = True
                    Else
                        ' In "List..." mode the tract criterion is held in txtTractList, not in
                        ' txtTract, so only the list text decides.
                        If cbxTractOperator.Text = "List..." Then

                            If Me.txtTractList.Text <> "" Then
                                blnCriteriaDefined = True
                            Else
                                blnCriteriaDefined = False
                            End If

                        Else
                            If txtTemp.Text <> "" Then
                                blnCriteriaDefined = Convert.ToSingle(txtTemp.Text) > 0
                            Else
                                blnCriteriaDefined = False
                            End If
                        End If
                    End If
                Case "txtRateSpread"
                    If cbxRateSpreadOperator.Text = "= NA" Then
                        blnCriteriaDefined = True
                    Else
                        If txtTemp.Text <> "" Then
                            blnCriteriaDefined = Convert.ToSingle(txtTemp.Text) > 0
                        Else
                            blnCriteriaDefined = False
                        End If
                    End If
            End Select

            'if criteria is defined then reset larrecords and reset sql criteria for formal search
            If blnCriteriaDefined = True Then

                ' A refusal exits before anything is cleared, including the operator default and
                ' the tract list window.
                If classReferenceManager._frmLarSearch.ResetLarRecords = False Then Exit Sub

                If classReferenceManager._frmLarSearch.blnSnapShot = True And classReferenceManager._frmLarSearch.blnSnapShotAdvanced = True Then
                    ' In list mode the snapshot column is keyed by txtTractList, the same name the
                    ' validating handler uses for list changes.
                    If txtTemp.Name = "txtTract" And cbxTractOperator.Text = "List..." Then
                        classReferenceManager._frmLarSearch.ResetSnapShotVariables("txtTractList")
                    Else
                        classReferenceManager._frmLarSearch.ResetSnapShotVariables(txtTemp.Name)
                    End If
                End If

                ' This assignment runs before the stored values are blanked, so both the box and
                ' its remembered value end up empty.
                txtTemp.Text = ""

                Select Case txtTemp.Name
                    Case "txtLoanAmount", "txtApplicantIncome"
                        AdvancedCriteriaPreviousValue.SetIntegerValue(txtTemp.Name, "")
                    Case "txtTract"
                        AdvancedCriteriaPreviousValue.SetSingleValue(txtTemp.Name, "")
                        ' Clearing the tract also empties the list and its stored value, so
                        ' neither the single-value mode nor the list mode keeps an old tract.
                        Me.txtTractList.Text = ""
                        AdvancedCriteriaPreviousValue.SetStringValue("txtTractList", "")
                    Case "txtRateSpread"
                        AdvancedCriteriaPreviousValue.SetSingleValue(txtTemp.Name, "")
                End Select

            End If

            'reselect default value for operator  combobox
            SetComboBoxOperatorDefault(txtTemp.Name)

            'hide listwindow
            If txtTemp.Name = "txtTract" Then
                ' The tract list builder is hidden only for the tract criterion, after the
                ' operator has been reset.
                Me.DisplayTractListBuilder(False)
            End If
        Catch ex As Exception
            _classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the tract list dialog as a modal, topmost window, loaded with the current list when
    ''' one exists. On OK, the new list goes through the same compare, prompt and store steps as a
    ''' typed edit. The Finally block restores the cursor and disposes the dialog even after an
    ''' error.
    ''' </summary>
    Private Sub btnBuildTractList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuildTractList.Click
        Dim frmTemp As frmTractList = Nothing
        Try

            HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)

            frmTemp = New frmTractList

            If Me.txtTractList.Text <> "" Then
                ' The existing list is passed in so the dialog starts from the current tracts
                ' instead of an empty list.
                frmTemp.SplitExistingTractList(Me.txtTractList.Text)
                frmTemp.ModifyAddTractEqualsNAButtonEnabled()
            End If
            frmTemp.ShowInTaskbar = False
            frmTemp.TopMost = True

            If frmTemp.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' A fresh CancelEventArgs is passed and is not read afterwards. On a refusal, the
                ' handler itself restores the previous list text.
                Me.txtAdvancedCriteriaTextBox_Validating(sender:=Me.txtTractList, e:=New CancelEventArgs)

                ' Pending UI messages are processed before focus returns to the control.
                Application.DoEvents()
            End If

            Me.Focus()

        Catch Ex As Exception
            _classErrorService.DisplayAndLogErrorMessage("WARNING", Ex, True)
        Finally
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
            ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
            If frmTemp IsNot Nothing Then frmTemp.Dispose()
        End Try
    End Sub

#End Region

#Region "Methods - Advanced Search"


    ''' <summary>
    ''' Builds the search parameters from the direct children of Me.Controls, keyed by control name.
    ''' Operator combos give their SelectedItem text, such as "= NA", and value combos give their
    ''' SelectedValue. Convert.ToString turns a missing selection into "". Controls inside nested
    ''' containers are not visited.
    ''' </summary>
    Public Function CreateAdvancedLARSearchParameters() As classAdvancedLARSearchParameters
        Dim objAdvancedLarSearchParams As classAdvancedLARSearchParameters
        Dim ctrControl As Control

        objAdvancedLarSearchParams = New classAdvancedLARSearchParameters

        For Each ctrControl In Me.Controls
            If ctrControl.Name.Substring(0, 3) = "cbx" Then
                Dim cbxTemp As ComboBox = CType(ctrControl, ComboBox)
                If cbxTemp.Name.IndexOf("Operator") > -1 Then
                    objAdvancedLarSearchParams.SetAdvancedCriteriaValue(ctrControl.Name, Convert.ToString(cbxTemp.SelectedItem))
                Else
                    objAdvancedLarSearchParams.SetAdvancedCriteriaValue(ctrControl.Name, Convert.ToString(cbxTemp.SelectedValue))
                End If
            ElseIf ctrControl.Name.Substring(0, 3) = "txt" Then
                ' The tract value is exclusive by mode: with "List..." only txtTractList is
                ' stored, and otherwise only txtTract is, so the two never both reach the
                ' parameters.
                If ctrControl.Name = "txtTractList" Then
                    If Convert.ToString(cbxTractOperator.SelectedItem) = "List..." Then
                        objAdvancedLarSearchParams.SetAdvancedCriteriaValue(ctrControl.Name, ctrControl.Text)
                    End If
                ElseIf ctrControl.Name = "txtTract" Then
                    If Convert.ToString(cbxTractOperator.SelectedItem) = "List..." Then
                        'don't populate advanced search value txtTract in sql criteria
                        'advanced search txtTract is sql query will be populated in the search class updatesql criteria method
                    Else
                        objAdvancedLarSearchParams.SetAdvancedCriteriaValue(ctrControl.Name, ctrControl.Text)
                    End If
                Else
                    objAdvancedLarSearchParams.SetAdvancedCriteriaValue(ctrControl.Name, ctrControl.Text)
                End If
            End If
        Next

        Return objAdvancedLarSearchParams

    End Function

    ''' <summary>
    ''' Restores criteria from a tab-separated string by fixed position. Fields 0 to 29 are values,
    ''' fields 30 to 49 are operators, and field 37 is the tract operator. Fewer than 50 fields
    ''' raises an index error, which is rethrown. Values are assigned before operators. Each text
    ''' box's previous value is stored as soon as it is filled, so later validation sees the
    ''' restored text as unchanged.
    ''' </summary>
    Public Sub ExtractAdvancedCriteria(ByVal strAdvancedCriteria As String)
        Dim arrTempAdvancedCriteria() As String = strAdvancedCriteria.Split(CChar(vbTab))
        Dim excThrown As Exception

        Try
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(0), Me.cbxLoanType)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(1), Me.cbxPropertyType)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(2), Me.cbxLoanPurpose)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(3), Me.cbxOccupancy)
            Me.AssignTextBoxValue(arrTempAdvancedCriteria(4), Me.txtLoanAmount)
            AdvancedCriteriaPreviousValue.SetIntegerValue("txtLoanAmount", txtLoanAmount.Text)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(5), Me.cbxPreapprovals)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(6), Me.cbxActionType)
            ' Field 37 is passed along so the tract value lands in the list box in "List..." mode
            ' and in the tract box otherwise.
            Me.AssignTextBoxValue(arrTempAdvancedCriteria(7), Me.txtTract, arrTempAdvancedCriteria(37))
            If arrTempAdvancedCriteria(37) = "List..." Then
                AdvancedCriteriaPreviousValue.SetStringValue("txtTractList", Me.txtTractList.Text)
            Else
                AdvancedCriteriaPreviousValue.SetSingleValue("txtTract", Me.txtTract.Text)
            End If
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(8), Me.cbxApplicantEthnicity)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(9), Me.cbxCoapplicantEthnicity)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(10), Me.cbxApplicantRace1)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(11), Me.cbxApplicantRace2)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(12), Me.cbxApplicantRace3)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(13), Me.cbxApplicantRace4)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(14), Me.cbxApplicantRace5)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(15), Me.cbxCoapplicantRace1)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(16), Me.cbxCoapplicantRace2)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(17), Me.cbxCoapplicantRace3)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(18), Me.cbxCoapplicantRace4)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(19), Me.cbxCoapplicantRace5)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(20), Me.cbxApplicantSex)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(21), Me.cbxCoapplicantSex)
            Me.AssignTextBoxValue(arrTempAdvancedCriteria(22), Me.txtApplicantIncome)
            AdvancedCriteriaPreviousValue.SetIntegerValue("txtApplicantIncome", txtApplicantIncome.Text)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(23), Me.cbxPurchaserType)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(24), Me.cbxDenialReason)
            Me.AssignTextBoxValue(arrTempAdvancedCriteria(25), Me.txtRateSpread)
            AdvancedCriteriaPreviousValue.SetSingleValue("txtRateSpread", Me.txtRateSpread.Text)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(26), Me.cbxHOEPA)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(27), Me.cbxLien)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(28), Me.cbxEditStatus)
            Me.AssignComboBoxValue(arrTempAdvancedCriteria(29), Me.cbxApplicationDatePre2004)
            ' Fields 37, 42 and 45 are the tract, income and rate-spread operators. "= NA" needs
            ' no value, so the panel is shown even when those value fields were empty.
            If arrTempAdvancedCriteria(37) = "= NA" Then MakeAdvancedCriteriaPanelVisible()
            If arrTempAdvancedCriteria(42) = "= NA" Then MakeAdvancedCriteriaPanelVisible()
            If arrTempAdvancedCriteria(45) = "= NA" Then MakeAdvancedCriteriaPanelVisible()


            Me.cbxLoanTypeOperator.SelectedItem = arrTempAdvancedCriteria(30)
            Me.cbxPropertyTypeOperator.SelectedItem = arrTempAdvancedCriteria(31)
            Me.cbxLoanPurposeOperator.SelectedItem = arrTempAdvancedCriteria(32)
            Me.cbxOccupancyOperator.SelectedItem = arrTempAdvancedCriteria(33)
            Me.cbxLoanAmountOperator.SelectedItem = arrTempAdvancedCriteria(34)
            Me.cbxPreapprovalsOperator.SelectedItem = arrTempAdvancedCriteria(35)
            Me.cbxActionTypeOperator.SelectedItem = arrTempAdvancedCriteria(36)
            ' Raised only while the tract operator is set from saved data, and lowered in Finally
            ' even when an exception occurs.
            Me._blnSuppressTractListWindow = True
            Me.cbxTractOperator.SelectedItem = arrTempAdvancedCriteria(37)

            Me.cbxApplicantEthnicityOperator.SelectedItem = arrTempAdvancedCriteria(38)
            Me.cbxCoapplicantEthnicityOperator.SelectedItem = arrTempAdvancedCriteria(39)
            Me.cbxApplicantSexOperator.SelectedItem = arrTempAdvancedCriteria(40)
            Me.cbxCoapplicantSexOperator.SelectedItem = arrTempAdvancedCriteria(41)
            Me.cbxApplicantIncomeOperator.SelectedItem = arrTempAdvancedCriteria(42)
            Me.cbxPurchaserTypeOperator.SelectedItem = arrTempAdvancedCriteria(43)
            Me.cbxDenialReasonOperator.SelectedItem = arrTempAdvancedCriteria(44)
            Me.cbxRateSpreadOperator.SelectedItem = arrTempAdvancedCriteria(45)
            Me.cbxHOEPAOperator.SelectedItem = arrTempAdvancedCriteria(46)
            Me.cbxLienOperator.SelectedItem = arrTempAdvancedCriteria(47)
            Me.cbxEditStatusOperator.SelectedItem = arrTempAdvancedCriteria(48)
            Me.cbxApplicationDatePre2004Operator.SelectedItem = arrTempAdvancedCriteria(49)

        Catch ex As Exception
            ' The exception is passed on to the caller after Finally has lowered the tract flag.
            excThrown = ex
            Throw excThrown
        Finally
            Me._blnSuppressTractListWindow = False

        End Try

    End Sub

    ''' <summary>
    ''' Empty or Nothing values leave the combo unchanged. Otherwise the panel is shown first,
    ''' because its first display resets all criteria, and then the combo is matched by
    ''' SelectedValue.
    ''' </summary>
    Private Sub AssignComboBoxValue(ByVal strValue As String, ByVal cbxTemp As ComboBox)
        If strValue <> "" And Not strValue Is Nothing Then
            MakeAdvancedCriteriaPanelVisible()
            cbxTemp.SelectedValue = strValue
        End If
    End Sub

    ''' <summary>
    ''' Copies a saved value into a numeric box, except that a tract value goes to txtTractList when
    ''' the saved operator is "List...". Empty or Nothing values are ignored.
    ''' </summary>
    Private Sub AssignTextBoxValue(ByVal strValue As String, ByVal txtTemp As Syncfusion.Windows.Forms.Tools.CurrencyTextBox, Optional ByVal txtOperator As String = "")
        If strValue <> "" And Not strValue Is Nothing Then
            MakeAdvancedCriteriaPanelVisible()
            If txtTemp.Name = "txtTract" Then
                If txtOperator = "List..." Then
                    Me.txtTractList.Text = strValue
                Else
                    txtTemp.Text = strValue
                End If
            Else
                txtTemp.Text = strValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only while the parent is hidden. The first call shows the panel, resets every criterion
    ''' and relabels the search form's button, and later calls do nothing. During
    ''' ExtractAdvancedCriteria this reset therefore runs before the first assignment. If the panel
    ''' was already visible, no reset happens, and fields not named in the string keep their current
    ''' values.
    ''' </summary>
    Private Sub MakeAdvancedCriteriaPanelVisible()
        'Show advanced criteria user control
        If Not Parent.Visible Then
            Me.Parent.Visible = True
            Me.ResetAdvancedSearchCriteria()

            'change text for advanced tool - reset advanced search criteria
            classReferenceManager._frmLarSearch.btnAdvanced.Text = "Reset &Advanced"
        End If
    End Sub


    ''' <summary>
    ''' reset combobox last selected index value so SelectedIndexChange event is not prompted when new selection is made
    ''' </summary>
    ''' <remarks>reset combobox last selected index value so SelectedIndexChange event is not prompted when new selection is made</remarks>
    Public Sub AdvancedCriteriaComboboxBugFix()

        ' Each value combo is set back to its stored index under suppression, so its last-selected
        ' state matches the stored value. Only combos whose index differs are touched.
        _blnSuppressSelectedIndexChanged = True

        If Me.cbxLoanType.SelectedIndex <> AdvancedCriteriaPreviousValue.intLoanTypeIndex Then Me.cbxLoanType.SelectedIndex = AdvancedCriteriaPreviousValue.intLoanTypeIndex
        If Me.cbxPropertyType.SelectedIndex <> AdvancedCriteriaPreviousValue.intPropertyTypeIndex Then Me.cbxPropertyType.SelectedIndex = AdvancedCriteriaPreviousValue.intPropertyTypeIndex
        If Me.cbxLoanPurpose.SelectedIndex <> AdvancedCriteriaPreviousValue.intLoanPurposeIndex Then Me.cbxLoanPurpose.SelectedIndex = AdvancedCriteriaPreviousValue.intLoanPurposeIndex
        If Me.cbxOccupancy.SelectedIndex <> AdvancedCriteriaPreviousValue.intOccupancyIndex Then Me.cbxOccupancy.SelectedIndex = AdvancedCriteriaPreviousValue.intOccupancyIndex
        If Me.cbxPreapprovals.SelectedIndex <> AdvancedCriteriaPreviousValue.intPreapprovalsIndex Then Me.cbxPreapprovals.SelectedIndex = AdvancedCriteriaPreviousValue.intPreapprovalsIndex
        If Me.cbxActionType.SelectedIndex <> AdvancedCriteriaPreviousValue.intActionTypeIndex Then Me.cbxActionType.SelectedIndex = AdvancedCriteriaPreviousValue.intActionTypeIndex
        If Me.cbxApplicantEthnicity.SelectedIndex <> AdvancedCriteriaPreviousValue.intApplicantEthnicityIndex Then Me.cbxApplicantEthnicity.SelectedIndex = AdvancedCriteriaPreviousValue.intApplicantEthnicityIndex
        If Me.cbxCoapplicantEthnicity.SelectedIndex <> AdvancedCriteriaPreviousValue.intCoapplicantEthnicityIndex Then Me.cbxCoapplicantEthnicity.SelectedIndex = AdvancedCriteriaPreviousValue.intCoapplicantEthnicityIndex
        If Me.cbxApplicantRace1.SelectedIndex <> AdvancedCriteriaPreviousValue.intApplicantRace1Index Then Me.cbxApplicantRace1.SelectedIndex = AdvancedCriteriaPreviousValue.intApplicantRace1Index
        If Me.cbxApplicantRace2.SelectedIndex <> AdvancedCriteriaPreviousValue.intApplicantRace2Index Then Me.cbxApplicantRace2.SelectedIndex = AdvancedCriteriaPreviousValue.intApplicantRace2Index
        If Me.cbxApplicantRace3.SelectedIndex <> AdvancedCriteriaPreviousValue.intApplicantRace3Index Then Me.cbxApplicantRace3.SelectedIndex = AdvancedCriteriaPreviousValue.intApplicantRace3Index
        If Me.cbxApplicantRace4.SelectedIndex <> AdvancedCriteriaPreviousValue.intApplicantRace4Index Then Me.cbxApplicantRace4.SelectedIndex = AdvancedCriteriaPreviousValue.intApplicantRace4Index
        If Me.cbxApplicantRace5.SelectedIndex <> AdvancedCriteriaPreviousValue.intApplicantRace5Index Then Me.cbxApplicantRace5.SelectedIndex = AdvancedCriteriaPreviousValue.intApplicantRace5Index
        If Me.cbxCoapplicantRace1.SelectedIndex <> AdvancedCriteriaPreviousValue.intCoapplicantRace1Index Then Me.cbxCoapplicantRace1.SelectedIndex = AdvancedCriteriaPreviousValue.intCoapplicantRace1Index
        If Me.cbxCoapplicantRace2.SelectedIndex <> AdvancedCriteriaPreviousValue.intCoapplicantRace2Index Then Me.cbxCoapplicantRace2.SelectedIndex = AdvancedCriteriaPreviousValue.intCoapplicantRace2Index
        If Me.cbxCoapplicantRace3.SelectedIndex <> AdvancedCriteriaPreviousValue.intCoapplicantRace3Index Then Me.cbxCoapplicantRace3.SelectedIndex = AdvancedCriteriaPreviousValue.intCoapplicantRace3Index
        If Me.cbxCoapplicantRace4.SelectedIndex <> AdvancedCriteriaPreviousValue.intCoapplicantRace4Index Then Me.cbxCoapplicantRace4.SelectedIndex = AdvancedCriteriaPreviousValue.intCoapplicantRace4Index
        If Me.cbxCoapplicantRace5.SelectedIndex <> AdvancedCriteriaPreviousValue.intCoapplicantRace5Index Then Me.cbxCoapplicantRace5.SelectedIndex = AdvancedCriteriaPreviousValue.intCoapplicantRace5Index
        If Me.cbxApplicantSex.SelectedIndex <> AdvancedCriteriaPreviousValue.intApplicantSexIndex Then Me.cbxApplicantSex.SelectedIndex = AdvancedCriteriaPreviousValue.intApplicantSexIndex
        If Me.cbxCoapplicantSex.SelectedIndex <> AdvancedCriteriaPreviousValue.intCoapplicantSexIndex Then Me.cbxCoapplicantSex.SelectedIndex = AdvancedCriteriaPreviousValue.intCoapplicantSexIndex
        If Me.cbxPurchaserType.SelectedIndex <> AdvancedCriteriaPreviousValue.intPurchaserTypeIndex Then Me.cbxPurchaserType.SelectedIndex = AdvancedCriteriaPreviousValue.intPurchaserTypeIndex
        If Me.cbxDenialReason.SelectedIndex <> AdvancedCriteriaPreviousValue.intDenialReasonIndex Then Me.cbxDenialReason.SelectedIndex = AdvancedCriteriaPreviousValue.intDenialReasonIndex
        If Me.cbxHOEPA.SelectedIndex <> AdvancedCriteriaPreviousValue.intHOEPAIndex Then Me.cbxHOEPA.SelectedIndex = AdvancedCriteriaPreviousValue.intHOEPAIndex
        If Me.cbxLien.SelectedIndex <> AdvancedCriteriaPreviousValue.intLienIndex Then Me.cbxLien.SelectedIndex = AdvancedCriteriaPreviousValue.intLienIndex
        If Me.cbxEditStatus.SelectedIndex <> AdvancedCriteriaPreviousValue.intEditStatusIndex Then Me.cbxEditStatus.SelectedIndex = AdvancedCriteriaPreviousValue.intEditStatusIndex
        If Me.cbxApplicationDatePre2004.SelectedIndex <> AdvancedCriteriaPreviousValue.intAppDatePre2004Index Then Me.cbxApplicationDatePre2004.SelectedIndex = AdvancedCriteriaPreviousValue.intAppDatePre2004Index


        ' Lowered only after all combos are restored. An exception above would leave the flag set,
        ' because there is no Finally.
        _blnSuppressSelectedIndexChanged = False

    End Sub

#End Region

End Class
