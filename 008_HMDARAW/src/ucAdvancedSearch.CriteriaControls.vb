' Builds and runs the advanced search criteria panel. On load, each criteria ComboBox is bound to
' a lookup table in dsLARCodeSheet, and some criteria are left unbound or disabled depending on
' strAppName. Each criteria or operator ComboBox change goes through one of two shared handlers. A
' handler compares the new index with the one recorded in AdvancedCriteriaPreviousValue, asks the
' search form to confirm discarding current results, and then either reverts the change or records
' it and clears the results. The shared flag _blnSuppressSelectedIndexChanged is raised around
' programmatic changes so those handlers ignore them, and ResetAdvancedSearchCriteria and
' SetComboBoxOperatorDefault keep AdvancedCriteriaPreviousValue in step with the controls.
Imports System.ComponentModel

Partial Public Class ucAdvancedSearch
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' When True, both SelectedIndexChanged handlers exit at once, so code can change criteria or
    ''' operator selections without prompting the user, clearing results or updating
    ''' AdvancedCriteriaPreviousValue; whoever sets it must set it back to False.
    ''' </summary>
    Public Property blnSuppressSelectedIndexChanged() As Boolean
        Get
            Return _blnSuppressSelectedIndexChanged
        End Get
        Set(ByVal value As Boolean)
            _blnSuppressSelectedIndexChanged = value
        End Set
    End Property
    ''' <summary>
    ''' When True, a change of cbxTractOperator neither wipes the tract text and list values nor
    ''' opens the tract list builder, so outside code can set that operator, including its "List..."
    ''' item, and keep the tract values already entered.
    ''' </summary>
    Public Property blnSuppressTractListWindow() As Boolean
        Get
            Return _blnSuppressTractListWindow
        End Get
        Set(ByVal value As Boolean)
            _blnSuppressTractListWindow = value
        End Set
    End Property
    ''' <summary>
    ''' Binds the criteria lists first; when strAppName is "PMIC" the preapproval, rate spread and
    ''' HOEPA criteria are then disabled together with their operators and clear buttons.
    ''' </summary>
    Private Sub ucAdvancedSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeAdvancedComboBox()

        'Remove the unused fields---it is used by PMIC
        If strAppName = "PMIC" Then
            cbxPreapprovals.Enabled = False
            cbxPreapprovalsOperator.Enabled = False
            btnClearPreapprovals.Enabled = False
            txtRateSpread.Enabled = False
            cbxRateSpreadOperator.Enabled = False
            btnClearRateSpread.Enabled = False
            cbxHOEPA.Enabled = False
            cbxHOEPAOperator.Enabled = False
            btnClearHOEPA.Enabled = False
        End If

    End Sub

