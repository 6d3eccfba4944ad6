''' <summary>
''' Keeps the last entries of a set of advanced filter criteria so they can be read back and
''' restored later. It holds 26 selection indexes, two Integer entries (loan amount and applicant
''' income), two Single entries (tract and rate spread) and one free-text tract list. It also holds
''' an operator index for every criterion except the tract list. Callers store and fetch values by
''' control name through SetIndex/GetIndex and the Set…Value/Get…Value pairs; unknown names are
''' ignored on set and answered with -1, 0 or an empty string on get. Typed properties expose the
''' same value fields directly, but operator indexes can only be reached by name.
''' ResetAdvancedCriteriaIndexes restores cleared values, and it gives the operators defaults that
''' differ from their field initializers.
''' </summary>
Public Class classAdvancedCriteriaPreviousValue
    ''' <summary>
    ''' Selection indexes start at -1, which is also what GetIndex returns for a name it does not
    ''' match, so the result alone cannot tell "never set" from "unknown name".
    ''' </summary>
    Private _intLoanTypeIndex As Integer = -1
    Private _intPropertyTypeIndex As Integer = -1
    Private _intLoanPurposeIndex As Integer = -1
    Private _intOccupancyIndex As Integer = -1
    ''' <summary>
    ''' Numeric entries start at 0, the same value SetIntegerValue stores for empty text, so an
    ''' untouched entry and a cleared one read back identically.
    ''' </summary>
    Private _intLoanAmount As Integer = 0
    Private _intPreapprovalsIndex As Integer = -1
    Private _intActionTypeIndex As Integer = -1
    ''' <summary>
    ''' Tract is held as a Single, which keeps roughly seven significant decimal digits, so a longer
    ''' typed tract number comes back rounded.
    ''' </summary>
    Private _sglTract As Single = 0
    ''' <summary>
    ''' The tract list is the only string criterion and has no matching operator field; it is kept
    ''' verbatim, not split or parsed here.
    ''' </summary>
    Private _strTractList As String = ""
    Private _intApplicantEthnicityIndex As Integer = -1
    Private _intCoapplicantEthnicityIndex As Integer = -1
    ''' <summary>
    ''' The five applicant race slots, like the five co-applicant slots below, are independent
    ''' fields; nothing here orders them or stops two slots from holding the same index.
    ''' </summary>
    Private _intApplicantRace1Index As Integer = -1
    Private _intApplicantRace2Index As Integer = -1
    Private _intApplicantRace3Index As Integer = -1
    Private _intApplicantRace4Index As Integer = -1
    Private _intApplicantRace5Index As Integer = -1
    Private _intCoapplicantRace1Index As Integer = -1
    Private _intCoapplicantRace2Index As Integer = -1
    Private _intCoapplicantRace3Index As Integer = -1
    Private _intCoapplicantRace4Index As Integer = -1
    Private _intCoapplicantRace5Index As Integer = -1
    Private _intApplicantSexIndex As Integer = -1
    Private _intCoapplicantSexIndex As Integer = -1
    Private _intApplicantIncome As Integer = 0
    Private _intPurchaserTypeIndex As Integer = -1
    Private _intDenialReasonIndex As Integer = -1
    ''' <summary>
    ''' Rate spread is the second Single entry and, like tract, is written through SetSingleValue
    ''' from text.
    ''' </summary>
    Private _sglRateSpread As Single = 0
    Private _intHOEPAIndex As Integer = -1
    Private _intLienIndex As Integer = -1
    Private _intEditStatusIndex As Integer = -1
    ''' <summary>
    ''' The control name that reaches this field is "cbxApplicationDatePre2004", not a name built
    ''' from the field's own name.
    ''' </summary>
    Private _intAppDatePre2004Index As Integer = -1

    ''' <summary>
    ''' Operator indexes start at -1, but ResetAdvancedCriteriaIndexes sets them to 1 or 0, so a new
    ''' instance reports different operators than a reset one until the first reset runs. None of
    ''' them has a property; only GetIndex and SetIndex read or write them.
    ''' </summary>
    Private _intLoanTypeOperatorIndex As Integer = -1
    Private _intPropertyTypeOperatorIndex As Integer = -1
    Private _intLoanPurposeOperatorIndex As Integer = -1
    Private _intOccupancyOperatorIndex As Integer = -1
    Private _intLoanAmountOperatorIndex As Integer = -1
    Private _intPreapprovalsOperatorIndex As Integer = -1
    Private _intActionTypeOperatorIndex As Integer = -1
    Private _intTractOperatorIndex As Integer = -1
    Private _intApplicantEthnicityOperatorIndex As Integer = -1
    Private _intCoapplicantEthnicityOperatorIndex As Integer = -1
    Private _intApplicantRace1OperatorIndex As Integer = -1
    Private _intApplicantRace2OperatorIndex As Integer = -1
    Private _intApplicantRace3OperatorIndex As Integer = -1
    Private _intApplicantRace4OperatorIndex As Integer = -1
    Private _intApplicantRace5OperatorIndex As Integer = -1
    Private _intCoapplicantRace1OperatorIndex As Integer = -1
    Private _intCoapplicantRace2OperatorIndex As Integer = -1
    Private _intCoapplicantRace3OperatorIndex As Integer = -1
    Private _intCoapplicantRace4OperatorIndex As Integer = -1
    Private _intCoapplicantRace5OperatorIndex As Integer = -1
    Private _intApplicantSexOperatorIndex As Integer = -1
    Private _intCoapplicantSexOperatorIndex As Integer = -1
    Private _intApplicantIncomeOperatorIndex As Integer = -1
    Private _intPurchaserTypeOperatorIndex As Integer = -1
    Private _intDenialReasonOperatorIndex As Integer = -1
    Private _intRateSpreadOperatorIndex As Integer = -1
    Private _intHOEPAOperatorIndex As Integer = -1
    Private _intLienOperatorIndex As Integer = -1
    Private _intEditStatusOperatorIndex As Integer = -1
    Private _intAppDatePre2004OperatorIndex As Integer = -1

    ''' <summary>
    ''' Plain pass-through with no range check: any Integer, including values below -1, is stored
    ''' and returned unchanged. This property and SetIndex("cbxLoanType", …) write the same field,
    ''' so either path sees the other's change.
    ''' </summary>
    Public Property intLoanTypeIndex() As Integer
        Get
            Return _intLoanTypeIndex
        End Get
        Set(ByVal Value As Integer)
            _intLoanTypeIndex = Value
        End Set
    End Property

    Public Property intPropertyTypeIndex() As Integer
        Get
            Return _intPropertyTypeIndex
        End Get
        Set(ByVal Value As Integer)
            _intPropertyTypeIndex = Value
        End Set
    End Property

    Public Property intLoanPurposeIndex() As Integer
        Get
            Return _intLoanPurposeIndex
        End Get
        Set(ByVal Value As Integer)
            _intLoanPurposeIndex = Value
        End Set
    End Property

    Public Property intOccupancyIndex() As Integer
        Get
            Return _intOccupancyIndex
        End Get
        Set(ByVal Value As Integer)
            _intOccupancyIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes an already-converted Integer, so unlike SetIntegerValue("txtLoanAmount", …) it cannot
    ''' fail on malformed text.
    ''' </summary>
    Public Property intLoanAmount() As Integer
        Get
            Return _intLoanAmount
        End Get
        Set(ByVal Value As Integer)
            _intLoanAmount = Value
        End Set
    End Property

    Public Property intPreapprovalsIndex() As Integer
        Get
            Return _intPreapprovalsIndex
        End Get
        Set(ByVal Value As Integer)
            _intPreapprovalsIndex = Value
        End Set
    End Property

    Public Property intActionTypeIndex() As Integer
        Get
            Return _intActionTypeIndex
        End Get
        Set(ByVal Value As Integer)
            _intActionTypeIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning here skips the text conversion in SetSingleValue; GetSingleValue("txtTract") then
    ''' returns this same value.
    ''' </summary>
    Public Property sglTract() As Single
        Get
            Return _sglTract
        End Get
        Set(ByVal Value As Single)
            _sglTract = Value
        End Set
    End Property

    ''' <summary>
    ''' Accepts Nothing as well as any string; ResetAdvancedCriteriaIndexes is what puts back an
    ''' empty string.
    ''' </summary>
    Public Property strTractList() As String
        Get
            Return _strTractList
        End Get
        Set(ByVal Value As String)
            _strTractList = Value
        End Set
    End Property

    Public Property intApplicantEthnicityIndex() As Integer
        Get
            Return _intApplicantEthnicityIndex
        End Get
        Set(ByVal Value As Integer)
            _intApplicantEthnicityIndex = Value
        End Set
    End Property

    Public Property intCoapplicantEthnicityIndex() As Integer
        Get
            Return _intCoapplicantEthnicityIndex
        End Get
        Set(ByVal Value As Integer)
            _intCoapplicantEthnicityIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Each race slot property maps to exactly one field and one control name, here
    ''' "cbxApplicantRace1".
    ''' </summary>
    Public Property intApplicantRace1Index() As Integer
        Get
            Return _intApplicantRace1Index
        End Get
        Set(ByVal Value As Integer)
            _intApplicantRace1Index = Value
        End Set
    End Property

    Public Property intApplicantRace2Index() As Integer
        Get
            Return _intApplicantRace2Index
        End Get
        Set(ByVal Value As Integer)
            _intApplicantRace2Index = Value
        End Set
    End Property

    Public Property intApplicantRace3Index() As Integer
        Get
            Return _intApplicantRace3Index
        End Get
        Set(ByVal Value As Integer)
            _intApplicantRace3Index = Value
        End Set
    End Property

    Public Property intApplicantRace4Index() As Integer
        Get
            Return _intApplicantRace4Index
        End Get
        Set(ByVal Value As Integer)
            _intApplicantRace4Index = Value
        End Set
    End Property

    Public Property intApplicantRace5Index() As Integer
        Get
            Return _intApplicantRace5Index
        End Get
        Set(ByVal Value As Integer)
            _intApplicantRace5Index = Value
        End Set
    End Property

    Public Property intCoapplicantRace1Index() As Integer
        Get
            Return _intCoapplicantRace1Index
        End Get
        Set(ByVal Value As Integer)
            _intCoapplicantRace1Index = Value
        End Set
    End Property

    Public Property intCoapplicantRace2Index() As Integer
        Get
            Return _intCoapplicantRace2Index
        End Get
        Set(ByVal Value As Integer)
            _intCoapplicantRace2Index = Value
        End Set
    End Property

    Public Property intCoapplicantRace3Index() As Integer
        Get
            Return _intCoapplicantRace3Index
        End Get
        Set(ByVal Value As Integer)
            _intCoapplicantRace3Index = Value
        End Set
    End Property

    Public Property intCoapplicantRace4Index() As Integer
        Get
            Return _intCoapplicantRace4Index
        End Get
        Set(ByVal Value As Integer)
            _intCoapplicantRace4Index = Value
        End Set
    End Property

    Public Property intCoapplicantRace5Index() As Integer
        Get
            Return _intCoapplicantRace5Index
        End Get
        Set(ByVal Value As Integer)
            _intCoapplicantRace5Index = Value
        End Set
    End Property

    Public Property intApplicantSexIndex() As Integer
        Get
            Return _intApplicantSexIndex
        End Get
        Set(ByVal Value As Integer)
            _intApplicantSexIndex = Value
        End Set
    End Property

    Public Property intCoapplicantSexIndex() As Integer
        Get
            Return _intCoapplicantSexIndex
        End Get
        Set(ByVal Value As Integer)
            _intCoapplicantSexIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Shares its field with the "txtApplicantIncome" name used by GetIntegerValue and
    ''' SetIntegerValue.
    ''' </summary>
    Public Property intApplicantIncome() As Integer
        Get
            Return _intApplicantIncome
        End Get
        Set(ByVal Value As Integer)
            _intApplicantIncome = Value
        End Set
    End Property

    Public Property intPurchaserTypeIndex() As Integer
        Get
            Return _intPurchaserTypeIndex
        End Get
        Set(ByVal Value As Integer)
            _intPurchaserTypeIndex = Value
        End Set
    End Property

    Public Property intDenialReasonIndex() As Integer
        Get
            Return _intDenialReasonIndex
        End Get
        Set(ByVal Value As Integer)
            _intDenialReasonIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Same field as the "txtRateSpread" name in GetSingleValue and SetSingleValue; its operator
    ''' index has no property.
    ''' </summary>
    Public Property sglRateSpread() As Single
        Get
            Return _sglRateSpread
        End Get
        Set(ByVal Value As Single)
            _sglRateSpread = Value
        End Set
    End Property

    Public Property intHOEPAIndex() As Integer
        Get
            Return _intHOEPAIndex
        End Get
        Set(ByVal Value As Integer)
            _intHOEPAIndex = Value
        End Set
    End Property

    Public Property intLienIndex() As Integer
        Get
            Return _intLienIndex
        End Get
        Set(ByVal Value As Integer)
            _intLienIndex = Value
        End Set
    End Property

    Public Property intEditStatusIndex() As Integer
        Get
            Return _intEditStatusIndex
        End Get
        Set(ByVal Value As Integer)
            _intEditStatusIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs the field that GetIndex and SetIndex reach through the name
    ''' "cbxApplicationDatePre2004".
    ''' </summary>
    Public Property intAppDatePre2004Index() As Integer
        Get
            Return _intAppDatePre2004Index
        End Get
        Set(ByVal Value As Integer)
            _intAppDatePre2004Index = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the stored index for a control name, covering all selection indexes and all operator
    ''' indexes. The typed entries (loan amount, tract, tract list, income, rate spread) are not
    ''' here; GetIndex("cbxLoanAmount") falls through to -1, while GetIndex("cbxLoanAmountOperator")
    ''' returns that operator. The match is on the exact listed strings.
    ''' </summary>
    Public Function GetIndex(ByVal strComboBoxName As String) As Integer
        Select Case strComboBoxName
            Case "cbxLoanType"
                Return _intLoanTypeIndex
            Case "cbxPropertyType"
                Return _intPropertyTypeIndex
            Case "cbxLoanPurpose"
                Return _intLoanPurposeIndex
            Case "cbxOccupancy"
                Return _intOccupancyIndex
            Case "cbxPreapprovals"
                Return _intPreapprovalsIndex
            Case "cbxActionType"
                Return _intActionTypeIndex
            Case "cbxApplicantEthnicity"
                Return _intApplicantEthnicityIndex
            Case "cbxCoapplicantEthnicity"
                Return _intCoapplicantEthnicityIndex
            Case "cbxApplicantRace1"
                Return _intApplicantRace1Index
            Case "cbxApplicantRace2"
                Return _intApplicantRace2Index
            Case "cbxApplicantRace3"
                Return _intApplicantRace3Index
            Case "cbxApplicantRace4"
                Return _intApplicantRace4Index
            Case "cbxApplicantRace5"
                Return _intApplicantRace5Index
            Case "cbxCoapplicantRace1"
                Return _intCoapplicantRace1Index
            Case "cbxCoapplicantRace2"
                Return _intCoapplicantRace2Index
            Case "cbxCoapplicantRace3"
                Return _intCoapplicantRace3Index
            Case "cbxCoapplicantRace4"
                Return _intCoapplicantRace4Index
            Case "cbxCoapplicantRace5"
                Return _intCoapplicantRace5Index
            Case "cbxApplicantSex"
                Return _intApplicantSexIndex
            Case "cbxCoapplicantSex"
                Return _intCoapplicantSexIndex
            Case "cbxPurchaserType"
                Return _intPurchaserTypeIndex
            Case "cbxDenialReason"
                Return _intDenialReasonIndex
            Case "cbxHOEPA"
                Return _intHOEPAIndex
            Case "cbxLien"
                Return _intLienIndex
            Case "cbxEditStatus"
                Return _intEditStatusIndex
            Case "cbxApplicationDatePre2004"
                ' The name here is "Application…" while the field is "App…"; the same name must be
                ' used in SetIndex for a round trip.
                Return _intAppDatePre2004Index

            ' Operator names are the criterion's control name plus "Operator". This block also
            ' covers the four text-entry criteria, whose values live in the Get…Value functions
            ' instead.
            Case "cbxLoanTypeOperator"
                Return _intLoanTypeOperatorIndex
            Case "cbxPropertyTypeOperator"
                Return _intPropertyTypeOperatorIndex
            Case "cbxLoanPurposeOperator"
                Return _intLoanPurposeOperatorIndex
            Case "cbxOccupancyOperator"
                Return _intOccupancyOperatorIndex
            Case "cbxLoanAmountOperator"
                Return _intLoanAmountOperatorIndex
            Case "cbxPreapprovalsOperator"
                Return _intPreapprovalsOperatorIndex
            Case "cbxActionTypeOperator"
                Return _intActionTypeOperatorIndex
            Case "cbxTractOperator"
                ' There is no operator name for the tract list, so
                ' GetIndex("cbxTractListOperator") would return -1.
                Return _intTractOperatorIndex

            Case "cbxApplicantEthnicityOperator"
                Return _intApplicantEthnicityOperatorIndex
            Case "cbxCoapplicantEthnicityOperator"
                Return _intCoapplicantEthnicityOperatorIndex
            Case "cbxApplicantRace1Operator"
                Return _intApplicantRace1OperatorIndex
            Case "cbxApplicantRace2Operator"
                Return _intApplicantRace2OperatorIndex
            Case "cbxApplicantRace3Operator"
                Return _intApplicantRace3OperatorIndex
            Case "cbxApplicantRace4Operator"
                Return _intApplicantRace4OperatorIndex
            Case "cbxApplicantRace5Operator"
                Return _intApplicantRace5OperatorIndex
            Case "cbxCoapplicantRace1Operator"
                Return _intCoapplicantRace1OperatorIndex
            Case "cbxCoapplicantRace2Operator"
                Return _intCoapplicantRace2OperatorIndex
            Case "cbxCoapplicantRace3Operator"
                Return _intCoapplicantRace3OperatorIndex
            Case "cbxCoapplicantRace4Operator"
                Return _intCoapplicantRace4OperatorIndex
            Case "cbxCoapplicantRace5Operator"
                Return _intCoapplicantRace5OperatorIndex
            Case "cbxApplicantSexOperator"
                Return _intApplicantSexOperatorIndex
            Case "cbxCoapplicantSexOperator"
                Return _intCoapplicantSexOperatorIndex
            Case "cbxPurchaserTypeOperator"
                Return _intPurchaserTypeOperatorIndex
            Case "cbxApplicantIncomeOperator"
                ' Applicant income's operator sits among the selection operators rather than
                ' beside the loan amount; position in the Select has no effect on the result.
                Return _intApplicantIncomeOperatorIndex

            Case "cbxDenialReasonOperator"
                Return _intDenialReasonOperatorIndex
            Case "cbxRateSpreadOperator"
                Return _intRateSpreadOperatorIndex
            Case "cbxHOEPAOperator"
                Return _intHOEPAOperatorIndex
            Case "cbxLienOperator"
                Return _intLienOperatorIndex
            Case "cbxEditStatusOperator"
                Return _intEditStatusOperatorIndex
            Case "cbxApplicationDatePre2004Operator"
                ' After a reset this returns 1; on a new instance it returns -1.
                Return _intAppDatePre2004OperatorIndex
        End Select
        ' Reached for any unlisted name, including Nothing, since Nothing matches none of the
        ' literals. Because every field here can also legitimately hold -1, callers cannot use
        ' this value to detect a misspelt name.
        Return -1
    End Function

    ''' <summary>
    ''' Only the two Integer entries are keyed here. Any other name, including "txtTract" or
    ''' "txtRateSpread", returns 0, the same value as a cleared entry.
    ''' </summary>
    Public Function GetIntegerValue(ByVal strTextboxName As String) As Integer
        Select Case strTextboxName
            Case "txtLoanAmount"
                ' Returns the stored number, not the original text; after
                ' SetIntegerValue("txtLoanAmount", "") this gives 0.
                Return _intLoanAmount
            Case "txtApplicantIncome"
                Return _intApplicantIncome
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' Mirrors GetIntegerValue for the two Single entries; an unmatched name also yields 0.
    ''' </summary>
    Public Function GetSingleValue(ByVal strTextboxName As String) As Single
        Select Case strTextboxName
            Case "txtTract"
                ' Returns the Single as stored, so any rounding from the text conversion is
                ' already applied.
                Return _sglTract
            Case "txtRateSpread"
                Return _sglRateSpread
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' Only "txtTractList" is recognised; every other name returns an empty string, matching the
    ''' initial and reset value.
    ''' </summary>
    Public Function GetStringValue(ByVal strTextBoxName As String) As String
        Select Case strTextBoxName
            Case "txtTractList"
                ' May return Nothing if SetStringValue or the property stored Nothing.
                Return _strTractList
        End Select
        Return ""
    End Function


    ''' <summary>
    ''' Writes intIndex into the field matched by name, with no range check. It accepts the same
    ''' names as GetIndex, and an unknown name is silently ignored, so a misspelt name drops the
    ''' value without error.
    ''' </summary>
    Public Sub SetIndex(ByVal strComboBoxName As String, ByVal intIndex As Integer)
        Select Case strComboBoxName
            Case "cbxLoanType"
                _intLoanTypeIndex = intIndex
            Case "cbxPropertyType"
                _intPropertyTypeIndex = intIndex
            Case "cbxLoanPurpose"
                _intLoanPurposeIndex = intIndex
            Case "cbxOccupancy"
                _intOccupancyIndex = intIndex
            Case "cbxPreapprovals"
                _intPreapprovalsIndex = intIndex
            Case "cbxActionType"
                _intActionTypeIndex = intIndex
            Case "cbxApplicantEthnicity"
                _intApplicantEthnicityIndex = intIndex
            Case "cbxCoapplicantEthnicity"
                _intCoapplicantEthnicityIndex = intIndex
            Case "cbxApplicantRace1"
                _intApplicantRace1Index = intIndex
            Case "cbxApplicantRace2"
                _intApplicantRace2Index = intIndex
            Case "cbxApplicantRace3"
                _intApplicantRace3Index = intIndex
            Case "cbxApplicantRace4"
                _intApplicantRace4Index = intIndex
            Case "cbxApplicantRace5"
                _intApplicantRace5Index = intIndex
            Case "cbxCoapplicantRace1"
                _intCoapplicantRace1Index = intIndex
            Case "cbxCoapplicantRace2"
                _intCoapplicantRace2Index = intIndex
            Case "cbxCoapplicantRace3"
                _intCoapplicantRace3Index = intIndex
            Case "cbxCoapplicantRace4"
                _intCoapplicantRace4Index = intIndex
            Case "cbxCoapplicantRace5"
                _intCoapplicantRace5Index = intIndex
            Case "cbxApplicantSex"
                _intApplicantSexIndex = intIndex
            Case "cbxCoapplicantSex"
                _intCoapplicantSexIndex = intIndex
            Case "cbxPurchaserType"
                _intPurchaserTypeIndex = intIndex
            Case "cbxDenialReason"
                _intDenialReasonIndex = intIndex
            Case "cbxHOEPA"
                _intHOEPAIndex = intIndex
            Case "cbxLien"
                _intLienIndex = intIndex
            Case "cbxEditStatus"
                _intEditStatusIndex = intIndex
            Case "cbxApplicationDatePre2004"
                ' Uses the "Application…" spelling, matching GetIndex; a name built from the field
                ' name would be ignored.
                _intAppDatePre2004Index = intIndex

            ' Operator writes go only through here, since those fields have no properties.
            Case "cbxLoanTypeOperator"
                _intLoanTypeOperatorIndex = intIndex
            Case "cbxPropertyTypeOperator"
                _intPropertyTypeOperatorIndex = intIndex
            Case "cbxLoanPurposeOperator"
                _intLoanPurposeOperatorIndex = intIndex
            Case "cbxOccupancyOperator"
                _intOccupancyOperatorIndex = intIndex
            Case "cbxLoanAmountOperator"
                _intLoanAmountOperatorIndex = intIndex
            Case "cbxPreapprovalsOperator"
                _intPreapprovalsOperatorIndex = intIndex
            Case "cbxActionTypeOperator"
                _intActionTypeOperatorIndex = intIndex
            Case "cbxTractOperator"
                _intTractOperatorIndex = intIndex

            Case "cbxApplicantEthnicityOperator"
                _intApplicantEthnicityOperatorIndex = intIndex
            Case "cbxCoapplicantEthnicityOperator"
                _intCoapplicantEthnicityOperatorIndex = intIndex
            Case "cbxApplicantRace1Operator"
                _intApplicantRace1OperatorIndex = intIndex
            Case "cbxApplicantRace2Operator"
                _intApplicantRace2OperatorIndex = intIndex
            Case "cbxApplicantRace3Operator"
                _intApplicantRace3OperatorIndex = intIndex
            Case "cbxApplicantRace4Operator"
                _intApplicantRace4OperatorIndex = intIndex
            Case "cbxApplicantRace5Operator"
                _intApplicantRace5OperatorIndex = intIndex
            Case "cbxCoapplicantRace1Operator"
                _intCoapplicantRace1OperatorIndex = intIndex
            Case "cbxCoapplicantRace2Operator"
                _intCoapplicantRace2OperatorIndex = intIndex
            Case "cbxCoapplicantRace3Operator"
                _intCoapplicantRace3OperatorIndex = intIndex
            Case "cbxCoapplicantRace4Operator"
                _intCoapplicantRace4OperatorIndex = intIndex
            Case "cbxCoapplicantRace5Operator"
                _intCoapplicantRace5OperatorIndex = intIndex
            Case "cbxApplicantSexOperator"
                _intApplicantSexOperatorIndex = intIndex
            Case "cbxCoapplicantSexOperator"
                _intCoapplicantSexOperatorIndex = intIndex
            Case "cbxPurchaserTypeOperator"
                _intPurchaserTypeOperatorIndex = intIndex
            Case "cbxApplicantIncomeOperator"
                _intApplicantIncomeOperatorIndex = intIndex

            Case "cbxDenialReasonOperator"
                _intDenialReasonOperatorIndex = intIndex
            Case "cbxRateSpreadOperator"
                _intRateSpreadOperatorIndex = intIndex
            Case "cbxHOEPAOperator"
                _intHOEPAOperatorIndex = intIndex
            Case "cbxLienOperator"
                _intLienOperatorIndex = intIndex
            Case "cbxEditStatusOperator"
                _intEditStatusOperatorIndex = intIndex
            Case "cbxApplicationDatePre2004Operator"
                ' Last case; any name that gets past here leaves every field unchanged.
                _intAppDatePre2004OperatorIndex = intIndex
        End Select
    End Sub

    ''' <summary>
    ''' Converts the text before checking the name, so malformed text throws even when the name
    ''' would otherwise be ignored.
    ''' </summary>
    Public Sub SetIntegerValue(ByVal strTextboxName As String, ByVal strValue As String)
        Dim intValue As Integer
        ' Empty text becomes 0 instead of reaching Convert.ToInt32, which would reject it. Nothing
        ' also takes this branch, because VB string comparison treats Nothing as equal to "".
        If strValue = "" Then
            intValue = 0
        Else
            ' Convert.ToInt32 parses with Int32 rules in the current culture. "250000" gives
            ' 250000 and surrounding spaces are accepted, but "12.5" raises FormatException and
            ' "3000000000" raises OverflowException, and in both cases neither field is changed.
            intValue = Convert.ToInt32(strValue)
        End If
        ' Only loan amount and applicant income are Integer entries; for any other name the
        ' converted value is discarded.
        Select Case strTextboxName
            Case "txtLoanAmount"
                _intLoanAmount = intValue
            Case "txtApplicantIncome"
                _intApplicantIncome = intValue
        End Select
    End Sub

    ''' <summary>
    ''' Same flow as SetIntegerValue, but the value is parsed as a Single for tract and rate spread.
    ''' </summary>
    Public Sub SetSingleValue(ByVal strTextboxName As String, ByVal strValue As String)
        Dim sglValue As Single
        ' Empty text and Nothing both store 0, the cleared value for both Single entries.
        If strValue = "" Then
            sglValue = 0
        Else
            ' Convert.ToSingle follows the current culture's number format. "4.25" gives 4.25
            ' where '.' is the decimal separator, but may parse to another number or throw where
            ' it is not; non-numeric text raises FormatException before any field changes.
            sglValue = Convert.ToSingle(strValue)
        End If

        Select Case strTextboxName
            Case "txtTract"
                _sglTract = sglValue
            Case "txtRateSpread"
                ' A name other than the two above is ignored, even though its text was already
                ' converted.
                _sglRateSpread = sglValue
        End Select
    End Sub

    ''' <summary>
    ''' Stores the text exactly as given, with no trimming, empty check or conversion, so it cannot
    ''' throw. Nothing is kept as Nothing.
    ''' </summary>
    Public Sub SetStringValue(ByVal strTextBoxName As String, ByVal strValue As String)
        Select Case strTextBoxName
            Case "txtTractList"
                ' The list is stored as a single string; any separators inside it are left for the
                ' code that reads it.
                _strTractList = strValue
        End Select
    End Sub


    ''' <summary>
    ''' Returns every criterion to its cleared state. Values go back to their initializer defaults
    ''' (-1 for indexes, 0 for numbers, "" for the tract list). Operator indexes are set to 1,
    ''' except loan amount, applicant income and rate spread, which are set to 0, rather than back
    ''' to -1.
    ''' </summary>
    Public Sub ResetAdvancedCriteriaIndexes()
        _intLoanTypeIndex = -1
        _intPropertyTypeIndex = -1
        _intLoanPurposeIndex = -1
        _intOccupancyIndex = -1
        ' The numeric and text entries are reset alongside the indexes, so this clears the whole
        ' stored state, not just the indexes its name mentions.
        _intLoanAmount = 0
        _intPreapprovalsIndex = -1
        _intActionTypeIndex = -1
        _sglTract = 0
        ' Restores an empty string even if Nothing had been stored.
        _strTractList = ""
        _intApplicantEthnicityIndex = -1
        _intCoapplicantEthnicityIndex = -1
        _intApplicantRace1Index = -1
        _intApplicantRace2Index = -1
        _intApplicantRace3Index = -1
        _intApplicantRace4Index = -1
        _intApplicantRace5Index = -1
        _intCoapplicantRace1Index = -1
        _intCoapplicantRace2Index = -1
        _intCoapplicantRace3Index = -1
        _intCoapplicantRace4Index = -1
        _intCoapplicantRace5Index = -1
        _intApplicantSexIndex = -1
        _intCoapplicantSexIndex = -1
        _intApplicantIncome = 0
        _intPurchaserTypeIndex = -1
        _intDenialReasonIndex = -1
        _sglRateSpread = 0
        _intHOEPAIndex = -1
        _intLienIndex = -1
        _intEditStatusIndex = -1
        ' Every value field is now back to its initializer value.
        _intAppDatePre2004Index = -1

        ' Operators take 1 here, not their -1 initializer; for example,
        ' GetIndex("cbxHOEPAOperator") returns 1 after this runs.
        _intLoanTypeOperatorIndex = 1
        _intPropertyTypeOperatorIndex = 1
        _intLoanPurposeOperatorIndex = 1
        _intOccupancyOperatorIndex = 1
        ' Loan amount's operator resets to 0, while tract's, also tied to a text entry, gets 1.
        _intLoanAmountOperatorIndex = 0
        _intPreapprovalsOperatorIndex = 1
        _intActionTypeOperatorIndex = 1
        _intTractOperatorIndex = 1
        _intApplicantEthnicityOperatorIndex = 1
        _intCoapplicantEthnicityOperatorIndex = 1
        _intApplicantRace1OperatorIndex = 1
        _intApplicantRace2OperatorIndex = 1
        _intApplicantRace3OperatorIndex = 1
        _intApplicantRace4OperatorIndex = 1
        _intApplicantRace5OperatorIndex = 1
        _intCoapplicantRace1OperatorIndex = 1
        _intCoapplicantRace2OperatorIndex = 1
        _intCoapplicantRace3OperatorIndex = 1
        _intCoapplicantRace4OperatorIndex = 1
        _intCoapplicantRace5OperatorIndex = 1
        _intApplicantSexOperatorIndex = 1
        _intCoapplicantSexOperatorIndex = 1
        ' Applicant income's operator also resets to 0, like loan amount's.
        _intApplicantIncomeOperatorIndex = 0
        _intPurchaserTypeOperatorIndex = 1
        _intDenialReasonOperatorIndex = 1
        ' Rate spread's operator is the third and last that resets to 0; its value was reset to 0
        ' above.
        _intRateSpreadOperatorIndex = 0
        _intHOEPAOperatorIndex = 1
        _intLienOperatorIndex = 1
        _intEditStatusOperatorIndex = 1
        ' Last of the 30 operators; the tract list has no operator to reset.
        _intAppDatePre2004OperatorIndex = 1

    End Sub

End Class
