''' <summary>
''' Loads LAR records into the search form's grid, either state by state from the disk-based source
''' or in one query from a snapshot database, and reports totals, progress and completion status on
''' the form. DisplayLAR is the entry point: it hands off to RetrieveFromSnapShot when the form's
''' snapshot flag is set, otherwise it counts matches, warns on zero or large counts, opens a
''' progress bar and calls classDBManager.RetrieveLAR. Both paths call Initialize first and share
''' intCurrentTotal, blnProgressCancel and blnRetrieveComplete, which are public so other code can
''' read or change them during a retrieval. Both restore cursor, controls and focus in their Finally
''' blocks on every exit.
''' </summary>
Public Class classDisplayLAR

    Dim _intCurrentTotal As Integer
    ''' <summary>
    ''' Sized to HMDARawData.intCDCount by the constructor and zeroed by Initialize before each
    ''' retrieval.
    ''' </summary>
    Public intCurrentDisks() As Integer
    ''' <summary>
    ''' Set True by Initialize and only ever lowered afterwards, either by MaxDisplayReached or when
    ''' a cancel is seen after retrieval ends.
    ''' </summary>
    Public blnRetrieveComplete As Boolean
    Public _classLARUtility As New classLARUtility
    ''' <summary>
    ''' Matching-record count from the most recent count query; an advanced-criteria count of -1
    ''' means the count was cancelled.
    ''' </summary>
    Private intTotalRecords As Integer

    ''' <summary>
    ''' Set True when RetrieveLAR returns -1; the state loop also checks it after each state, so a
    ''' True value set through the public property stops the loop before the next state.
    ''' </summary>
    Private _blnProgressCancel As Boolean = False

    Public Property intCurrentTotal() As Integer
        Get
            Return _intCurrentTotal
        End Get
        Set(ByVal value As Integer)
            _intCurrentTotal = value
        End Set
    End Property


    Public Property blnProgressCancel() As Boolean
        Get
            Return _blnProgressCancel
        End Get
        Set(ByVal value As Boolean)
            _blnProgressCancel = value
        End Set
    End Property

    ''' <summary>
    ''' HMDARawData.intCDCount must already be set, because the array is sized only here and
    ''' Initialize indexes it up to intCDCount - 1.
    ''' </summary>
    Public Sub New()

        InitializeCDCountArrays()

    End Sub

    Private Sub InitializeCDCountArrays()
        ' Upper bound is intCDCount - 1, so a count of 3 gives indices 0 to 2, and a count of 0
        ' gives an empty array.
        ReDim intCurrentDisks(HMDARawData.intCDCount - 1)
    End Sub

    ''' <summary>
    ''' Clears per-retrieval state so counts, flags and the cancel status from a previous run do not
    ''' carry into the next one; both retrieval paths call it before any count query.
    ''' </summary>
    Public Sub Initialize()
        Dim i As Integer
        For i = 0 To HMDARawData.intCDCount - 1
            intCurrentDisks(i) = 0
        Next
        blnRetrieveComplete = True
        _intCurrentTotal = 0
        _classLARUtility.Initialize()

        _blnProgressCancel = False
        intTotalRecords = 0
    End Sub

    ''' <summary>
    ''' Disk-based retrieval: the count query picks the total, then records are fetched either in
    ''' one call or per state until done, cancelled or the display limit is hit, and every exit path
    ''' ends at ExitSub or in Finally.
    ''' </summary>
    Public Sub DisplayLAR()

        Dim i As Integer
        Dim intDisk As Integer
        Dim intState As Integer
        Dim _classParamObject As classParamObject
        Dim intTotalRows As Integer

        Try

            ' ::::::::::::::::::::::::::::: INITIALIZE VARIABLES :::::::::::::::::::::

            classReferenceManager._frmLarSearch.blnSuppressCMPositionChanged = True


            ' Exit Sub inside Try still runs this method's Finally, so cursor, controls and focus
            ' are set again after the snapshot path has done its own cleanup.
            If classReferenceManager._frmLarSearch.blnSnapShot Then
                RetrieveFromSnapShot()
                Exit Sub
            End If


            ' A zero limit would stop the state loop before its first state, so it is rejected
            ' before any query runs.
            If HMDARawData.intMaxDisplayCount = 0 Then
                MessageBox.Show("The maximum number of records to display is set to zero.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            classReferenceManager._frmLarSearch.SetControls(False)

            HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)

            ' Must run before the count queries, because it resets the utility whose criteria and
            ' counts they use.
            Initialize()

            classReferenceManager._frmLarSearch.ClearLARRecords()
            classReferenceManager._frmLarSearch.ResetStatusLabels()
            ' The main-criteria count is the total unless advanced criteria exist, in which case
            ' it is replaced below.
            intTotalRecords = _classLARUtility.RetrieveRecordCountWithMainCriteria()

            classReferenceManager._frmLarSearch.ResetDataGrid()

            ' :::::::::::::::::::: RETRIEVE  LAR RECORDS ADV CRITERIA :::::::::::::::::::::::::
            If _classLARUtility._classAdvancedLARSearchParameters.blnHasAdvanced Then
                ' A return of -1 means the user cancelled the count, which is reported as a
                ' cancelled retrieval instead of a no-match warning.
                intTotalRecords = _classLARUtility.RetrieveRecordCountWithAdvancedCriteria()

                If intTotalRecords = -1 Then
                    _classLARUtility.DisplayCancelMessage("RETRIEVE")
                    Exit Sub
                End If

            End If
            classReferenceManager._frmLarSearch.lblTotalCount.Text = "Total Record Count: " & intTotalRecords.ToString()

            ' Covers both zero matches and any other negative count left by the main-criteria
            ' query.
            If intTotalRecords <= 0 Then
                classLARUtility.DisplayNoMatchingRecordWarning()
                Exit Sub
            End If
            '---------------------display record count warning-------------
            If classLARUtility.DisplayRecordCountWarning(intTotalRecords, "RETRIEVE") = -1 Then
                Exit Sub
            End If

            ' Lets the form repaint after the dialogs before the long retrieval starts.
            System.Windows.Forms.Application.DoEvents()


            ' One parameter object is built once; the state loop below overwrites its state, disk
            ' and record-count fields on every pass.
            _classParamObject = New classParamObject()
            _classParamObject.MainCriteria = _classLARUtility._classLARSearchParameters
            _classParamObject.AdvCriteria = _classLARUtility._classAdvancedLARSearchParameters
            _classParamObject.intTotalRecords = intTotalRecords
            _classParamObject.intTotalDisks = _classLARUtility.intTotalDisks
            _classParamObject.strOperationType = "RETRIEVE"
            _classParamObject.strDataSourceType = "DISK"

            classLARUtility.OpenProgressBar(intTotalRecords, "RETRIEVE", "Retrieving LAR Data")

            ' ::::::::::::: RETRIEVE LAR RECORDS :::::::::::::::::::::::::::::::

            If HMDARawData.strAppName = "PMIC" And Not _classLARUtility._classLARSearchParameters.blnLocation Then
                ' For the PMIC application without location criteria, a single RetrieveLAR call
                ' covers all records, and a -1 return is treated as a cancel.
                classReferenceManager._frmProgress.Progress(0, "Preparing query.  Please wait . . . . . ")

                If classDBManager.RetrieveLAR(_classParamObject) = -1 Then
                    _blnProgressCancel = True
                    GoTo ExitSub
                End If
            Else
                classReferenceManager._frmProgress.Progress(0, "Retrieving record " & intCurrentTotal & " of " & intTotalRecords.ToString())
                ' Each state in intStates maps to a disk via its region code, and intTotalRecords
                ' is replaced by that state's own count; once intCurrentTotal reaches
                ' intMaxDisplayCount, for example 5000 of a limit of 5000, the remaining states
                ' are skipped.
                For i = 0 To _classLARUtility.intUpperBound

                    intState = _classLARUtility.intStates(i)
                    intDisk = HMDARawData.GetRegionCode(intState)

                    _classParamObject.intState = intState
                    _classParamObject.intDisk = intDisk
                    _classParamObject.intTotalRecords = _classLARUtility.intStateTotal(i)

                    If intCurrentTotal >= HMDARawData.intMaxDisplayCount Then
                        GoTo ExitSub
                    End If

                    If classDBManager.RetrieveLAR(_classParamObject) = -1 Then
                        _blnProgressCancel = True
                        GoTo ExitSub
                    End If

                    If _blnProgressCancel Then
                        GoTo ExitSub
                    End If

                Next
            End If


' Every route out of the retrieval lands here, so sorting and refreshing run whether it finished,
' hit the limit or was cancelled.
ExitSub:

            classReferenceManager._frmLarSearch.LarRowCollection.DoSort()
            classReferenceManager._frmLarSearch.dgLAR.Refresh()


            ' Only lowers the flag, so a False value already set by MaxDisplayReached is kept even
            ' when no cancel happened.
            If blnRetrieveComplete Then
                blnRetrieveComplete = Not _blnProgressCancel
            End If

            If Not _blnProgressCancel Then
                classReferenceManager._frmLarSearch.lblStatus.Text = "Status: Processing Complete"
            Else
                classReferenceManager._frmLarSearch.lblStatus.Text = "Status: Processing Incomplete"
            End If

            ' The displayed count comes from the grid and can be below the total when the limit or
            ' a cancel cut the retrieval short.
            intTotalRows = classReferenceManager._frmLarSearch.GetDataGridRecordCount()
            classReferenceManager._frmLarSearch.lblRetrieved.Text = "Records displayed: " & intTotalRows

            classReferenceManager._frmProgress.Close()

            System.Windows.Forms.Application.DoEvents()

            ' With suppression lifted, calling the row-enter handler with Nothing loads the detail
            ' view for the current row; with no rows the detail tab and printing are turned off.
            If intTotalRows > 0 Then
                classReferenceManager._frmLarSearch.blnSuppressCMPositionChanged = False
                classReferenceManager._frmLarSearch.dgLAR_RowEnter(Nothing, Nothing)
                classReferenceManager._frmLarSearch.TabPageDetail.TabEnabled = True
                classReferenceManager._frmFrame.EnablePrint(True)
            Else
                classReferenceManager._frmLarSearch.TabPageDetail.TabEnabled = False
                classReferenceManager._frmFrame.EnablePrint(False)
            End If

            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ' Errors are logged and shown with WARNING severity, and Finally still restores the
            ' screen.
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally

            ' Runs on every exit, including the early Exit Sub paths, so the wait cursor and
            ' disabled controls never stay in place.
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)

            If (classReferenceManager._frmProgress IsNot Nothing) Then
                If classReferenceManager._frmProgress.Visible Then
                    classReferenceManager._frmProgress.Close()
                End If
            End If

            classReferenceManager._frmLarSearch.SetControls(True)
            classReferenceManager._frmFrame.Activate()
            ' Suppression is held while the grid takes focus so the focus change does not trigger
            ' position-changed handling, then released.
            classReferenceManager._frmLarSearch.blnSuppressCMPositionChanged = True
            classReferenceManager._frmLarSearch.SetDataGridFocus()
            classReferenceManager._frmLarSearch.blnSuppressCMPositionChanged = False
            classReferenceManager._frmLarSearch.TabPageSearch.Focus()

            System.Windows.Forms.Application.DoEvents()

        End Try

    End Sub

    ''' <summary>
    ''' Snapshot retrieval: counts and fetches from the snapshot file in one query, with the same
    ''' checks and screen restoration as the disk path.
    ''' </summary>
    Public Sub RetrieveFromSnapShot()

        '-------------Display Message---------------


        Dim _frmDisplayMessage As New frmDisplayMessage


        Try

            ' ::::::::::::: INITIALIZE COMPONENTS :::::::::::::

            If HMDARawData.intMaxDisplayCount = 0 Then
                MessageBox.Show("The maximum number of records to display is set to zero.", HMDARawData.strAppTitle, MessageBoxButtons.OK, _
                                 MessageBoxIcon.Warning)
                Exit Sub
            End If


            classReferenceManager._frmLarSearch.blnSuppressCMPositionChanged = True

            classReferenceManager._frmLarSearch.SetControls(False)

            HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)

            Initialize()
            classReferenceManager._frmLarSearch.ResetStatusLabels()
            ' Taken before the snapshot connection is opened and kept as the total unless advanced
            ' criteria replace it.
            intTotalRecords = _classLARUtility.RetrieveRecordCountWithMainCriteria()


            classReferenceManager._frmLarSearch.ClearLARRecords()

            classReferenceManager._frmLarSearch.ResetDataGrid()

            Try
                ' If the snapshot file cannot be opened, the error is logged, the user is told to
                ' use the source database, snapshot state on the form is cleared and the method
                ' exits; the outer Finally still restores the screen.
                classDBManager.InitializeSqlCeConnectionObjectSnapShot(classReferenceManager._classSnapshot.strSnapshotFilePath)

            Catch ex As Exception
                classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)

                MessageBox.Show("Error Retrieving from snapshot database.  Please retry to retrieve from the source database!", HMDARawData.strAppTitle)


                classReferenceManager._frmLarSearch.ClearAllSnapShotVariables()

                Exit Sub
            End Try

            Dim i As Integer
            ' Disk totals are zeroed before the array is handed to the snapshot query through the
            ' parameter object.
            For i = 0 To HMDARawData.intCDCount - 1
                _classLARUtility.intTotalDisks(i) = 0
            Next


            ' :::::::::::: RETRIEVE RECORD COUNT WITH ADV CRITERIA:::::::::::::
            If _classLARUtility._classAdvancedLARSearchParameters.blnHasAdvanced Then
                ' The message form stays up only during the advanced count; if the count throws,
                ' Finally closes it.
                _classLARUtility.DisplayMessageForm(_frmDisplayMessage)
                intTotalRecords = classDBManager.RetrieveCountForAdvancedCriteriaFromSnapShot(_classLARUtility._classLARSearchParameters, _
                                                                                              _classLARUtility._classAdvancedLARSearchParameters)

                _frmDisplayMessage.Close()
            End If

            classReferenceManager._frmLarSearch.lblTotalCount.Text = "Total Record Count: " & intTotalRecords

            If intTotalRecords <= 0 Then
                classLARUtility.DisplayNoMatchingRecordWarning()
                Exit Sub
            End If
            '---------------------display record count warning-------------
            If classLARUtility.DisplayRecordCountWarning(intTotalRecords, "RETRIEVE") = -1 Then
                Exit Sub

            End If

            System.Windows.Forms.Application.DoEvents()

            classLARUtility.OpenProgressBar(intTotalRecords, "RETRIEVE", "Retrieving LAR Data")
            classReferenceManager._frmLarSearch.lblTotalCount.Text = "Total Record Count: " & intTotalRecords

            ' ::::::::::::: RETRIEVE LAR RECORDS :::::::::::::::::::::::::::::::
            classReferenceManager._frmProgress.Progress(0, "Preparing query.  Please wait . . . . . ")
            Dim _classParamObject As New classParamObject
            _classParamObject.MainCriteria = _classLARUtility._classLARSearchParameters
            _classParamObject.AdvCriteria = _classLARUtility._classAdvancedLARSearchParameters
            _classParamObject.intTotalRecords = intTotalRecords
            _classParamObject.strOperationType = "RETRIEVE"
            _classParamObject.strDataSourceType = "SNAPSHOT"
            _classParamObject.intTotalDisks = _classLARUtility.intTotalDisks
            ' Cancel status for this path comes only from blnProgressCancel, since no return value
            ' is checked.
            classDBManager.RetrieveLARFromSnapShot(_classParamObject)

            classReferenceManager._frmLarSearch.dgLAR.Refresh()
            classReferenceManager._frmLarSearch.LarRowCollection.DoSort()
            classReferenceManager._frmLarSearch.dgLAR.Refresh()


            If blnRetrieveComplete Then
                blnRetrieveComplete = Not _blnProgressCancel
            End If

            If Not _blnProgressCancel Then
                classReferenceManager._frmLarSearch.lblStatus.Text = "Status: Processing Complete"
            Else
                classReferenceManager._frmLarSearch.lblStatus.Text = "Status: Processing Incomplete"
            End If

            Dim intTotalRows As Integer
            intTotalRows = classReferenceManager._frmLarSearch.GetDataGridRecordCount()
            classReferenceManager._frmLarSearch.lblRetrieved.Text = "Records displayed: " & intTotalRows

            classReferenceManager._frmProgress.Close()

            System.Windows.Forms.Application.DoEvents()

            If intTotalRows > 0 Then
                classReferenceManager._frmLarSearch.blnSuppressCMPositionChanged = False

                classReferenceManager._frmLarSearch.dgLAR_RowEnter(Nothing, Nothing)
                classReferenceManager._frmLarSearch.TabPageDetail.TabEnabled = True
                classReferenceManager._frmLarSearch.dgLAR.Focus()
                classReferenceManager._frmFrame.EnablePrint(True)

            Else
                classReferenceManager._frmLarSearch.TabPageDetail.TabEnabled = False
                classReferenceManager._frmFrame.EnablePrint(False)
            End If

            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception

            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)

        Finally

            HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
            classReferenceManager._frmLarSearch.SetControls(True)

            If _frmDisplayMessage IsNot Nothing Then
                If (_frmDisplayMessage.Visible) Then _frmDisplayMessage.Close()
            End If


            If classReferenceManager._frmProgress IsNot Nothing Then
                If classReferenceManager._frmProgress.Visible Then
                    classReferenceManager._frmProgress.Close()
                End If
            End If

            classReferenceManager._frmFrame.Activate()
            classReferenceManager._frmLarSearch.blnSuppressCMPositionChanged = True
            classReferenceManager._frmLarSearch.SetDataGridFocus()
            classReferenceManager._frmLarSearch.blnSuppressCMPositionChanged = False
            classReferenceManager._frmLarSearch.TabPageSearch.Focus()
            System.Windows.Forms.Application.DoEvents()

        End Try

    End Sub
    ''' <summary>
    ''' Keeps the total label, shows the limit as the displayed count, and marks the retrieval
    ''' incomplete so the later completion check leaves the flag False.
    ''' </summary>
    Public Sub MaxDisplayReached()
        classReferenceManager._frmLarSearch.lblTotalCount.Text = "Total Record Count: " & intTotalRecords
        classReferenceManager._frmLarSearch.lblRetrieved.Text = "Records Displayed: " & HMDARawData.intMaxDisplayCount
        blnRetrieveComplete = False

    End Sub

End Class
