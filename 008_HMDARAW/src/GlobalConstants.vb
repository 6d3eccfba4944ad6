''' <summary>
''' Holds the data and helpers behind a LAR record search and export. classLarRow stores one record
''' as plain string fields. classLarRowCollection keeps rows in a typed list and sorts them with
''' classLarRowComparer by state, agency code, respondent id and sequence. classLARUtility drives
''' the counting: Initialize reads the criteria from the search form,
''' RetrieveRecordCountWithMainCriteria fills the per-state and per-disc totals, and
''' RetrieveRecordCountWithAdvancedCriteria then reuses that state list and keeps only states with
''' matches, so the three must run in that order. classMainCriteriaPreviousValue remembers combo box
''' indexes by control name, and classParamObject bundles criteria, state, disc and output settings
''' into one object for the database calls.
''' </summary>
Public Class classLarRow
    ''' <summary>
    ''' Every field starts as an empty string rather than Nothing, so a newly created row can be
    ''' compared or written out before all of its fields are set.
    ''' </summary>
    Private _sequence As String = ""
    Private _respid As String = ""
    Private _agycd As String = ""
    Private _msa_code As String = ""
    Private _state_code As String = ""
    Private _county_code As String = ""
    Private _tract_code As String = ""
    Private _year As String = ""
    Private _loan_type As String = ""
    Private _property_type As String = ""
    Private _loan_purpose As String = ""
    Private _occupancy As String = ""
    Private _loan_amount As String = ""
    Private _preapprovals As String = ""
    Private _action_type As String = ""
    Private _applicant_ethnicity As String = ""
    Private _co_applicant_ethnicity As String = ""
    Private _applicant_race_1 As String = ""
    Private _applicant_race_2 As String = ""
    Private _applicant_race_3 As String = ""
    Private _applicant_race_4 As String = ""
    Private _applicant_race_5 As String = ""
    Private _co_applicant_race_1 As String = ""
    Private _co_applicant_race_2 As String = ""
    Private _co_applicant_race_3 As String = ""
    Private _co_applicant_race_4 As String = ""
    Private _co_applicant_race_5 As String = ""
    Private _applicant_sex As String = ""
    Private _co_applicant_sex As String = ""
    Private _applicant_income As String = ""
    Private _purchaser_type As String = ""
    Private _denial_reason_1 As String = ""
    Private _denial_reason_2 As String = ""
    Private _denial_reason_3 As String = ""
    Private _rate_spread As String = ""
    Private _HOEPA_status As String = ""
    Private _lien_status As String = ""
    Private _edit_status As String = ""
    Private _population As String = ""
    Private _minority_population_percent As String = ""
    Private _median_income As String = ""
    Private _tract_msa_income_percent As String = ""
    Private _owner_occ_units As String = ""
    Private _owner_occ_1_to_4_family As String = ""
    Private _app_date_pre_2004 As String = ""

    Public Property sequence() As String
        Get
            Return _sequence
        End Get
        Set(ByVal Value As String)
            _sequence = Value
        End Set
    End Property

    Public Property respid() As String
        Get
            Return _respid
        End Get
        Set(ByVal Value As String)
            _respid = Value
        End Set
    End Property

    Public Property agycd() As String
        Get
            Return _agycd
        End Get
        Set(ByVal Value As String)
            _agycd = Value
        End Set
    End Property

    Public Property msa_code() As String
        Get
            Return _msa_code
        End Get
        Set(ByVal Value As String)
            _msa_code = Value
        End Set
    End Property

    Public Property state_code() As String
        Get
            Return _state_code
        End Get
        Set(ByVal Value As String)
            _state_code = Value
        End Set
    End Property

    Public Property county_code() As String
        Get
            Return _county_code
        End Get
        Set(ByVal Value As String)
            _county_code = Value
        End Set
    End Property

    Public Property tract_code() As String
        Get
            Return _tract_code
        End Get
        Set(ByVal Value As String)
            _tract_code = Value
        End Set
    End Property

    Public Property year() As String
        Get
            Return _year
        End Get
        Set(ByVal Value As String)
            _year = Value
        End Set
    End Property

    Public Property loan_type() As String
        Get
            Return _loan_type
        End Get
        Set(ByVal Value As String)
            _loan_type = Value
        End Set
    End Property

    Public Property property_type() As String
        Get
            Return _property_type
        End Get
        Set(ByVal Value As String)
            _property_type = Value
        End Set
    End Property

    Public Property loan_purpose() As String
        Get
            Return _loan_purpose
        End Get
        Set(ByVal Value As String)
            _loan_purpose = Value
        End Set
    End Property

    Public Property occupancy() As String
        Get
            Return _occupancy
        End Get
        Set(ByVal Value As String)
            _occupancy = Value
        End Set
    End Property

    Public Property loan_amount() As String
        Get
            Return _loan_amount
        End Get
        Set(ByVal Value As String)
            _loan_amount = Value
        End Set
    End Property

    Public Property preapprovals() As String
        Get
            Return _preapprovals
        End Get
        Set(ByVal Value As String)
            _preapprovals = Value
        End Set
    End Property

    Public Property action_type() As String
        Get
            Return _action_type
        End Get
        Set(ByVal Value As String)
            _action_type = Value
        End Set
    End Property

    Public Property applicant_ethnicity() As String
        Get
            Return _applicant_ethnicity
        End Get
        Set(ByVal Value As String)
            _applicant_ethnicity = Value
        End Set
    End Property

    Public Property co_applicant_ethnicity() As String
        Get
            Return _co_applicant_ethnicity
        End Get
        Set(ByVal Value As String)
            _co_applicant_ethnicity = Value
        End Set
    End Property

    Public Property applicant_race_1() As String
        Get
            Return _applicant_race_1
        End Get
        Set(ByVal Value As String)
            _applicant_race_1 = Value
        End Set
    End Property

    Public Property applicant_race_2() As String
        Get
            Return _applicant_race_2
        End Get
        Set(ByVal Value As String)
            _applicant_race_2 = Value
        End Set
    End Property

    Public Property applicant_race_3() As String
        Get
            Return _applicant_race_3
        End Get
        Set(ByVal Value As String)
            _applicant_race_3 = Value
        End Set
    End Property

    Public Property applicant_race_4() As String
        Get
            Return _applicant_race_4
        End Get
        Set(ByVal Value As String)
            _applicant_race_4 = Value
        End Set
    End Property

    Public Property applicant_race_5() As String
        Get
            Return _applicant_race_5
        End Get
        Set(ByVal Value As String)
            _applicant_race_5 = Value
        End Set
    End Property

    Public Property co_applicant_race_1() As String
        Get
            Return _co_applicant_race_1
        End Get
        Set(ByVal Value As String)
            _co_applicant_race_1 = Value
        End Set
    End Property

    Public Property co_applicant_race_2() As String
        Get
            Return _co_applicant_race_2
        End Get
        Set(ByVal Value As String)
            _co_applicant_race_2 = Value
        End Set
    End Property

    Public Property co_applicant_race_3() As String
        Get
            Return _co_applicant_race_3
        End Get
        Set(ByVal Value As String)
            _co_applicant_race_3 = Value
        End Set
    End Property

    Public Property co_applicant_race_4() As String
        Get
            Return _co_applicant_race_4
        End Get
        Set(ByVal Value As String)
            _co_applicant_race_4 = Value
        End Set
    End Property

    Public Property co_applicant_race_5() As String
        Get
            Return _co_applicant_race_5
        End Get
        Set(ByVal Value As String)
            _co_applicant_race_5 = Value
        End Set
    End Property

    Public Property applicant_sex() As String
        Get
            Return _applicant_sex
        End Get
        Set(ByVal Value As String)
            _applicant_sex = Value
        End Set
    End Property

    Public Property co_applicant_sex() As String
        Get
            Return _co_applicant_sex
        End Get
        Set(ByVal Value As String)
            _co_applicant_sex = Value
        End Set
    End Property

    Public Property applicant_income() As String
        Get
            Return _applicant_income
        End Get
        Set(ByVal Value As String)
            _applicant_income = Value
        End Set
    End Property

    Public Property purchaser_type() As String
        Get
            Return _purchaser_type
        End Get
        Set(ByVal Value As String)
            _purchaser_type = Value
        End Set
    End Property

    Public Property denial_reason_1() As String
        Get
            Return _denial_reason_1
        End Get
        Set(ByVal Value As String)
            _denial_reason_1 = Value
        End Set
    End Property

    Public Property denial_reason_2() As String
        Get
            Return _denial_reason_2
        End Get
        Set(ByVal Value As String)
            _denial_reason_2 = Value
        End Set
    End Property

    Public Property denial_reason_3() As String
        Get
            Return _denial_reason_3
        End Get
        Set(ByVal Value As String)
            _denial_reason_3 = Value
        End Set
    End Property

    Public Property rate_spread() As String
        Get
            Return _rate_spread
        End Get
        Set(ByVal Value As String)
            _rate_spread = Value
        End Set
    End Property

    Public Property HOEPA_status() As String
        Get
            Return _HOEPA_status
        End Get
        Set(ByVal Value As String)
            _HOEPA_status = Value
        End Set
    End Property

    Public Property lien_status() As String
        Get
            Return _lien_status
        End Get
        Set(ByVal Value As String)
            _lien_status = Value
        End Set
    End Property

    Public Property edit_status() As String
        Get
            Return _edit_status
        End Get
        Set(ByVal Value As String)
            _edit_status = Value
        End Set
    End Property

    Public Property population() As String
        Get
            Return _population
        End Get
        Set(ByVal Value As String)
            _population = Value
        End Set
    End Property

    Public Property minority_population_percent() As String
        Get
            Return _minority_population_percent
        End Get
        Set(ByVal Value As String)
            _minority_population_percent = Value
        End Set
    End Property

    Public Property median_income() As String
        Get
            Return _median_income
        End Get
        Set(ByVal Value As String)
            _median_income = Value
        End Set
    End Property

    Public Property tract_msa_income_percent() As String
        Get
            Return _tract_msa_income_percent
        End Get
        Set(ByVal Value As String)
            _tract_msa_income_percent = Value
        End Set
    End Property

    Public Property owner_occ_units() As String
        Get
            Return _owner_occ_units
        End Get
        Set(ByVal Value As String)
            _owner_occ_units = Value
        End Set
    End Property

    Public Property owner_occ_1_to_4_family() As String
        Get
            Return _owner_occ_1_to_4_family
        End Get
        Set(ByVal Value As String)
            _owner_occ_1_to_4_family = Value
        End Set
    End Property

    Public Property app_date_pre_2004() As String
        Get
            Return _app_date_pre_2004
        End Get
        Set(ByVal Value As String)
            _app_date_pre_2004 = Value
        End Set
    End Property

End Class

''' <summary>
''' A typed wrapper over CollectionBase, so each member forwards to the base List and casts its
''' items to classLarRow.
''' </summary>
Public Class classLarRowCollection
    Inherits CollectionBase

    Public Sub Add(ByVal LarRow As classLarRow)
        List.Add(LarRow)
    End Sub

    Public Function Contains(ByVal LarRow As classLarRow) As Boolean
        Return List.Contains(LarRow)
    End Function

    Public Function IndexOf(ByVal LarRow As classLarRow) As Integer
        Return List.IndexOf(LarRow)
    End Function


    Default Public Property Item(ByVal intIndex As Integer) As classLarRow
        Get
            ' An index outside 0 to RowCount minus 1 raises the base collection's out-of-range
            ' exception; it does not return Nothing.
            Return CType(List.Item(intIndex), classLarRow)
        End Get
        Set(ByVal Value As classLarRow)
            List.Item(intIndex) = Value
        End Set
    End Property

    Public Sub ClearAllRows()
        List.Clear()
    End Sub

    Public Function RowCount() As Integer
        ' Gives the same value as the inherited Count property.
        Return List.Count
    End Function


    Sub DoSort()
        ' Sorts in place on InnerList with the key order set in classLarRowComparer.
        ' ArrayList.Sort is not stable, so rows whose four keys are all equal may swap places.
        InnerList.Sort(New classLarRowComparer())
    End Sub


End Class

''' <summary>
''' Orders rows ascending by state_code, then agycd, then respid, then sequence, and compares each
''' key as text.
''' </summary>
Public Class classLarRowComparer
    Implements System.Collections.IComparer


    Private Function CompareProperties(ByVal x As classLarRow, ByVal y As classLarRow) As Integer


        Dim intResult As Integer = 0
        ' The multiplier is fixed at 1, so every unequal result keeps its sign and the order is
        ' ascending. A value of -1 would reverse the whole sort.
        Dim intReverse As Integer = 0


        intReverse = 1

        If x Is Nothing Then
            intResult = -1 * intReverse
        ElseIf y Is Nothing Then
            intResult = 1 * intReverse
        ElseIf x.state_code < y.state_code Then
            intResult = -1 * intReverse
        ElseIf x.state_code > y.state_code Then
            intResult = 1 * intReverse
        ElseIf x.agycd < y.agycd Then
            intResult = -1 * intReverse
        ElseIf x.agycd > y.agycd Then
            intResult = 1 * intReverse
        ElseIf x.respid < y.respid Then
            intResult = -1 * intReverse
        ElseIf x.respid > y.respid Then
            intResult = 1 * intReverse
        ElseIf x.sequence < y.sequence Then
            intResult = -1 * intReverse
        ElseIf x.sequence > y.sequence Then
            intResult = 1 * intReverse
        Else
            ' All four keys match, so the rows count as equal.
            intResult = 0
        End If

        Return intResult

    End Function

    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare


        ' TypeOf Nothing Is classLarRow is False, so a Nothing argument is rejected here as well.
        ' Sorting a collection that holds Nothing or any other type therefore fails.
        If Not (TypeOf x Is classLarRow) Then Throw New ArgumentException("Unexpected Argument.  Arguments must be of Type classLarRow", "x")
        If Not (TypeOf y Is classLarRow) Then Throw New ArgumentException("Unexpected Argument.  Arguments must be of Type classLarRow", "y")

        Dim intResult As Integer = CompareProperties(CType(x, classLarRow), CType(y, classLarRow))


        Return intResult

    End Function
End Class

''' <summary>
''' Keeps the per-state and per-disc record counts for the current search. intStates and
''' intStateTotal are parallel arrays whose valid entries run from 0 to intUpperBound. intTotalDisks
''' is indexed by disc number minus 1.
''' </summary>
Public Class classLARUtility
    Public _classLARSearchParameters As New classLARSearchParameters
    Public _classAdvancedLARSearchParameters As New classAdvancedLARSearchParameters
    Public intTotalDisks() As Integer
    Public intStates() As Integer
    Public intStateTotal() As Integer
    Public intUpperBound As Integer


    Sub New()
        ' The disc array is sized once, here, from HMDARawData.intCDCount. It is not resized if
        ' that count changes later.
        InitializeCDCountArrays()
    End Sub


    Private Sub InitializeCDCountArrays()
        ReDim intTotalDisks(HMDARawData.intCDCount - 1)
    End Sub

    Private Sub InitializeRowCountArrays(ByVal intRowCount As Integer)
        ' ReDim takes an upper bound, so passing n creates n + 1 slots. Passing 0 makes one slot,
        ' and passing -1 makes empty arrays.
        ReDim intStates(intRowCount)
        ReDim intStateTotal(intRowCount)
    End Sub


    ''' <summary>
    ''' Zeroes the disc totals and the upper bound. It leaves intStates and intStateTotal as they
    ''' are, so later code has to rebuild them before reading them.
    ''' </summary>
    Public Sub ClearVariables()

        Dim intDiskCount As Integer

        For intDiskCount = 0 To HMDARawData.intCDCount - 1
            intTotalDisks(intDiskCount) = 0
        Next

        intUpperBound = 0

    End Sub

    ''' <summary>
    ''' Reads both sets of search parameters from the search form and resets the counters. It must
    ''' run before either count method, because both read the parameter fields set here.
    ''' </summary>
    Public Sub Initialize()

        Try
            Me._classLARSearchParameters = classReferenceManager._frmLarSearch._ucSearch.CreateLARSearchParameters

            ' The check runs before the advanced parameters are read, so a search with no main
            ' criteria fails without touching the advanced fields or the counters.
            If Me._classLARSearchParameters.HasMainCriteria = False Then
                Throw New Exception("You must select at least one main search criteria!")
            End If

            Me._classAdvancedLARSearchParameters = classReferenceManager._frmLarSearch._ucAdvancedSearch.CreateAdvancedLARSearchParameters

            ClearVariables()


        Catch ex As Exception

            ' Errors are passed back to the caller; this method does not report them itself.
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Returns the main-criteria record count already held on the search form. As a side effect it
    ''' builds the list of states to search, each state's count, and each disc's total, which
    ''' RetrieveRecordCountWithAdvancedCriteria reads next.
    ''' </summary>
    Public Function RetrieveRecordCountWithMainCriteria() As Integer

        Dim intTempCDRegionCode As Integer
        Dim intTotalCount As Integer
        Dim intCDRegionCode As Integer
        Dim dsStates As DataSet
        Dim dvStates As DataView
        Dim intNumRows As Integer
        Dim intCount As Integer
        Dim intcdnumber As Integer

        Dim _frmDisplayMessage As frmDisplayMessage = Nothing

        Try

            _frmDisplayMessage = New frmDisplayMessage()
            _frmDisplayMessage.ShowInTaskbar = False
            ' The wait form is shown before any query runs and is closed in the Finally block,
            ' whether the method succeeds or fails.
            Me.DisplayMessageForm(_frmDisplayMessage)


            intTotalCount = classReferenceManager._frmLarSearch.intMainCriteriaRecordCount

            If _classAdvancedLARSearchParameters.blnHasAdvanced = False Then
            Else
                ' Only when advanced criteria are present does the label show the main-criteria
                ' count as a maximum.
                classReferenceManager._frmLarSearch.lblMaxCount.Text = "Maximum Record Count: " & classReferenceManager._frmLarSearch.intMainCriteriaRecordCount
            End If

            ' With a single state selected, that state's count is the whole total, so no per-state
            ' query is needed. intUpperBound stays 0 from ClearVariables, which matches the one
            ' slot created below.
            If _classLARSearchParameters.blnState = True Then

                InitializeRowCountArrays(0)

                intStates(0) = _classLARSearchParameters.intState
                intStateTotal(0) = intTotalCount

                intTempCDRegionCode = GetRegionCode(_classLARSearchParameters.intState)
                ' Region codes are used as 1-based disc numbers, so code 1 goes into slot 0.
                intTotalDisks(intTempCDRegionCode - 1) = intTotalDisks(intTempCDRegionCode - 1) + intTotalCount

            Else


                ' With no single state selected, every state that matches the main criteria is
                ' listed, together with its state code and region code.
                dsStates = classDBManager.RetrieveStateList(_classLARSearchParameters)

                ' The PMIC build orders states by state code only and ignores disc
                ' regions.
                If strAppName = "PMIC" Then
                    dvStates = New DataView(dsStates.Tables(0))
                    dvStates.Sort = "computed_state_code"
                Else

                    intcdnumber = GetCDNumber()

                    If intcdnumber > 0 Then
                        ' The computed column is 1 for states on the disc found by GetCDNumber and
                        ' 100 for all others, so that disc's states sort first. For example, with
                        ' disc 2 found and regions 1, 2 and 3, the states of region 2 come first,
                        ' then those of regions 1 and 3, each group ordered by state code.
                        dsStates.Tables(0).Columns.Add("sort_by_current_cd_region_code", System.Type.GetType("System.Int32"), "IIF(computed_region_code = " & intcdnumber.ToString & ", 1, 100)")
                        dvStates = New DataView(dsStates.Tables(0))
                        dvStates.Sort = "sort_by_current_cd_region_code ,computed_region_code, computed_state_code "

                    Else
                        dvStates = New DataView(dsStates.Tables(0))
                        dvStates.Sort = "computed_region_code, computed_state_code"
                    End If


                End If


                intNumRows = dvStates.Count

                ' Passing the row count minus 1 gives exactly one slot per listed state. With no
                ' rows the arrays are empty and the loop below does not run.
                InitializeRowCountArrays(intNumRows - 1)


                For intCount = 0 To intNumRows - 1

                    intStates(intCount) = Convert.ToInt32(dvStates.Item(intCount).Item("computed_state_code"))
                    intCDRegionCode = Convert.ToInt32(dvStates.Item(intCount).Item("computed_region_code"))

                    ' Runs one count query per state, so a search across many states makes that
                    ' many database calls. Each result is also added to its region's disc total.
                    intStateTotal(intCount) = classDBManager.RetrieveRecordCountByState(_classLARSearchParameters, intStates(intCount))
                    intTotalDisks(intCDRegionCode - 1) = intTotalDisks(intCDRegionCode - 1) + intStateTotal(intCount)
                Next

                ' With no states listed this becomes -1, and loops up to intUpperBound then do
                ' nothing.
                intUpperBound = intNumRows - 1

            End If


            ' This is the form's total, not a sum of intStateTotal, so the two can differ.
            Return intTotalCount


        Catch ex As Exception

            Throw ex

        Finally

            If Not _frmDisplayMessage Is Nothing Then
                If _frmDisplayMessage.Visible Then
                    _frmDisplayMessage.Close()
                    ' DoEvents lets the close be processed at once, so the wait form does not stay
                    ' on screen while the caller goes on.
                    System.Windows.Forms.Application.DoEvents()
                End If

            End If

        End Try


    End Function

    ''' <summary>
    ''' Recounts with the advanced criteria added. It needs the intStates array built by
    ''' RetrieveRecordCountWithMainCriteria, because calling GetUpperBound on an unset array throws.
    ''' It returns the new total, or -1 if any per-state query returns -1.
    ''' </summary>
    Public Function RetrieveRecordCountWithAdvancedCriteria() As Integer

        Dim intTotalCount As Integer
        Dim intRowCounter As Integer
        Dim intCurrentState As Integer
        Dim intCurrentDisk As Integer
        Dim intTempCount As Integer
        Dim intTempState As Integer
        Dim intTempDiskIndex As Integer
        Dim intDiskCount As Integer
        Dim intTempStates() As Integer
        Dim paramObject As classParamObject
        Dim _frmDisplayMessage As frmDisplayMessage = Nothing

        Try
            _frmDisplayMessage = New frmDisplayMessage()
            _frmDisplayMessage.ShowInTaskbar = False
            Me.DisplayMessageForm(_frmDisplayMessage)


            ' The upper bound comes from the array's length, not the stored intUpperBound, so
            ' every slot of the current intStates array is visited.
            intUpperBound = intStates.GetUpperBound(0)

            ' Old totals are cleared because the loop below writes the matching states into the
            ' front of the arrays and leaves the remaining slots at zero.
            For intRowCounter = 0 To intUpperBound
                intStateTotal(intRowCounter) = 0
            Next


            For intDiskCount = 0 To intCDCount - 1
                intTotalDisks(intDiskCount) = 0
            Next

            ' The new state list has the same length as the old one and is filled from index 0 as
            ' states with matches are found.
            ReDim intTempStates(intUpperBound)


            paramObject = New classParamObject

            paramObject.MainCriteria = _classLARSearchParameters
            paramObject.AdvCriteria = _classAdvancedLARSearchParameters


            ' In the PMIC build with no location criterion, one query gives the whole count. The
            ' per-state arrays and intStates are then left with their zeroed totals and old
            ' states.
            If strAppName = "PMIC" And _classLARSearchParameters.blnLocation = False Then
                intTotalCount = classDBManager.RetrieveCountForAdvancedCriteria(paramObject)
            Else

                For intRowCounter = 0 To intUpperBound

                    intCurrentState = intStates(intRowCounter)
                    intCurrentDisk = GetRegionCode(intCurrentState)

                    paramObject.intState = intCurrentState
                    paramObject.intDisk = intCurrentDisk

                    intTempCount = classDBManager.RetrieveCountForAdvancedCriteria(paramObject)

                    ' A -1 from the database layer stops the method at once. The arrays may be
                    ' left partly rewritten, but the Finally block still closes the wait form.
                    If intTempCount = -1 Then
                        Return -1
                    Else

                        ' Only states with at least one match are kept, and intTempState is the
                        ' next free slot. For example, states 6, 12 and 48 with counts 5, 0 and 7
                        ' give intStates 6, 48, 0; intStateTotal 5, 7, 0; intUpperBound 1; and a
                        ' total of 12.
                        If intTempCount > 0 Then
                            intTempStates(intTempState) = intCurrentState
                            intStateTotal(intTempState) = intTempCount

                            intTotalCount = intTotalCount + intStateTotal(intTempState)

                            intTempDiskIndex = intCurrentDisk - 1

                            ' Each kept state's count is also added to its disc's total, using the
                            ' same 1-based-to-index step as the main count.
                            intTotalDisks(intTempDiskIndex) = intTotalDisks(intTempDiskIndex) + intStateTotal(intTempState)

                            intTempState = intTempState + 1
                        End If


                    End If

                Next

                ' This is -1 when no state matched, so later loops up to intUpperBound skip all
                ' states.
                intUpperBound = intTempState - 1

                ' From here on, intStates holds only the states that had matches. Later reads must
                ' stop at intUpperBound, because the slots after it hold 0.
                intStates = intTempStates

            End If

            Return intTotalCount

        Catch ex As Exception

            Throw ex

        Finally

            If Not _frmDisplayMessage Is Nothing Then
                If _frmDisplayMessage.Visible Then
                    _frmDisplayMessage.Close()
                    System.Windows.Forms.Application.DoEvents()
                End If

            End If

        End Try

    End Function

    ''' <summary>
    ''' "RETRIEVE" and "EXPORT" each get their own message. Any other value, including a different
    ''' letter case, shows the snapshot message.
    ''' </summary>
    Public Sub DisplayCancelMessage(ByVal strOperationType As String)
        If strOperationType = "RETRIEVE" Then
            System.Windows.Forms.MessageBox.Show("Processing stopped by the user!", strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf strOperationType = "EXPORT" Then
            System.Windows.Forms.MessageBox.Show("Export canceled by the user!", strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            System.Windows.Forms.MessageBox.Show("Snapshot canceled by the user!", strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Public Function GetCDNumber() As Integer
        Dim intDiskCount As Integer


        If strAppName = "PMIC" Then
            Return 0
        End If


        ' The first disc number, from 1 to intCDCount, whose database file exists wins. A
        ' return of 0 means no disc file was found, or that this is the PMIC build.
        For intDiskCount = 1 To intCDCount
            ' Disc numbers double as indexes into strSDFFile, so that array is read from index 1
            ' through intCDCount.
            If System.IO.File.Exists(strSDFFile(intDiskCount)) = True Then
                Return intDiskCount
            End If
        Next


        Return 0

    End Function

    ''' <summary>
    ''' The wait form is made an owned form of the main frame so it stays above the frame. Its text
    ''' is set after Show so the new form displays it.
    ''' </summary>
    Public Sub DisplayMessageForm(ByVal _frmDisplayMessage As frmDisplayMessage)

        classReferenceManager._frmFrame.AddOwnedForm(_frmDisplayMessage)
        _frmDisplayMessage.Show()
        _frmDisplayMessage.BringToFront()
        _frmDisplayMessage.UpdateDisplayForm("", "Counting total number of LAR Records...", "This may take several minutes depending on your selection")

    End Sub

    Public Shared Sub DisplayNoMatchingRecordWarning()
        MessageBox.Show("Your selection criteria did not find any matching records!", "No Records Found!", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Asks for confirmation when the record count is more than intWarningCount. It returns -1 if
    ''' the user cancels and 1 in every other case. A limit of 0 or less turns the check off. For
    ''' example, with a limit of 5000, a count of 5000 passes without a prompt and 5001 prompts.
    ''' </summary>
    Public Shared Function DisplayRecordCountWarning(ByVal _lngTotalRecords As Long, ByVal strDisplayType As String) As Integer

        Dim strMessage As String

        Const RETURN_CANCEL As Integer = -1
        Const RETURN_OK As Integer = 1

        If intWarningCount > 0 And _lngTotalRecords > intWarningCount Then
            ' The type is matched without regard to case. Anything other than "RETRIEVE" gets the
            ' export wording.
            If strDisplayType.ToUpper() = "RETRIEVE" Then
                strMessage = "You are about to display more than " & intWarningCount.ToString & " LAR records." & vbCr & vbCrLf & _
                "Press OK to display the records or cancel to return to the previous screen."
            Else
                strMessage = "You are about to export more than " & intWarningCount.ToString & " LAR records." & vbCr & vbCrLf & _
                "Press OK to export the records or cancel to stop the export"
            End If

            If MessageBox.Show(strMessage, "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Cancel Then
                Return RETURN_CANCEL
            End If
        End If

        Return RETURN_OK

    End Function

    ''' <summary>
    ''' Estimates the output size in KB from the record count and the file type, then compares it
    ''' with the free space on the drive. It returns 1 to go on and -1 to stop. An unknown file type
    ''' stops with a message before the disk is checked.
    ''' </summary>
    Public Function CheckDiskSpace(ByVal strDrive As String, ByVal strFileType As String, ByVal lngTotalRecords As Long) As Integer

        Dim lngDiskSpace As Long
        Dim lngFreeDiskSpace As Long
        Dim lngRequiredDiskSpace As Long
        Dim strFileExtension As String

        Const RETURN_CANCEL As Integer = -1
        Const RETURN_OK As Integer = 1

        Try


            strFileExtension = strFileType.ToUpper

            If strFileExtension = "TXT" Then
                ' Text and CSV output are estimated at 174 bytes per record, and DAT at 125. The
                ' figure is divided by 1000 and rounded up. For example, 10,000 TXT records give
                ' 1,740 KB, and 1,001 DAT records give 125.125, which rounds up to 126 KB.
                lngRequiredDiskSpace = Math.Ceiling((lngTotalRecords * 174) / 1000)
            ElseIf strFileExtension = "CSV" Then
                lngRequiredDiskSpace = Math.Ceiling((lngTotalRecords * 174) / 1000)
            ElseIf strFileExtension = "DAT" Then
                lngRequiredDiskSpace = Math.Ceiling((lngTotalRecords * 125) / 1000)
            Else
                System.Windows.Forms.MessageBox.Show("Invalid File Extention.", strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return RETURN_CANCEL
            End If

            ' GetDiskSpace fills the total and free values through its by-reference arguments.
            ' They are compared in the same KB units as the estimate.
            GetDiskSpace(strDrive, lngDiskSpace, lngFreeDiskSpace)

            If lngRequiredDiskSpace > lngFreeDiskSpace Then
                ' The format "0,000" adds thousands separators, so 1740 shows as "1,740".
                System.Windows.Forms.MessageBox.Show("There is not enough free disk space on drive '" & strDrive & "'" & vbCr & vbCrLf & _
                    "Total Disk Space: " & Format(lngDiskSpace, "0,000").ToString & " kb" & vbCr & vbCrLf & _
                    "Available Free Disk Space: " & Format(lngFreeDiskSpace, "0,000").ToString & " kb" & vbCr & vbCrLf & _
                    "Required Disk Space: " & Format(lngRequiredDiskSpace, "0,000") & " kb", _
                    "Insufficient Disk Space", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return RETURN_CANCEL
            End If

            Return RETURN_OK


        Catch ex As Exception

            ' Any failure, including a Nothing file type, is logged as a warning, and the user
            ' decides whether to go on. If the failure came before the estimate was computed, the
            ' prompt shows 0 KB required.
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, False)

            If System.Windows.Forms.MessageBox.Show(intProductYear & " Raw Data was unable to determine the available disk space.  The current operation requires " & _
                lngRequiredDiskSpace.ToString & " KB of disk space on drive " & strDrive & _
                ".  Please verify that you have the required disk space before continuing. Do you want to continue?", _
                strAppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                Return RETURN_OK
            Else
                Return RETURN_CANCEL
            End If

        End Try

    End Function


    ''' <summary>
    ''' Creates a new progress form each time and stores it in the shared reference, replacing any
    ''' earlier one. It is owned by the main frame and shown without blocking.
    ''' </summary>
    Public Shared Sub OpenProgressBar(ByVal intMaximum As Integer, ByVal strOperationType As String, ByVal strProgressTitle As String)
        classReferenceManager._frmProgress = New frmProgress
        classReferenceManager._frmFrame.AddOwnedForm(classReferenceManager._frmProgress)
        classReferenceManager._frmProgress.Text = strProgressTitle
        classReferenceManager._frmProgress.OperationType = strOperationType
        classReferenceManager._frmProgress.SetMaximum(intMaximum)
        classReferenceManager._frmProgress.Show()

    End Sub

End Class

''' <summary>
''' Remembers the last selected index of each main-criteria combo box. -1 means no selection was
''' recorded.
''' </summary>
Public Class classMainCriteriaPreviousValue


    Private _intRIDIndex As Integer = -1
    Private _intInstNameIndex As Integer = -1
    Private _intStateIndex As Integer = -1
    Private _intMSAIndex As Integer = -1
    Private _intCountyIndex As Integer = -1


    Public Property intRIDIndex() As Integer
        Get
            Return _intRIDIndex
        End Get
        Set(ByVal Value As Integer)
            _intRIDIndex = Value
        End Set
    End Property


    Public Property intInstNameIndex() As Integer
        Get
            Return _intInstNameIndex
        End Get
        Set(ByVal Value As Integer)
            _intInstNameIndex = Value
        End Set
    End Property


    Public Property intStateIndex() As Integer
        Get
            Return _intStateIndex
        End Get
        Set(ByVal Value As Integer)
            _intStateIndex = Value
        End Set
    End Property


    Public Property intMSAIndex() As Integer
        Get
            Return _intMSAIndex
        End Get
        Set(ByVal Value As Integer)
            _intMSAIndex = Value
        End Set
    End Property


    Public Property intCountyIndex() As Integer
        Get
            Return _intCountyIndex
        End Get
        Set(ByVal Value As Integer)
            _intCountyIndex = Value
        End Set
    End Property


    ''' <summary>
    ''' Looks up the stored index by combo box name, with exact matching. An unknown name returns
    ''' -1, the same value as "nothing selected".
    ''' </summary>
    Public Function GetIndex(ByVal strComboBoxName As String) As Integer

        Select Case strComboBoxName
            Case "cbxInstName"
                Return _intInstNameIndex
            Case "cbxRID"
                Return _intRIDIndex
            Case "cbxState"
                Return _intStateIndex
            Case "cbxMSA"
                Return _intMSAIndex
            Case "cbxCounty"
                Return _intCountyIndex
            Case Else
                Return -1
        End Select

    End Function


    ''' <summary>
    ''' An unknown combo box name is ignored, so nothing is stored for it.
    ''' </summary>
    Public Sub SetIndex(ByVal strComboBoxName As String, ByVal intIndex As Integer)

        Select Case strComboBoxName
            Case "cbxInstName"
                _intInstNameIndex = intIndex
            Case "cbxRID"
                _intRIDIndex = intIndex
            Case "cbxState"
                _intStateIndex = intIndex
            Case "cbxMSA"
                _intMSAIndex = intIndex
            Case "cbxCounty"
                _intCountyIndex = intIndex
        End Select

    End Sub

    Public Sub ResetMainCriteriaIndexes()
        ' Clearing all indexes also clears both institution indexes, through the shared helper.
        ResetInstitutionIndexes()
        _intStateIndex = -1
        _intMSAIndex = -1
        _intCountyIndex = -1
    End Sub


    Public Sub ResetInstitutionIndexes()
        _intRIDIndex = -1
        _intInstNameIndex = -1
    End Sub

End Class

''' <summary>
''' Carries the criteria and the per-call state, disc and output settings in one object, so the
''' database layer gets them from a single argument. RetrieveCountForAdvancedCriteria reads the
''' criteria plus the intState and intDisk values that are reset for each state.
''' </summary>
Public Class classParamObject

    Private _MainCriteria As classLARSearchParameters
    Private _AdvCriteria As classAdvancedLARSearchParameters
    Private _intDisk As Integer
    Private _intState As Integer
    Private _intAgencyCode As Integer
    Private _intTotalRecords As Integer
    Private _strFilePath As String = ""
    Private _strFileType As String = ""
    Private _strOperationType As String = ""
    Private _strDataSourceType As String = ""
    ''' <summary>
    ''' The writer is only stored here. Opening, flushing and closing it are left to the code that
    ''' sets it.
    ''' </summary>
    Private _FileHandle As IO.StreamWriter
    ''' <summary>
    ''' This array has no initial size and stays Nothing until a caller assigns one.
    ''' </summary>
    Public intTotalDisks() As Integer


    Public Property MainCriteria() As classLARSearchParameters
        Get
            Return _MainCriteria
        End Get
        Set(ByVal Value As classLARSearchParameters)
            _MainCriteria = Value
        End Set
    End Property


    Public Property AdvCriteria() As classAdvancedLARSearchParameters
        Get
            Return _AdvCriteria
        End Get
        Set(ByVal Value As classAdvancedLARSearchParameters)
            _AdvCriteria = Value
        End Set
    End Property

    Public Property intDisk() As Integer
        Get
            Return _intDisk
        End Get
        Set(ByVal Value As Integer)
            _intDisk = Value
        End Set
    End Property

    Public Property intState() As Integer
        Get
            Return _intState
        End Get
        Set(ByVal Value As Integer)
            _intState = Value
        End Set
    End Property

    Public Property intAgencyCode() As Integer
        Get
            Return _intAgencyCode
        End Get
        Set(ByVal Value As Integer)
            _intAgencyCode = Value
        End Set
    End Property

    Public Property intTotalRecords() As Integer
        Get
            Return _intTotalRecords
        End Get
        Set(ByVal Value As Integer)
            _intTotalRecords = Value
        End Set
    End Property

    Public Property strFilePath() As String
        Get
            Return _strFilePath
        End Get
        Set(ByVal Value As String)
            _strFilePath = Value
        End Set
    End Property

    Public Property strFileType() As String
        Get
            Return _strFileType
        End Get
        Set(ByVal Value As String)
            _strFileType = Value
        End Set
    End Property

    Public Property strOperationType() As String
        Get
            Return _strOperationType
        End Get
        Set(ByVal Value As String)
            _strOperationType = Value
        End Set
    End Property

    Public Property FileHandle() As IO.StreamWriter
        Get
            Return _FileHandle
        End Get
        Set(ByVal Value As IO.StreamWriter)
            _FileHandle = Value
        End Set
    End Property


    Public Property strDataSourceType() As String
        Get
            Return _strDataSourceType
        End Get
        Set(ByVal Value As String)
            _strDataSourceType = Value
        End Set
    End Property

End Class