#Region "Drawing"
    ''' <summary>
    ''' Draws two brackets, each a top horizontal stroke, a vertical stroke and a bottom horizontal
    ''' stroke, left of the applicant race labels and then left of the co-applicant race labels;
    ''' positions are read from the labels at paint time, so the brackets follow the layout.
    ''' </summary>
    Private Sub ucAdvancedSearch_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim i As Integer
        Dim YLocation As Integer
        Dim XLocation As Integer
        Dim BracketHeight As Integer
        Dim BracketWidth As Integer
        Dim Pen As New System.Drawing.Pen(System.Drawing.Color.Black, 1)
        Dim FirstLine As System.Drawing.Point
        Dim SecondLine As System.Drawing.Point

        ' The bracket starts 25 pixels left of the first race label and 10 pixels below its top;
        ' with a 20-pixel width its horizontal strokes end 5 pixels short of the label.
        XLocation = lblApplicantRace1.Location.X - 25
        YLocation = lblApplicantRace1.Location.Y + 10
        BracketWidth = 20
        ' Height spans race label 1 to race label 5 plus 5 pixels; for labels at Y 100 and 200 the
        ' bracket runs from Y 110 down to Y 215. The co-applicant bracket reuses this height, so
        ' both label columns need the same spacing.
        BracketHeight = lblApplicantRace5.Location.Y - lblApplicantRace1.Location.Y + 5

        FirstLine = New Point(XLocation, YLocation)
        SecondLine = New Point(XLocation + BracketWidth, YLocation)
        Try

            ' The first pass draws at the applicant position; the end of each pass moves the
            ' origin to the co-applicant race labels, so the second pass draws there.
            For i = 1 To 2
                FirstLine.X = XLocation
                FirstLine.Y = YLocation
                SecondLine.X = XLocation + BracketWidth 'Length of Horizental Line
                SecondLine.Y = YLocation
                e.Graphics.DrawLine(Pen, FirstLine, SecondLine)

                FirstLine.X = XLocation 'Cross Line Point
                FirstLine.Y = YLocation
                SecondLine.X = XLocation
                SecondLine.Y = YLocation + BracketHeight
                e.Graphics.DrawLine(Pen, FirstLine, SecondLine)

                FirstLine.X = XLocation 'Horizontal Line Point
                FirstLine.Y = YLocation + BracketHeight 'Vertical Line Point
                SecondLine.X = XLocation + BracketWidth 'Length of Horizental Line
                SecondLine.Y = YLocation + BracketHeight 'Vertical Line Point
                e.Graphics.DrawLine(Pen, FirstLine, SecondLine)

                ' Only the origin moves between passes; width and height stay as computed from the
                ' applicant labels.
                XLocation = lblCoapplicantRace1.Location.X - 25
                YLocation = lblCoapplicantRace1.Location.Y + 10
            Next

        Catch ex As Exception
        Finally
            ' Drawing errors are caught and ignored, and the pen is disposed in every case,
            ' including when a DrawLine call throws.
            Pen.Dispose()
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Returns every criterion to empty and every operator to its default while the change handlers
    ''' are suppressed, so clearing the panel neither asks for confirmation nor clears the search
    ''' form's results.
    ''' </summary>
    Public Sub ResetAdvancedSearchCriteria()

        ' Raised first because each SelectedIndex and SelectedItem assignment below would
        ' otherwise run the shared handlers, each one prompting through ResetLarRecords.
        _blnSuppressSelectedIndexChanged = True

        ' criteria ComboBoxes set their SelectedIndex to -1 TWICE

        cbxLoanType.SelectedIndex = -1
        cbxLoanType.SelectedIndex = -1      ' Loan_Type

        cbxPropertyType.SelectedIndex = -1
        cbxPropertyType.SelectedIndex = -1  ' Property_Type

        cbxLoanPurpose.SelectedIndex = -1
        cbxLoanPurpose.SelectedIndex = -1   ' Purpose

        cbxOccupancy.SelectedIndex = -1
        cbxOccupancy.SelectedIndex = -1     ' Owner_Occupancy

        txtLoanAmount.Text = ""

        cbxPreapprovals.SelectedIndex = -1
        cbxPreapprovals.SelectedIndex = -1  ' Preapproval

        cbxActionType.SelectedIndex = -1
        cbxActionType.SelectedIndex = -1    ' Action_Type

        ' The tract criterion returns to single-value mode: the list text is emptied, and
        ' DisplayTractListBuilder(False) hides the list box and builder button and shows and
        ' enables txtTract.
        txtTract.ResetText()
        txtTractList.Text = ""
        Call DisplayTractListBuilder(False)

        cbxApplicantEthnicity.SelectedIndex = -1
        cbxApplicantEthnicity.SelectedIndex = -1  ' Ethnicity

        cbxCoapplicantEthnicity.SelectedIndex = -1
        cbxCoapplicantEthnicity.SelectedIndex = -1  ' Co-applicant Ethnicity

        cbxApplicantRace1.SelectedIndex = -1
        cbxApplicantRace1.SelectedIndex = -1  ' Applicant Race 1

        cbxApplicantRace2.SelectedIndex = -1
        cbxApplicantRace2.SelectedIndex = -1  ' Applicant Race 2

        cbxApplicantRace3.SelectedIndex = -1
        cbxApplicantRace3.SelectedIndex = -1  ' Applicant Race 3

        cbxApplicantRace4.SelectedIndex = -1
        cbxApplicantRace4.SelectedIndex = -1  ' Applicant Race 4

        cbxApplicantRace5.SelectedIndex = -1
        cbxApplicantRace5.SelectedIndex = -1  ' Applicant Race 5

        cbxCoapplicantRace1.SelectedIndex = -1
        cbxCoapplicantRace1.SelectedIndex = -1  ' Co-Applicant Race 1

        cbxCoapplicantRace2.SelectedIndex = -1
        cbxCoapplicantRace2.SelectedIndex = -1  ' Co-Applicant Race 2

        cbxCoapplicantRace3.SelectedIndex = -1
        cbxCoapplicantRace3.SelectedIndex = -1  ' Co-Applicant Race 3

        cbxCoapplicantRace4.SelectedIndex = -1
        cbxCoapplicantRace4.SelectedIndex = -1  ' Co-Applicant Race 4

        cbxCoapplicantRace5.SelectedIndex = -1
        cbxCoapplicantRace5.SelectedIndex = -1  ' Co-Applicant Race 5

        cbxApplicantSex.SelectedIndex = -1
        cbxApplicantSex.SelectedIndex = -1  ' Applicant Sex

        cbxCoapplicantSex.SelectedIndex = -1
        cbxCoapplicantSex.SelectedIndex = -1  ' Co-Applicant Sex

        txtApplicantIncome.Text = ""
        ' Re-enabled because choosing the "= NA" income operator disables this box.
        txtApplicantIncome.Enabled = True

        cbxPurchaserType.SelectedIndex = -1
        cbxPurchaserType.SelectedIndex = -1  ' Purchaser Type

        cbxDenialReason.SelectedIndex = -1
        cbxDenialReason.SelectedIndex = -1  ' Denial Reason

        txtRateSpread.ResetText()
        ' On load the rate spread box is disabled only for "PMIC", but a reset leaves it enabled
        ' only for "HMDA" and disables it for any other name.
        If strAppName = "HMDA" Then
            txtRateSpread.Enabled = True
        Else
            txtRateSpread.Enabled = False
        End If

        cbxHOEPA.SelectedIndex = -1
        cbxHOEPA.SelectedIndex = -1  ' HOEPA Status

        cbxLien.SelectedIndex = -1
        cbxLien.SelectedIndex = -1  ' Lien Status

        cbxEditStatus.SelectedIndex = -1
        cbxEditStatus.SelectedIndex = -1  ' Edit Status

        cbxApplicationDatePre2004.SelectedIndex = -1
        cbxApplicationDatePre2004.SelectedIndex = -1  ' Application Date Pre 2004

        ' ComboBox Operators are restored to their default setting

        cbxLoanTypeOperator.SelectedItem = "="
        cbxPropertyTypeOperator.SelectedItem = "="
        cbxLoanPurposeOperator.SelectedItem = "="
        cbxOccupancyOperator.SelectedItem = "="
        ' Amount, income and rate spread default to ">=" and every other operator to "=";
        ' SetComboBoxOperatorDefault applies the same defaults one criterion at a time.
        cbxLoanAmountOperator.SelectedItem = ">="
        cbxPreapprovalsOperator.SelectedItem = "="
        cbxActionTypeOperator.SelectedItem = "="
        cbxTractOperator.SelectedItem = "="
        cbxApplicantEthnicityOperator.SelectedItem = "="
        cbxCoapplicantEthnicityOperator.SelectedItem = "="
        cbxApplicantSexOperator.SelectedItem = "="
        cbxCoapplicantSexOperator.SelectedItem = "="
        cbxApplicantIncomeOperator.SelectedItem = ">="
        cbxPurchaserTypeOperator.SelectedItem = "="
        cbxDenialReasonOperator.SelectedItem = "="
        cbxRateSpreadOperator.SelectedItem = ">="
        cbxHOEPAOperator.SelectedItem = "="
        cbxLienOperator.SelectedItem = "="
        cbxEditStatusOperator.SelectedItem = "="
        cbxApplicationDatePre2004Operator.SelectedItem = "="

        ' Resets the recorded indexes to match the cleared panel, so the next user change is
        ' compared against the reset state instead of earlier selections.
        AdvancedCriteriaPreviousValue.ResetAdvancedCriteriaIndexes()

        _blnSuppressSelectedIndexChanged = False

    End Sub

    ''' <summary>
    ''' Switches the tract criterion between list mode (True: list box and builder button shown,
    ''' single box hidden and disabled) and single-value mode (False: the reverse); it does not
    ''' change the text in either box.
    ''' </summary>
    Private Sub DisplayTractListBuilder(ByVal blnValue As Boolean)

        'blnValue can be either TRUE or FALSE

        txtTractList.Visible = blnValue
        btnBuildTractList.Visible = blnValue
        txtTract.Visible = Not blnValue
        txtTract.Enabled = Not blnValue
    End Sub

    ''' <summary>
    ''' Binds each criteria ComboBox to its lookup table; the preapproval and HOEPA lists are bound
    ''' only when strAppName is "HMDA", so under other names those boxes get no items. A failure is
    ''' shown and logged as a warning instead of being raised to the Load handler.
    ''' </summary>
    Private Sub InitializeAdvancedComboBox()

        Try
            ' Suppressed because assigning a DataSource can select the first row and raise
            ' SelectedIndexChanged, which would otherwise run the confirm-and-clear logic during
            ' load.
            _blnSuppressSelectedIndexChanged = True

            BindAdvancedComboBox(cbxLoanType, "Loan_Type")
            BindAdvancedComboBox(cbxPropertyType, "Property_Type")
            BindAdvancedComboBox(cbxLoanPurpose, "Purpose")
            BindAdvancedComboBox(cbxOccupancy, "Owner_Occupancy")
            If strAppName = "HMDA" Then
                BindAdvancedComboBox(cbxPreapprovals, "Preapproval")
            End If
            BindAdvancedComboBox(cbxActionType, "Action_Type")
            BindAdvancedComboBox(cbxApplicantEthnicity, "App_Ethnicity")
            BindAdvancedComboBox(cbxCoapplicantEthnicity, "Coapp_Ethnicity")
            BindAdvancedComboBox(cbxApplicantRace1, "App_Race1")
            BindAdvancedComboBox(cbxApplicantRace2, "App_Race2")
            BindAdvancedComboBox(cbxApplicantRace3, "App_Race3")
            BindAdvancedComboBox(cbxApplicantRace4, "App_Race4")
            BindAdvancedComboBox(cbxApplicantRace5, "App_Race5")
            BindAdvancedComboBox(cbxCoapplicantRace1, "Coapp_Race1")
            BindAdvancedComboBox(cbxCoapplicantRace2, "Coapp_Race2")
            BindAdvancedComboBox(cbxCoapplicantRace3, "Coapp_Race3")
            BindAdvancedComboBox(cbxCoapplicantRace4, "Coapp_Race4")
            BindAdvancedComboBox(cbxCoapplicantRace5, "Coapp_Race5")
            BindAdvancedComboBox(cbxApplicantSex, "App_Sex")
            BindAdvancedComboBox(cbxCoapplicantSex, "Coapp_Sex")
            BindAdvancedComboBox(cbxPurchaserType, "Purchaser_Type")
            BindAdvancedComboBox(cbxDenialReason, "Denial_Reason")
            If strAppName = "HMDA" Then
                BindAdvancedComboBox(cbxHOEPA, "HOEPA_Status")
            End If
            BindAdvancedComboBox(cbxLien, "Lien_Status")
            BindAdvancedComboBox(cbxEditStatus, "Edit_Status")
            BindAdvancedComboBox(cbxApplicationDatePre2004, "App_Date_Pre_2004")

            _blnSuppressSelectedIndexChanged = False

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try

    End Sub
    ''' <summary>
    ''' Binds one ComboBox to the named table of dsLARCodeSheet; the table must have "code" and
    ''' "description" columns, which supply SelectedValue and the shown text. Errors are rethrown to
    ''' the caller, which reports them.
    ''' </summary>
    Private Sub BindAdvancedComboBox(ByVal cbxTemp As ComboBox, ByVal strTableName As String)
        ' bind the ComboBox to the selected table's records
        Try
            cbxTemp.DataSource = dsLARCodeSheet.Tables(strTableName)
            cbxTemp.ValueMember = "code"
            cbxTemp.DisplayMember = "description"
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Maps a criterion key to its ComboBox without regard to case, so "LoanType" and "loantype"
    ''' both return cbxLoanType. Keys omit the cbx prefix, and "hoepa" and "lien" are shorter than
    ''' the control names. A key with no Case, such as "cbxLien", falls through and the function
    ''' returns Nothing.
    ''' </summary>
    Private Function GetComboBoxReference(ByVal strName As String) As ComboBox

        Select Case strName.ToLower

            Case "loantype"
                Return cbxLoanType
            Case "propertytype"
                Return cbxPropertyType
            Case "loanpurpose"
                Return cbxLoanPurpose
            Case "occupancy"
                Return cbxOccupancy
            Case "preapprovals"
                Return cbxPreapprovals
            Case "actiontype"
                Return cbxActionType
            Case "applicantethnicity"
                Return cbxApplicantEthnicity
            Case "coapplicantethnicity"
                Return cbxCoapplicantEthnicity
            Case "applicantrace1"
                Return cbxApplicantRace1
            Case "applicantrace2"
                Return cbxApplicantRace2
            Case "applicantrace3"
                Return cbxApplicantRace3
            Case "applicantrace4"
                Return cbxApplicantRace4
            Case "applicantrace5"
                Return cbxApplicantRace5
            Case "coapplicantrace1"
                Return cbxCoapplicantRace1
            Case "coapplicantrace2"
                Return cbxCoapplicantRace2
            Case "coapplicantrace3"
                Return cbxCoapplicantRace3
            Case "coapplicantrace4"
                Return cbxCoapplicantRace4
            Case "coapplicantrace5"
                Return cbxCoapplicantRace5
            Case "applicantsex"
                Return cbxApplicantSex
            Case "coapplicantsex"
                Return cbxCoapplicantSex
            Case "purchasertype"
                Return cbxPurchaserType
            Case "denialreason"
                Return cbxDenialReason
            Case "hoepa"
                Return cbxHOEPA
            Case "lien"
                Return cbxLien
            Case "editstatus"
                Return cbxEditStatus
            Case "applicationdatepre2004"
                Return cbxApplicationDatePre2004
        End Select

    End Function

    ''' <summary>
    ''' Does the same case-insensitive lookup for the four criteria held in Syncfusion
    ''' CurrencyTextBox controls, the tract box among them; an unmatched key returns Nothing.
    ''' </summary>
    Private Function GetTextboxReference(ByVal strName As String) As Syncfusion.Windows.Forms.Tools.CurrencyTextBox

        Select Case strName.ToLower

            Case "loanamount"
                Return txtLoanAmount
            Case "tract"
                Return txtTract
            Case "applicantincome"
                Return txtApplicantIncome
            Case "ratespread"
                Return txtRateSpread
        End Select

    End Function

    ''' <summary>
    ''' Puts the operator paired with one criterion back to its default and records the matching
    ''' index in AdvancedCriteriaPreviousValue, so the operator handler sees no change later. The
    ''' name must match a control name exactly, case included, and any other name changes nothing.
    ''' </summary>
    Private Sub SetComboBoxOperatorDefault(ByVal strName As String)

        Try
            _blnSuppressSelectedIndexChanged = True

            Select Case strName

                Case "cbxLoanType"
                    cbxLoanTypeOperator.SelectedItem = "="
                    ' Index 1 is recorded for "=" and 0 for ">="; these must be the positions of
                    ' those items in the operator lists, or the handler's next comparison would
                    ' treat an unchanged operator as changed.
                    AdvancedCriteriaPreviousValue.SetIndex("cbxLoanTypeOperator", 1)

                Case "cbxPropertyType"
                    cbxPropertyTypeOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxPropertyTypeOperator", 1)

                Case "cbxLoanPurpose"
                    cbxLoanPurposeOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxLoanPurposeOperator", 1)

                Case "cbxOccupancy"
                    cbxOccupancyOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxOccupancyOperator", 1)

                Case "txtLoanAmount"
                    cbxLoanAmountOperator.SelectedItem = ">="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxLoanAmountOperator", 0)

                Case "cbxPreapprovals"
                    cbxPreapprovalsOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxPreapprovalsOperator", 1)

                Case "cbxActionType"
                    cbxActionTypeOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxActionTypeOperator", 1)

                Case "txtTract"
                    cbxTractOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxTractOperator", 1)
                    ' For text-box criteria the box is also re-enabled, undoing the disabling
                    ' applied by the "= NA" operator.
                    txtTract.Enabled = True

                Case "cbxApplicantEthnicity"
                    cbxApplicantEthnicityOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxApplicantEthnicityOperator", 1)

                Case "cbxCoapplicantEthnicity"
                    cbxCoapplicantEthnicityOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxCoapplicantEthnicityOperator", 1)

                Case "cbxApplicantSex"
                    cbxApplicantSexOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxApplicantSexOperator", 1)

                Case "cbxCoapplicantSex"
                    cbxCoapplicantSexOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxCoapplicantSexOperator", 1)

                Case "txtApplicantIncome"
                    cbxApplicantIncomeOperator.SelectedItem = ">="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxApplicantIncomeOperator", 0)
                    txtApplicantIncome.Enabled = True

                Case "cbxPurchaserType"
                    cbxPurchaserTypeOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxPurchaserTypeOperator", 1)

                Case "cbxDenialReason"
                    cbxDenialReasonOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxDenialReasonOperator", 1)

                Case "txtRateSpread"
                    cbxRateSpreadOperator.SelectedItem = ">="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxRateSpreadOperator", 0)
                    txtRateSpread.Enabled = True

                Case "cbxHOEPA"
                    cbxHOEPAOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxHOEPAOperator", 1)

                Case "cbxLien"
                    cbxLienOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxLienOperator", 1)

                Case "cbxEditStatus"
                    cbxEditStatusOperator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxEditStatusOperator", 1)

                Case "cbxApplicationDatePre2004"
                    cbxApplicationDatePre2004Operator.SelectedItem = "="
                    AdvancedCriteriaPreviousValue.SetIndex("cbxApplicationDatePre2004Operator", 1)

            End Select
        Catch ex As Exception
            Throw ex
        Finally
            ' Cleared in Finally so the flag drops even when a rethrown error leaves the method.
            _blnSuppressSelectedIndexChanged = False
        End Try

    End Sub

    ''' <summary>
    ''' Shared handler for every criteria ComboBox. It ignores suppressed or unchanged selections,
    ''' asks the search form through ResetLarRecords whether current results may be discarded, and
    ''' reverts the box if not. Otherwise it records the new index, shows the main criteria record
    ''' count and clears the results.
    ''' </summary>
    Private Sub cbxAdvancedCriteria_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxLoanType.SelectedIndexChanged, _
                cbxPropertyType.SelectedIndexChanged, cbxLoanPurpose.SelectedIndexChanged, cbxOccupancy.SelectedIndexChanged, cbxPreapprovals.SelectedIndexChanged, _
                cbxActionType.SelectedIndexChanged, cbxApplicantEthnicity.SelectedIndexChanged, cbxCoapplicantEthnicity.SelectedIndexChanged, _
                cbxApplicantRace1.SelectedIndexChanged, cbxApplicantRace2.SelectedIndexChanged, cbxApplicantRace3.SelectedIndexChanged, cbxApplicantRace4.SelectedIndexChanged, _
                cbxApplicantRace5.SelectedIndexChanged, cbxCoapplicantRace1.SelectedIndexChanged, cbxCoapplicantRace2.SelectedIndexChanged, cbxCoapplicantRace3.SelectedIndexChanged, _
                cbxCoapplicantRace4.SelectedIndexChanged, cbxCoapplicantRace5.SelectedIndexChanged, cbxApplicantSex.SelectedIndexChanged, cbxCoapplicantSex.SelectedIndexChanged, _
                cbxPurchaserType.SelectedIndexChanged, cbxDenialReason.SelectedIndexChanged, cbxHOEPA.SelectedIndexChanged, cbxLien.SelectedIndexChanged, _
                cbxEditStatus.SelectedIndexChanged, cbxApplicationDatePre2004.SelectedIndexChanged

        Try
            If _blnSuppressSelectedIndexChanged Then Exit Sub

            ' Exit and do nothing if no value change
            Dim cbxTemp As ComboBox = DirectCast(sender, ComboBox)
            ' AdvancedCriteriaPreviousValue holds the last accepted index per control name; this
            ' check also ends the handler when a revert sets the box back to that index.
            If cbxTemp.SelectedIndex = AdvancedCriteriaPreviousValue.GetIndex(cbxTemp.Name) Then Exit Sub

            ' Don't let user change a value and wipe out data unless they confirm they want to change values
            If classReferenceManager._frmLarSearch.ResetLarRecords() = False Then
                'User chooses not to reset records
                _blnSuppressSelectedIndexChanged = True
                ' The revert runs with the flag raised so that setting the box back does not
                ' re-enter this handler and prompt again.
                cbxTemp.SelectedIndex = AdvancedCriteriaPreviousValue.GetIndex(cbxTemp.Name)
                _blnSuppressSelectedIndexChanged = False
                Exit Sub
            End If

            ' If a SnapShot exists, then set form object defaults.
            If classReferenceManager._frmLarSearch.blnSnapShot = True And classReferenceManager._frmLarSearch.blnSnapShotAdvanced = True Then
                ' When both snapshot flags on the search form are set, the snapshot values for
                ' this criterion are reset, keyed by the ComboBox name.
                classReferenceManager._frmLarSearch.ResetSnapShotVariables(cbxTemp.Name)
            End If

            ' Recorded only after the user accepts, so a refused change reverts to the last
            ' accepted index.
            AdvancedCriteriaPreviousValue.SetIndex(cbxTemp.Name, cbxTemp.SelectedIndex)
            ' With the results cleared, the label falls back to intMainCriteriaRecordCount from
            ' the search form.
            classReferenceManager._frmLarSearch.lblTotalCount.Text = "Maximum Record Count: " & classReferenceManager._frmLarSearch.intMainCriteriaRecordCount

            ' Reset the current lar records to nothing, to make the user aware they need to redo their search
            classReferenceManager._frmLarSearch.ClearLARRecords()
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shared handler for every operator ComboBox, with the same suppress, unchanged and confirm
    ''' steps as the criteria handler. The rate spread, tract and income operators also drive their
    ''' text boxes, which are cleared and disabled for "= NA". The handler then works out the
    ''' criterion name to pass to ResetSnapShotVariables.
    ''' </summary>
    Private Sub cbxAdvancedCriteriaOperator_SelectedIndexChanged(ByVal sender As Object, e As EventArgs) Handles cbxLoanTypeOperator.SelectedIndexChanged, _
    cbxPropertyTypeOperator.SelectedIndexChanged, cbxLoanPurposeOperator.SelectedIndexChanged, cbxOccupancyOperator.SelectedIndexChanged, cbxPreapprovalsOperator.SelectedIndexChanged, _
    cbxActionTypeOperator.SelectedIndexChanged, cbxApplicantEthnicityOperator.SelectedIndexChanged, cbxCoapplicantEthnicityOperator.SelectedIndexChanged, cbxApplicantSexOperator.SelectedIndexChanged, _
    cbxCoapplicantSexOperator.SelectedIndexChanged, cbxPurchaserTypeOperator.SelectedIndexChanged, cbxDenialReasonOperator.SelectedIndexChanged, cbxHOEPAOperator.SelectedIndexChanged, _
    cbxLienOperator.SelectedIndexChanged, cbxEditStatusOperator.SelectedIndexChanged, cbxApplicationDatePre2004Operator.SelectedIndexChanged, cbxTractOperator.SelectedIndexChanged, _
    cbxLoanAmountOperator.SelectedIndexChanged, cbxApplicantIncomeOperator.SelectedIndexChanged, cbxRateSpreadOperator.SelectedIndexChanged

        Try
            If _blnSuppressSelectedIndexChanged Then Exit Sub

            ' Exit and do nothing if no value change
            Dim cbxTemp As ComboBox = DirectCast(sender, ComboBox)
            If cbxTemp.SelectedIndex = AdvancedCriteriaPreviousValue.GetIndex(cbxTemp.Name) Then Exit Sub

            ' Don't let user change a value and wipe out data unless they confirm they want to change values
            If classReferenceManager._frmLarSearch.ResetLarRecords() = False Then
                'User chooses not to reset records
                _blnSuppressSelectedIndexChanged = True
                cbxTemp.SelectedIndex = AdvancedCriteriaPreviousValue.GetIndex(cbxTemp.Name)
                _blnSuppressSelectedIndexChanged = False
                Exit Sub
            End If

            Dim strTemp As String = ""
            ' Only these three operators drive their text box here; loan amount gets no "= NA"
            ' handling in this method.
            If cbxTemp.Name = "cbxRateSpreadOperator" Then
                If Convert.ToString(cbxTemp.SelectedItem) = "= NA" Then
                    txtRateSpread.Text = ""
                    AdvancedCriteriaPreviousValue.SetSingleValue("txtRateSpread", "")
                    txtRateSpread.Enabled = False
                Else
                    txtRateSpread.Enabled = True
                End If
                ' Derives the text box name by stripping "cbx" and "Operator":
                ' "cbxRateSpreadOperator" has 21 characters, Substring(3, 10) gives "RateSpread",
                ' and strTemp becomes "txtRateSpread".
                strTemp = "txt" & cbxTemp.Name.Substring(3, cbxTemp.Name.Length - 11)
            ElseIf cbxTemp.Name = "cbxTractOperator" Then
                If Convert.ToString(cbxTemp.SelectedItem) = "= NA" Then
                    DisplayTractListBuilder(False)
                    txtTract.Text = ""
                    AdvancedCriteriaPreviousValue.SetSingleValue("txtTract", "")
                    txtTract.Enabled = False
                ElseIf Convert.ToString(cbxTemp.SelectedItem) = "List..." Then
                    DisplayTractListBuilder(True)
                Else
                    DisplayTractListBuilder(False)
                    txtTract.Enabled = True
                End If
                ' GetIndex still returns the index from before this change, because the new one is
                ' recorded further down. Both tract values are therefore cleared when moving to
                ' "List..." or when leaving the operator whose recorded index is 4, so a single
                ' value and a list are not carried across the switch.
                If _blnSuppressTractListWindow = False And (Convert.ToString(cbxTemp.SelectedItem) = "List..." Or AdvancedCriteriaPreviousValue.GetIndex("cbxTractOperator") = 4) Then
                    txtTractList.Text = ""
                    AdvancedCriteriaPreviousValue.SetStringValue("txtTractList", "")
                    txtTract.Text = ""
                    AdvancedCriteriaPreviousValue.SetSingleValue("txtTract", "")
                End If
                ' For "cbxTractOperator" (16 characters) Substring(3, 5) gives "Tract", so strTemp
                ' becomes "txtTract".
                strTemp = "txt" & cbxTemp.Name.Substring(3, cbxTemp.Name.Length - 11)
            ElseIf cbxTemp.Name = "cbxApplicantIncomeOperator" Then
                If Convert.ToString(cbxTemp.SelectedItem) = "= NA" Then
                    txtApplicantIncome.Text = ""
                    ' The cleared value is stored through the setter for this field's type, just
                    ' as rate spread and tract use SetSingleValue and the tract list uses
                    ' SetStringValue.
                    AdvancedCriteriaPreviousValue.SetIntegerValue("txtApplicantIncome", "")
                    txtApplicantIncome.Enabled = False
                Else
                    txtApplicantIncome.Enabled = True
                End If
                strTemp = "txt" & cbxTemp.Name.Substring(3, cbxTemp.Name.Length - 11)
            ElseIf cbxTemp.Name = "cbxLoanAmountOperator" Then
                strTemp = "txt" & cbxTemp.Name.Substring(3, cbxTemp.Name.Length - 11)
            Else
                ' The remaining operators belong to ComboBox criteria: dropping the 8-character
                ' "Operator" suffix turns "cbxLienOperator" (15 characters) into "cbxLien", the
                ' same key the criteria handler passes.
                strTemp = cbxTemp.Name.Substring(0, cbxTemp.Name.Length - 8)
            End If

            ' If a SnapShot exists, then set advanced criteria window form objects defaults.
            If classReferenceManager._frmLarSearch.blnSnapShot = True And classReferenceManager._frmLarSearch.blnSnapShotAdvanced = True Then
                ' Leaving the tract operator at recorded index 4 resets the snapshot for the tract
                ' list instead of the single tract box, again using the index from before this
                ' change.
                If cbxTemp.Name = "cbxTractOperator" And AdvancedCriteriaPreviousValue.GetIndex("cbxTractOperator") = 4 Then
                    classReferenceManager._frmLarSearch.ResetSnapShotVariables("txtTractList")
                Else
                    classReferenceManager._frmLarSearch.ResetSnapShotVariables(strTemp)
                End If
            End If

            ' Recorded after the snapshot check, because that check relies on the earlier index
            ' still being stored.
            AdvancedCriteriaPreviousValue.SetIndex(cbxTemp.Name, cbxTemp.SelectedIndex)
            classReferenceManager._frmLarSearch.lblTotalCount.Text = "Maximum Record Count: " & classReferenceManager._frmLarSearch.intMainCriteriaRecordCount

            ' Reset the current lar records to nothing, to make the user aware they need to redo their search
            classReferenceManager._frmLarSearch.ClearLARRecords()
            ' Runs last, after the index is recorded and results are cleared, so choosing
            ' "List..." opens the builder as if its button had been pressed; raising
            ' blnSuppressTractListWindow skips this.
            If _blnSuppressTractListWindow = False Then
                If cbxTemp.Name = "cbxTractOperator" And Convert.ToString(cbxTemp.SelectedItem) = "List..." Then
                    btnBuildTractList_Click(Nothing, Nothing)
                End If
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try

    End Sub

End Class
