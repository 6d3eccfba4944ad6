' Collects advanced search criteria for loan application records as name/value pairs and turns
' them into a SQL WHERE fragment and a tab-delimited snapshot. Callers pass each input through
' SetAdvancedCriteriaValue, which keeps non-empty values and comparison operators in paired
' private fields and raises blnHasAdvanced when a criterion takes effect. The bln* properties
' decide, field by field, whether a criterion is active. BuildWhereClause reads those flags in a
' fixed order and appends one ANDed condition per active field, quoting text through SqlLiteral,
' checking operators through SqlOperator and normalising numbers through SqlNumber and
' FormatTractNumber. Every value and operator must be set before BuildWhereClause or
' GetAdvancedCriteriaString is called, because both read only the stored fields.
Imports System.Globalization

''' <summary>
''' Holds one search's criteria. An instance gathers values over many SetAdvancedCriteriaValue calls
''' and is then read by the builders, so it keeps state between calls and has no way to clear a
''' field once it is set.
''' </summary>
Public Class classAdvancedLARSearchParameters
    ''' <summary>
    ''' Criterion values as typed or selected. An empty string means the criterion is not set, and
    ''' the bln* properties test for exactly that.
    ''' </summary>
    Private strLoanType As String = ""
    Private strPropertyType As String = ""
    Private strLoanPurpose As String = ""
    Private strOccupancy As String = ""
    ''' <summary>
    ''' Holds either "" or the text of a positive integer, because SetAdvancedCriteriaValue only
    ''' stores a value that Convert.ToInt32 reads as greater than zero.
    ''' </summary>
    Private strLoanAmount As String = ""
    Private strPreapprovals As String = ""
    Private strActionType As String = ""
    ''' <summary>
    ''' Shared by the single-tract and tract-list inputs, so it holds either one number or a
    ''' comma-separated list, whichever was stored last.
    ''' </summary>
    Private strTract As String = ""
    Private strApplicantEthnicity As String = ""
    Private strCoapplicantEthnicity As String = ""
    Private strApplicantRace1 As String = ""
    Private strApplicantRace2 As String = ""
    Private strApplicantRace3 As String = ""
    Private strApplicantRace4 As String = ""
    Private strApplicantRace5 As String = ""
    Private strCoapplicantRace1 As String = ""
    Private strCoapplicantRace2 As String = ""
    Private strCoapplicantRace3 As String = ""
    Private strCoapplicantRace4 As String = ""
    Private strCoapplicantRace5 As String = ""
    Private strApplicantSex As String = ""
    Private strCoapplicantSex As String = ""
    Private strApplicantIncome As String = ""
    Private strPurchaserType As String = ""
    Private strDenialReason As String = ""
    Private strRateSpread As String = ""
    Private strHOEPA As String = ""
    Private strLien As String = ""
    Private strEditStatus As String = ""
    Private strAppDatePre2004 As String = ""

    ''' <summary>
    ''' Comparison operators paired with the value fields above. Most are placed into the SQL
    ''' verbatim after SqlOperator checks them. The tract, income and rate-spread operators may also
    ''' hold "= NA", and the tract operator may hold "List...", which the builders handle
    ''' separately.
    ''' </summary>
    Private strLoanTypeOperator As String = ""
    Private strPropertyTypeOperator As String = ""
    Private strLoanPurposeOperator As String = ""
    Private strOccupancyOperator As String = ""
    Private strLoanAmountOperator As String = ""
    Private strPreapprovalsOperator As String = ""
    Private strActionTypeOperator As String = ""
    Private strTractOperator As String = ""
    Private strApplicantEthnicityOperator As String = ""
    Private strCoapplicantEthnicityOperator As String = ""
    Private strApplicantSexOperator As String = ""
    Private strCoapplicantSexOperator As String = ""
    Private strApplicantIncomeOperator As String = ""
    Private strPurchaserTypeOperator As String = ""
    Private strDenialReasonOperator As String = ""
    Private strRateSpreadOperator As String = ""
    Private strHOEPAOperator As String = ""
    Private strLienOperator As String = ""
    Private strEditStatusOperator As String = ""
    Private strAppDatePre2004Operator As String = ""
    ''' <summary>
    ''' Set to True when any criterion is stored, and also when an "= NA" operator alone makes a
    ''' criterion active.
    ''' </summary>
    Private _blnHasAdvanced As Boolean = False

    ''' <summary>
    ''' The value is kept as stored and is not recomputed from the fields, so setting it to False
    ''' leaves every stored criterion in place, and BuildWhereClause still uses them.
    ''' </summary>
    Public Property blnHasAdvanced() As Boolean
        Get
            Return _blnHasAdvanced
        End Get
        Set(ByVal value As Boolean)
            _blnHasAdvanced = value
        End Set
    End Property

    ''' <summary>
    ''' Like most flags below, this is active as soon as a non-empty value has been stored. Its
    ''' operator is not consulted here and is checked only when the clause is built.
    ''' </summary>
    Public ReadOnly Property blnLoanType() As Boolean
        Get
            Return Not (strLoanType = "")
        End Get
    End Property

    Public ReadOnly Property blnPropertyType() As Boolean
        Get
            Return Not (strPropertyType = "")
        End Get
    End Property

    Public ReadOnly Property blnLoanPurpose() As Boolean
        Get
            Return Not (strLoanPurpose = "")
        End Get
    End Property

    Public ReadOnly Property blnOccupancy() As Boolean
        Get
            Return Not (strOccupancy = "")
        End Get
    End Property

    ''' <summary>
    ''' Active only for a positive integer amount. The setter has already filtered out zero and
    ''' negative input, so a stored value such as "250" passes both tests and returns True.
    ''' </summary>
    Public ReadOnly Property blnLoanAmount() As Boolean
        Get
            If (strLoanAmount <> "") And (Not strLoanAmount Is Nothing) Then
                ' Convert.ToInt32 parses in the current culture, the same way the setter did, so a
                ' value the setter stored parses here again.
                If Convert.ToInt32(strLoanAmount) > 0 Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property blnPreapprovals() As Boolean
        Get
            Return Not (strPreapprovals = "")
        End Get
    End Property

    Public ReadOnly Property blnActionType() As Boolean
        Get
            Return Not (strActionType = "")
        End Get
    End Property

    ''' <summary>
    ''' The tract criterion has three shapes, chosen by the operator rather than by the value: a
    ''' list, an "= NA" test that needs no value, or a numeric comparison.
    ''' </summary>
    Public ReadOnly Property blnTract() As Boolean
        Get
            Select Case strTractOperator
                ' For "List..." any non-empty text counts. The list is parsed later, in
                ' BuildTractListSQL.
                Case "List..."
                    If (strTract <> "") And (Not strTract Is Nothing) Then
                        Return True
                    End If
                ' "= NA" is active even when no tract number was entered, because the resulting
                ' clause compares only against the text NA.
                Case "= NA"
                    Return True
                Case Else
                    If (strTract <> "") And (Not strTract Is Nothing) Then
                        ' A numeric comparison needs a tract above zero. For example, with
                        ' operator ">=" and tract "12.5" the value parses to 12.5 and the flag is
                        ' True.
                        If Convert.ToSingle(strTract) > 0 Then
                            Return True
                        End If
                    End If
            End Select
            Return False
        End Get
    End Property

    Public ReadOnly Property blnApplicantEthnicity() As Boolean
        Get
            Return Not (strApplicantEthnicity = "")
        End Get
    End Property

    Public ReadOnly Property blnCoapplicantEthnicity() As Boolean
        Get
            Return Not (strCoapplicantEthnicity = "")
        End Get
    End Property

    Public ReadOnly Property blnApplicantRace1() As Boolean
        Get
            Return Not (strApplicantRace1 = "")
        End Get
    End Property

    Public ReadOnly Property blnApplicantRace2() As Boolean
        Get
            Return Not (strApplicantRace2 = "")
        End Get
    End Property

    Public ReadOnly Property blnApplicantRace3() As Boolean
        Get
            Return Not (strApplicantRace3 = "")
        End Get
    End Property

    Public ReadOnly Property blnApplicantRace4() As Boolean
        Get
            Return Not (strApplicantRace4 = "")
        End Get
    End Property

    Public ReadOnly Property blnApplicantRace5() As Boolean
        Get
            Return Not (strApplicantRace5 = "")
        End Get
    End Property

    Public ReadOnly Property blnCoapplicantRace1() As Boolean
        Get
            Return Not (strCoapplicantRace1 = "")
        End Get
    End Property

    Public ReadOnly Property blnCoapplicantRace2() As Boolean
        Get
            Return Not (strCoapplicantRace2 = "")
        End Get
    End Property

    Public ReadOnly Property blnCoapplicantRace3() As Boolean
        Get
            Return Not (strCoapplicantRace3 = "")
        End Get
    End Property

    Public ReadOnly Property blnCoapplicantRace4() As Boolean
        Get
            Return Not (strCoapplicantRace4 = "")
        End Get
    End Property

    Public ReadOnly Property blnCoapplicantRace5() As Boolean
        Get
            Return Not (strCoapplicantRace5 = "")
        End Get
    End Property

    Public ReadOnly Property blnApplicantSex() As Boolean
        Get
            Return Not (strApplicantSex = "")
        End Get
    End Property

    Public ReadOnly Property blnCoapplicantSex() As Boolean
        Get
            Return Not (strCoapplicantSex = "")
        End Get
    End Property

    ''' <summary>
    ''' Active for a positive integer income, or for the "= NA" operator on its own. That second
    ''' case lets "income is NA" be searched with no amount typed.
    ''' </summary>
    Public ReadOnly Property blnApplicantIncome() As Boolean
        Get
            If (strApplicantIncome <> "") And (Not strApplicantIncome Is Nothing) Then
                If Convert.ToInt32(strApplicantIncome) > 0 Then
                    Return True
                End If
            End If
            If strApplicantIncomeOperator = "= NA" Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property blnPurchaserType() As Boolean
        Get
            Return Not (strPurchaserType = "")
        End Get
    End Property

    Public ReadOnly Property blnDenialReason() As Boolean
        Get
            Return Not (strDenialReason = "")
        End Get
    End Property

    ''' <summary>
    ''' Same two routes as income, except the value is read with Convert.ToSingle, so a fractional
    ''' spread such as "1.5" counts.
    ''' </summary>
    Public ReadOnly Property blnRateSpread() As Boolean
        Get
            If (strRateSpread <> "") And (Not strRateSpread Is Nothing) Then
                If Convert.ToSingle(strRateSpread) > 0 Then
                    Return True
                End If
            End If
            If strRateSpreadOperator = "= NA" Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property blnHOEPA() As Boolean
        Get
            Return Not (strHOEPA = "")
        End Get
    End Property

    Public ReadOnly Property blnLien() As Boolean
        Get
            Return Not (strLien = "")
        End Get
    End Property

    Public ReadOnly Property blnEditStatus() As Boolean
        Get
            Return Not (strEditStatus = "")
        End Get
    End Property

    Public ReadOnly Property blnAppDatePre2004() As Boolean
        Get
            Return Not (strAppDatePre2004 = "")
        End Get
    End Property

    ''' <summary>
    ''' Routes one named input into its field. Keys that match no Case are ignored without error. A
    ''' value of "" (or Nothing, which VB compares equal to "") is skipped entirely, so an empty
    ''' input never overwrites or clears a criterion that was stored earlier.
    ''' </summary>
    Public Sub SetAdvancedCriteriaValue(ByVal strName As String, ByVal strValue As String)
        If strValue <> "" Then
            Select Case strName
                ' Plain selection values are stored as given and mark the search as advanced.
                ' Their content is checked nowhere here and is quoted later by SqlLiteral.
                Case "cbxLoanType"
                    strLoanType = strValue
                    _blnHasAdvanced = True
                Case "cbxPropertyType"
                    strPropertyType = strValue
                    _blnHasAdvanced = True
                Case "cbxLoanPurpose"
                    strLoanPurpose = strValue
                    _blnHasAdvanced = True
                Case "cbxOccupancy"
                    strOccupancy = strValue
                    _blnHasAdvanced = True
                Case "cbxPreapprovals"
                    strPreapprovals = strValue
                    _blnHasAdvanced = True
                Case "cbxActionType"
                    strActionType = strValue
                    _blnHasAdvanced = True
                Case "cbxApplicantEthnicity"
                    strApplicantEthnicity = strValue
                    _blnHasAdvanced = True
                Case "cbxCoapplicantEthnicity"
                    strCoapplicantEthnicity = strValue
                    _blnHasAdvanced = True
                Case "cbxApplicantRace1"
                    strApplicantRace1 = strValue
                    _blnHasAdvanced = True
                Case "cbxApplicantRace2"
                    strApplicantRace2 = strValue
                    _blnHasAdvanced = True
                Case "cbxApplicantRace3"
                    strApplicantRace3 = strValue
                    _blnHasAdvanced = True
                Case "cbxApplicantRace4"
                    strApplicantRace4 = strValue
                    _blnHasAdvanced = True
                Case "cbxApplicantRace5"
                    strApplicantRace5 = strValue
                    _blnHasAdvanced = True
                Case "cbxCoapplicantRace1"
                    strCoapplicantRace1 = strValue
                    _blnHasAdvanced = True
                Case "cbxCoapplicantRace2"
                    strCoapplicantRace2 = strValue
                    _blnHasAdvanced = True
                Case "cbxCoapplicantRace3"
                    strCoapplicantRace3 = strValue
                    _blnHasAdvanced = True
                Case "cbxCoapplicantRace4"
                    strCoapplicantRace4 = strValue
                    _blnHasAdvanced = True
                Case "cbxCoapplicantRace5"
                    strCoapplicantRace5 = strValue
                    _blnHasAdvanced = True
                Case "cbxApplicantSex"
                    strApplicantSex = strValue
                    _blnHasAdvanced = True
                Case "cbxCoapplicantSex"
                    strCoapplicantSex = strValue
                    _blnHasAdvanced = True
                Case "cbxPurchaserType"
                    strPurchaserType = strValue
                    _blnHasAdvanced = True
                Case "cbxDenialReason"
                    strDenialReason = strValue
                    _blnHasAdvanced = True
                Case "cbxHOEPA"
                    strHOEPA = strValue
                    _blnHasAdvanced = True
                Case "cbxLien"
                    strLien = strValue
                    _blnHasAdvanced = True
                Case "cbxEditStatus"
                    strEditStatus = strValue
                    _blnHasAdvanced = True
                Case "cbxApplicationDatePre2004"
                    strAppDatePre2004 = strValue
                    _blnHasAdvanced = True
                ' Numeric inputs are parsed before they are stored. Non-numeric text raises a
                ' FormatException from Convert, and zero or a negative value is dropped silently,
                ' so "0" leaves any earlier amount in place.
                Case "txtLoanAmount"
                    If Convert.ToInt32(strValue) > 0 Then
                        strLoanAmount = strValue
                        _blnHasAdvanced = True
                    End If
                ' Writes the same field as txtTractList. Which of the two ends up in strTract
                ' depends on call order, and the operator later decides how it is read.
                Case "txtTract"
                    If Convert.ToSingle(strValue) > 0 Then
                        strTract = strValue
                        _blnHasAdvanced = True
                    End If
                ' The outer check has already excluded "", so this inner test always passes here.
                ' The list text is stored unparsed.
                Case "txtTractList"
                    If strValue <> "" Then
                        strTract = strValue
                        _blnHasAdvanced = True
                    End If
                Case "txtApplicantIncome"
                    If Convert.ToInt32(strValue) > 0 Then
                        strApplicantIncome = strValue
                        _blnHasAdvanced = True
                    End If
                Case "txtRateSpread"
                    If Convert.ToSingle(strValue) > 0 Then
                        strRateSpread = strValue
                        _blnHasAdvanced = True
                    End If
                ' Operators are stored without validation and do not by themselves make a
                ' criterion active. SqlOperator rejects anything unsupported only when
                ' BuildWhereClause runs.
                Case "cbxLoanTypeOperator"
                    strLoanTypeOperator = strValue
                Case "cbxPropertyTypeOperator"
                    strPropertyTypeOperator = strValue
                Case "cbxLoanPurposeOperator"
                    strLoanPurposeOperator = strValue
                Case "cbxOccupancyOperator"
                    strOccupancyOperator = strValue
                Case "cbxLoanAmountOperator"
                    strLoanAmountOperator = strValue
                Case "cbxPreapprovalsOperator"
                    strPreapprovalsOperator = strValue
                Case "cbxActionTypeOperator"
                    strActionTypeOperator = strValue
                ' "= NA" is the one tract operator that activates the search alone, matching the
                ' "= NA" branch of blnTract.
                Case "cbxTractOperator"
                    strTractOperator = strValue
                    If strValue = "= NA" Then
                        _blnHasAdvanced = True
                    End If
                Case "cbxApplicantEthnicityOperator"
                    strApplicantEthnicityOperator = strValue
                Case "cbxCoapplicantEthnicityOperator"
                    strCoapplicantEthnicityOperator = strValue
                Case "cbxApplicantSexOperator"
                    strApplicantSexOperator = strValue
                Case "cbxCoapplicantSexOperator"
                    strCoapplicantSexOperator = strValue
                Case "cbxPurchaserTypeOperator"
                    strPurchaserTypeOperator = strValue
                ' As with tract, "= NA" marks the search active because blnApplicantIncome treats
                ' that operator as a complete criterion.
                Case "cbxApplicantIncomeOperator"
                    strApplicantIncomeOperator = strValue
                    If strValue = "= NA" Then
                        _blnHasAdvanced = True
                    End If
                Case "cbxDenialReasonOperator"
                    strDenialReasonOperator = strValue
                ' The same "= NA" rule applies to rate spread, matching blnRateSpread.
                Case "cbxRateSpreadOperator"
                    strRateSpreadOperator = strValue
                    If strValue = "= NA" Then
                        _blnHasAdvanced = True
                    End If
                Case "cbxHOEPAOperator"
                    strHOEPAOperator = strValue
                Case "cbxLienOperator"
                    strLienOperator = strValue
                Case "cbxEditStatusOperator"
                    strEditStatusOperator = strValue
                Case "cbxApplicationDatePre2004Operator"
                    strAppDatePre2004Operator = strValue
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds the body of a WHERE clause without the WHERE keyword. It returns "" when no criterion
    ''' is active. Each active, non-race criterion needs its operator set, because SqlOperator
    ''' throws ArgumentException for an empty operator. The race criteria use no operator.
    ''' </summary>
    Public Function BuildWhereClause() As String
        Dim strWhere As String = ""
        Try
            ' Each condition ends in " AND ", and the block at the end trims the last one. That
            ' keeps the joining uniform, whatever subset of criteria is active.
            If blnLoanType = True Then
                strWhere = strWhere & " loan_type " & SqlOperator(strLoanTypeOperator) & SqlLiteral(strLoanType) & " AND "
            End If
            If blnPropertyType = True Then
                strWhere = strWhere & " property_type " & SqlOperator(strPropertyTypeOperator) & SqlLiteral(strPropertyType) & " AND "
            End If
            If blnLoanPurpose = True Then
                strWhere = strWhere & " loan_purpose " & SqlOperator(strLoanPurposeOperator) & SqlLiteral(strLoanPurpose) & " AND "
            End If
            If blnOccupancy = True Then
                strWhere = strWhere & " occupancy " & SqlOperator(strOccupancyOperator) & SqlLiteral(strOccupancy) & " AND "
            End If
            ' The amount is placed unquoted. blnLoanAmount has just parsed it as a positive
            ' integer, so only integer text reaches the SQL.
            If blnLoanAmount = True Then
                strWhere = strWhere & " convert(integer, loan_amount) " & SqlOperator(strLoanAmountOperator) & strLoanAmount & " AND "
            End If
            If blnPreapprovals = True Then
                strWhere = strWhere & " preapprovals " & SqlOperator(strPreapprovalsOperator) & SqlLiteral(strPreapprovals) & " AND "
            End If
            If blnActionType = True Then
                strWhere = strWhere & " action_type " & SqlOperator(strActionTypeOperator) & SqlLiteral(strActionType) & " AND "
            End If
            ' The branch follows the operator and not the value, matching the three cases in
            ' blnTract.
            If blnTract = True Then
                Select Case strTractOperator
                    Case "= NA"
                        strWhere = strWhere & " ltrim(rtrim(tract_code)) = 'NA' AND "
                    Case "List..."
                        strWhere = strWhere & BuildTractListSQL(strTract)
                    Case Else
                        ' NA rows are mapped to '0' before the numeric conversion so the convert
                        ' does not fail on them. As a result, NA rows take part as zero: with
                        ' operator "<" and tract "5", an NA row compares 0 < 5 and is included.
                        strWhere = strWhere & " convert(numeric(10,2), (case ltrim(rtrim(tract_code)) when 'NA' then '0' else tract_code end)) " & SqlOperator(strTractOperator) & SqlNumber(strTract) & " AND "
                End Select
            End If
            If blnApplicantEthnicity = True Then
                strWhere = strWhere & " applicant_ethnicity " & SqlOperator(strApplicantEthnicityOperator) & SqlLiteral(strApplicantEthnicity) & " AND "
            End If
            If blnCoapplicantEthnicity = True Then
                strWhere = strWhere & " co_applicant_ethnicity " & SqlOperator(strCoapplicantEthnicityOperator) & SqlLiteral(strCoapplicantEthnicity) & " AND "
            End If
            ' The race conditions use IN rather than the stored operator, so their operator fields
            ' play no part. Several selected races are ANDed, so a record must list every one of
            ' them somewhere in its five columns.
            If blnApplicantRace1 = True Then
                'does applicant race 1 value occur in any of the 5 applicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strApplicantRace1) & " In (applicant_race_1, applicant_race_2, applicant_race_3, applicant_race_4, applicant_race_5) AND "
            End If
            If blnApplicantRace2 = True Then
                'does applicant race 2 value occur in any of the 5 applicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strApplicantRace2) & " In (applicant_race_1, applicant_race_2, applicant_race_3, applicant_race_4, applicant_race_5) AND "
            End If
            If blnApplicantRace3 = True Then
                'does applicant race 3 value occur in any of the 5 applicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strApplicantRace3) & " In (applicant_race_1, applicant_race_2, applicant_race_3, applicant_race_4, applicant_race_5) AND "
            End If
            If blnApplicantRace4 = True Then
                'does applicant race 4 value occur in any of the 5 applicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strApplicantRace4) & " In (applicant_race_1, applicant_race_2, applicant_race_3, applicant_race_4, applicant_race_5) AND "
            End If
            If blnApplicantRace5 = True Then
                'does applicant race 5 value occur in any of the 5 applicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strApplicantRace5) & " In (applicant_race_1, applicant_race_2, applicant_race_3, applicant_race_4, applicant_race_5) AND "
            End If
            ' Co-applicant races follow the same rule against the five co_applicant_race columns.
            If blnCoapplicantRace1 = True Then
                'does coapplicant race 1 value occur in any of the 5 coapplicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strCoapplicantRace1) & " In (co_applicant_race_1, co_applicant_race_2, co_applicant_race_3, co_applicant_race_4, co_applicant_race_5) AND "
            End If
            If blnCoapplicantRace2 = True Then
                'does coapplicant race 2 value occur in any of the 5 coapplicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strCoapplicantRace2) & " In (co_applicant_race_1, co_applicant_race_2, co_applicant_race_3, co_applicant_race_4, co_applicant_race_5) AND "
            End If
            If blnCoapplicantRace3 = True Then
                'does coapplicant race 3 value occur in any of the 5 coapplicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strCoapplicantRace3) & " In (co_applicant_race_1, co_applicant_race_2, co_applicant_race_3, co_applicant_race_4, co_applicant_race_5) AND "
            End If
            If blnCoapplicantRace4 = True Then
                'does coapplicant race 4 value occur in any of the 5 coapplicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strCoapplicantRace4) & " In (co_applicant_race_1, co_applicant_race_2, co_applicant_race_3, co_applicant_race_4, co_applicant_race_5) AND "
            End If
            If blnCoapplicantRace5 = True Then
                'does coapplicant race 5 value occur in any of the 5 coapplicant_race_n columns?
                strWhere = strWhere & " " & SqlLiteral(strCoapplicantRace5) & " In (co_applicant_race_1, co_applicant_race_2, co_applicant_race_3, co_applicant_race_4, co_applicant_race_5) AND "
            End If
            If blnApplicantSex = True Then
                strWhere = strWhere & " applicant_sex " & SqlOperator(strApplicantSexOperator) & SqlLiteral(strApplicantSex) & " AND "
            End If
            If blnCoapplicantSex = True Then
                strWhere = strWhere & " co_applicant_sex " & SqlOperator(strCoapplicantSexOperator) & SqlLiteral(strCoapplicantSex) & " AND "
            End If
            If blnApplicantIncome = True Then
                ' "= NA" takes precedence over any amount that was also entered, because the
                ' amount is ignored on this branch.
                If strApplicantIncomeOperator = "= NA" Then
                    strWhere = strWhere & " ltrim(rtrim(applicant_income)) = 'NA' AND "
                Else
                    ' NA incomes become 0 before convert(integer), so a "<" search includes them.
                    ' The amount is unquoted but was checked as a positive integer by
                    ' blnApplicantIncome.
                    strWhere = strWhere & " convert(integer, (case ltrim(rtrim(applicant_income)) when 'NA' then '0' else applicant_income end)) " & SqlOperator(strApplicantIncomeOperator) & strApplicantIncome & " AND "
                End If
            End If
            If blnPurchaserType = True Then
                strWhere = strWhere & " purchaser_type " & SqlOperator(strPurchaserTypeOperator) & SqlLiteral(strPurchaserType) & " AND "
            End If
            If blnDenialReason = True Then
                ' One operator and value are tested against all three denial reason columns and
                ' ORed. The outer parentheses keep the ORs from merging with the neighbouring AND
                ' conditions.
                strWhere = strWhere & " ((denial_reason_1 " & SqlOperator(strDenialReasonOperator) & SqlLiteral(strDenialReason) & ") OR "
                strWhere = strWhere & " (denial_reason_2 " & SqlOperator(strDenialReasonOperator) & SqlLiteral(strDenialReason) & ") OR "
                strWhere = strWhere & " (denial_reason_3 " & SqlOperator(strDenialReasonOperator) & SqlLiteral(strDenialReason) & ")) AND "
            End If
            If blnRateSpread = True Then
                If strRateSpreadOperator = "= NA" Then
                    strWhere = strWhere & " ltrim(rtrim(rate_spread)) = 'NA' AND "
                Else
                    ' The numeric(5, 2) conversion holds at most three digits before the point.
                    ' SqlNumber rewrites the typed spread in invariant form, so "1,5" typed in a
                    ' comma-decimal culture reaches the SQL as 1.5.
                    strWhere = strWhere & " convert(numeric(5, 2), (case ltrim(rtrim(rate_spread)) when 'NA' then '0' else rate_spread end)) " & SqlOperator(strRateSpreadOperator) & SqlNumber(strRateSpread) & " AND "
                End If
            End If
            If blnHOEPA = True Then
                strWhere = strWhere & " HOEPA_status " & SqlOperator(strHOEPAOperator) & SqlLiteral(strHOEPA) & " AND "
            End If
            If blnLien = True Then
                strWhere = strWhere & " lien_status " & SqlOperator(strLienOperator) & SqlLiteral(strLien) & " AND "
            End If
            If blnEditStatus = True Then
                strWhere = strWhere & " edit_status " & SqlOperator(strEditStatusOperator) & SqlLiteral(strEditStatus) & " AND "
            End If
            If blnAppDatePre2004 = True Then
                strWhere = strWhere & " app_date_pre_2004 " & SqlOperator(strAppDatePre2004Operator) & SqlLiteral(strAppDatePre2004) & " AND "
            End If
            ' Removes the last 4 characters, "AND ", and leaves a trailing space. For example "
            ' loan_type = '1' AND " becomes " loan_type = '1' ".
            If strWhere <> "" Then
                strWhere = strWhere.Substring(0, strWhere.Length - 4)
            End If
            Return strWhere
        Catch ex As Exception
            ' Any ArgumentException from SqlOperator, or FormatException from the number helpers,
            ' reaches the caller, and no partial clause is returned.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated tract list into one condition ending in " AND ", the same shape the
    ''' other clauses use so it can be appended directly. An "NA" entry adds an OR test for NA rows,
    ''' and the other entries go into a numeric IN list.
    ''' </summary>
    Public Function BuildTractListSQL(ByVal strTractList As String) As String
        Dim intTracts As Integer
        Dim intCounter As Integer
        Dim strWhere As String = ""
        Dim strTracts() As String
        Dim strList As String = ""
        ' Searches the whole text, so "NA" anywhere in the list, not just as a separate entry,
        ' selects the first branch.
        intTracts = strTractList.IndexOf("NA")
        If intTracts >= 0 Then
            ' A list that is only NA needs no IN list, and the clause matches the "= NA" operator
            ' exactly.
            If strTractList.Trim = "NA" Then
                strWhere = " ltrim(rtrim(tract_code)) = 'NA' AND "
            Else
                ' Entries are split on commas only. Spaces around an entry are allowed because
                ' FormatTractNumber accepts leading and trailing white space.
                strTracts = strTractList.Split(","c)
                For intCounter = 0 To strTracts.GetUpperBound(0)
                    ' NA entries are left out of the IN list, because the OR on the clause below
                    ' covers them.
                    If strTracts(intCounter).Trim <> "NA" Then
                        strList = strList & FormatTractNumber(strTracts(intCounter)) & ","
                    End If
                Next
                ' Drops the comma after the last entry. For "101.01, NA, 202" the list becomes
                ' "101.01,202".
                If strList.Length > 0 Then
                    strList = strList.Substring(0, strList.Length - 1)
                End If
                ' The explicit NA test is needed because the IN list alone would see NA rows as 0,
                ' and a tract list entry never parses as 0 unless the list itself holds 0.
                strWhere = " (( convert(numeric(10, 2), (case ltrim(rtrim(tract_code)) when 'NA' then '0' else tract_code end)) In (" & strList & ") ) OR ( ltrim(rtrim(tract_code)) = 'NA' )) AND "
            End If
        Else
            ' Without NA, every entry must be a plain unsigned decimal. An empty entry, such as
            ' one after a trailing comma, makes FormatTractNumber throw.
            strTracts = strTractList.Split(","c)
            For intCounter = 0 To strTracts.GetUpperBound(0)
                strList = strList & FormatTractNumber(strTracts(intCounter)) & ","
            Next
            ' Split always returns at least one element, so at least one number and its comma were
            ' appended before this trim. For "5, 12.5" the list becomes "5,12.5".
            strList = strList.Substring(0, strList.Length - 1)
            strWhere = " convert(numeric(10, 2), (case ltrim(rtrim(tract_code)) when 'NA' then '0' else tract_code end)) In (" & strList & ") AND "
        End If
        Return strWhere
    End Function

    ''' <summary>
    ''' Wraps the value in single quotes and doubles every embedded quote, so O'Neil becomes
    ''' 'O''Neil' and the value cannot end the literal early.
    ''' </summary>
    Private Shared Function SqlLiteral(ByVal strValue As String) As String
        Return "'" & strValue.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Allows only operators built from the characters &lt;, &gt;, = and !. Anything else,
    ''' including an empty operator, throws ArgumentException.
    ''' </summary>
    Private Shared Function SqlOperator(ByVal strOperator As String) As String
        ' Trimming the allowed characters from both ends must leave nothing. ">=" passes, "LIKE"
        ' fails, and "= NA" fails because the space and "NA" remain. That is why BuildWhereClause
        ' handles "= NA" before it would reach here.
        If String.IsNullOrEmpty(strOperator) OrElse strOperator.Trim().Trim("<"c, ">"c, "="c, "!"c) <> "" Then
            Throw New ArgumentException("Unsupported comparison operator: " & strOperator)
        End If
        ' Returns the operator as given, with any surrounding spaces, and not the trimmed copy
        ' used only for the test.
        Return strOperator
    End Function

    ''' <summary>
    ''' Reads a typed value as the setter's Convert.ToSingle does, in the current culture with
    ''' group separators, and writes it for the SQL with the invariant culture: "1,000.5" gives
    ''' "1000.5".
    ''' </summary>
    Private Shared Function SqlNumber(ByVal strValue As String) As String
        ' Decimal.Parse throws FormatException for text that is not a number in the current
        ' culture, and that exception stops BuildWhereClause.
        Return Decimal.Parse(strValue, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Unlike SqlNumber, this reads tract entries in the invariant culture, so the point is always
    ''' the decimal separator and a comma can only separate entries.
    ''' </summary>
    Private Shared Function FormatTractNumber(ByVal strTract As String) As String
        ' The styles allow digits, one decimal point and surrounding white space. A sign, exponent
        ' or group separator throws. Decimal keeps the entry's scale, so " 12.50 " is written as
        ' 12.50.
        Return Decimal.Parse(strTract, NumberStyles.AllowDecimalPoint Or NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Joins the 30 value fields and then the 20 operator fields, each followed by a tab except the
    ''' last, so the result always has 50 positions and 49 tabs. Empty criteria stay as empty
    ''' positions, and position is the only thing identifying a field. A change to this order or
    ''' field set changes the layout of the string.
    ''' </summary>
    Public Function GetAdvancedCriteriaString() As String
        Return strLoanType & vbTab & strPropertyType & vbTab & strLoanPurpose & vbTab & _
        strOccupancy & vbTab & strLoanAmount & vbTab & strPreapprovals & vbTab & strActionType & vbTab & _
        strTract & vbTab & strApplicantEthnicity & vbTab & strCoapplicantEthnicity & vbTab & _
        strApplicantRace1 & vbTab & strApplicantRace2 & vbTab & strApplicantRace3 & vbTab & _
        strApplicantRace4 & vbTab & strApplicantRace5 & vbTab & strCoapplicantRace1 & vbTab & _
        strCoapplicantRace2 & vbTab & strCoapplicantRace3 & vbTab & strCoapplicantRace4 & vbTab & _
        strCoapplicantRace5 & vbTab & strApplicantSex & vbTab & strCoapplicantSex & vbTab & _
        strApplicantIncome & vbTab & strPurchaserType & vbTab & strDenialReason & vbTab & _
        strRateSpread & vbTab & strHOEPA & vbTab & strLien & vbTab & strEditStatus & vbTab & _
        strAppDatePre2004 & vbTab & strLoanTypeOperator & vbTab & strPropertyTypeOperator & vbTab & _
        strLoanPurposeOperator & vbTab & strOccupancyOperator & vbTab & strLoanAmountOperator & vbTab & _
        strPreapprovalsOperator & vbTab & strActionTypeOperator & vbTab & strTractOperator & vbTab & _
        strApplicantEthnicityOperator & vbTab & strCoapplicantEthnicityOperator & vbTab & _
        strApplicantSexOperator & vbTab & strCoapplicantSexOperator & vbTab & _
        strApplicantIncomeOperator & vbTab & strPurchaserTypeOperator & vbTab & strDenialReasonOperator & vbTab & _
        strRateSpreadOperator & vbTab & strHOEPAOperator & vbTab & strLienOperator & vbTab & _
        strEditStatusOperator & vbTab & strAppDatePre2004Operator
    End Function

End Class
