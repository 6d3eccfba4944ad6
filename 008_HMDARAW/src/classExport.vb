Imports System.IO

Public Class classExport
    ''' <summary>
    ''' One counter slot per disk, sized from HMDARawData.intCDCount in the constructor and zeroed
    ''' by Initialize and at the start of ExportAgency.
    ''' </summary>
    Public intCurrentDisks() As Int32
    ''' <summary>
    ''' Holds the main and advanced search criteria, the per-state lists and counts, and the
    ''' disk-space check used by the export methods; Initialize resets it as well.
    ''' </summary>
    Public _classLARUtility As New classLARUtility
    ''' <summary>
    ''' Running total of exported records for the current export; each export path sets it back to
    ''' zero before it starts.
    ''' </summary>
    Private _intCurrentTotal As Int32
    ''' <summary>
    ''' Stop signal for the running export, read between rows or per-state calls; it is set true
    ''' when a classDBManager export call returns -1, and a true value at the end makes the export
    ''' delete its partial file.
    ''' </summary>
    Private _blnProgressCancel As Boolean = False

#Region " Properties "
    Public Property intCurrentTotal() As Int32
        Get
            Return _intCurrentTotal
        End Get
        Set(ByVal Value As Int32)
            _intCurrentTotal = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the cancel flag so code outside this class can raise it; the export loops read the
    ''' backing field directly.
    ''' </summary>
    Public Property blnProgressCancel() As Boolean
        Get
            Return _blnProgressCancel
        End Get
        Set(ByVal Value As Boolean)
            _blnProgressCancel = Value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Sizing the disk array here is a precondition for Initialize, which indexes it up to
    ''' intCDCount - 1, so intCDCount must not grow after construction.
    ''' </summary>
    Sub New()
        InitializeCDCountArrays()
    End Sub

#Region " Array Initialization "

    Private Sub InitializeCDCountArrays()
        ' ReDim takes an upper bound, so count - 1 gives exactly intCDCount slots, e.g. 4 disks
        ' give indexes 0 to 3.
        ReDim intCurrentDisks(HMDARawData.intCDCount - 1)
    End Sub

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Puts the object back to a clean state before an export so a cancel flag or total left from
    ''' an earlier run cannot stop or skew the next one.
    ''' </summary>
    Public Sub Initialize()
        Dim intCount As Int32

        For intCount = 0 To (HMDARawData.intCDCount - 1)
            intCurrentDisks(intCount) = 0
        Next intCount

        _intCurrentTotal = 0
        _blnProgressCancel = False
        ' Also clears the utility's own state, so criteria-driven counts start fresh.
        _classLARUtility.Initialize()
    End Sub

    ''' <summary>
    ''' Exports the rows already loaded in the search form's LarRowCollection instead of querying
    ''' the database, with the total taken from the grid's record count.
    ''' </summary>
    Public Sub ExportFromLARDataset()
        Dim strFilePath As String = ""
        Dim strFileType As String = ""
        Dim strRecord As String
        Dim intCount As Int32
        Dim intRecordsExported As Int32
        Dim intTotal As Int32
        Dim FileHandle As StreamWriter = Nothing

        Try
            ' Controls on the search form are disabled for the whole export; the Finally block
            ' turns them back on on every exit path.
            Initialize()
            classReferenceManager._frmLarSearch.SetControls(False)
            intTotal = classReferenceManager._frmLarSearch.GetDataGridRecordCount()
            ' A -1 from the warning means the user declined, so nothing is opened or written.
            If classLARUtility.DisplayRecordCountWarning(intTotal, "RETRIEVE") = -1 Then Exit Sub

            If OpenExportFile(strFilePath) = -1 Then
                Exit Sub
            End If
            ' The type comes from the path's last three characters, e.g. "C:\Data\lar.csv" gives
            ' "CSV"; ToUpper lets "lar.Csv" match too.
            strFileType = strFilePath.Substring(strFilePath.Length - 3, 3).ToUpper

            ' The first two characters of the path are passed as the drive, e.g. "C:" from
            ' "C:\Data\lar.csv", together with the type and record count so the required space can
            ' be judged per format.
            If _classLARUtility.CheckDiskSpace(strFilePath.Substring(0, 2), strFileType, intTotal) = -1 Then
                Exit Sub
            End If

            ' Any extension other than TXT, CSV or DAT is rejected here, since BuildLARRow would
            ' return an empty string for it.
            If strFileType <> "TXT" And strFileType <> "CSV" And strFileType <> "DAT" Then
                MessageBox.Show("Invalid file type.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Opens the shared progress form, which the rest of the method reaches through
            ' classReferenceManager._frmProgress.
            classLARUtility.OpenProgressBar(intTotal, "EXPORT", "Exporting LAR Data")
            classReferenceManager._frmProgress.Progress(0, "Exporting record 0 of " & intTotal.ToString)

            ' Removes an existing file first; a -1 means it could not be removed and the export
            ' stops before anything is written.
            If DeleteExportFile(strFilePath) = -1 Then
                Exit Sub
            End If

            ' The writer is stored in FileHandle before any row is written so the Finally block
            ' can close it if a write throws.
            FileHandle = File.CreateText(strFilePath)
            classReferenceManager._frmProgress.EstimateTime(0)
            For Each LarRow As classLarRow In classReferenceManager._frmLarSearch.LarRowCollection
                ' Checked before each row, so a cancel stops at a row boundary; rows already
                ' written are removed later by the cancel branch.
                If _blnProgressCancel Then
                    Exit For
                End If
                strRecord = classExport.BuildLARRow(strFileType, LarRow)
                FileHandle.WriteLine(strRecord)
                intCount += 1
                ' Progress is refreshed every 100 rows to limit redraw cost; with 250 rows it
                ' reports at 100 and 200, and the form closes without a 250 update.
                If intCount Mod 100 = 0 Then
                    classReferenceManager._frmProgress.Progress(intCount, "Exporting record " & intCount.ToString & " of " & intTotal.ToString)
                    classReferenceManager._frmProgress.EstimateTime(intCount)
                End If
                ' DoEvents lets the forms repaint and handle input while the loop runs on the UI
                ' thread.
                If intRecordsExported Mod 1000 = 0 Then
                    'Allow screen to repaint
                    Application.DoEvents()
                End If
            Next
            ' The file is closed before the result message so it is complete and unlocked before
            ' DeleteExportFile may need to remove it; closing again in Finally does no harm.
            FileHandle.Close()
            classReferenceManager._frmProgress.Close()

            If _blnProgressCancel = False Then
                MessageBox.Show("Export of LAR records completed!", HMDARawData.strAppTitle)
            Else
                MessageBox.Show("Export of LAR records cancelled!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' On cancel the partial file is deleted, so a cancelled export leaves no output
                ' behind.
                DeleteExportFile(strFilePath)
            End If

        Catch ex As Exception
            ' Errors are shown and logged rather than rethrown; the Finally block still runs
            ' afterwards.
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            If Not FileHandle Is Nothing Then FileHandle.Close()
            If Not classReferenceManager._frmProgress Is Nothing Then
                If classReferenceManager._frmProgress.Visible Then
                    classReferenceManager._frmProgress.Close()
                End If
            End If
            ' Runs on every exit, including the early Exit Sub statements inside the Try, so the
            ' search form is never left disabled.
            classReferenceManager._frmLarSearch.SetControls(True)
            classReferenceManager._frmFrame.Activate()
        End Try
    End Sub

    ''' <summary>
    ''' Exports the records matching the current search criteria by querying the database, either in
    ''' one call or one call per state.
    ''' </summary>
    Public Sub ExportFromDisk()
        Dim strFilePath As String = ""
        Dim strFileType As String = ""
        Dim intCount As Int32
        Dim intState As Int32
        Dim intDisk As Int32
        Dim FileHandle As StreamWriter = Nothing
        Dim intTotal As Int32

        Try
            classReferenceManager._frmLarSearch.SetControls(False)

            ' In snapshot mode the work is handed to ExportFromSnapshot; that method does not
            ' re-enable the search controls, so this method's Finally does it after the call
            ' returns.
            If classReferenceManager._frmLarSearch.blnSnapShot Then
                ExportFromSnapshot()
                Exit Sub
            End If

            ' Called after the snapshot branch because ExportFromSnapshot runs its own Initialize.
            Initialize()

            If OpenExportFile(strFilePath) = -1 Then
                Exit Sub
            End If
            strFileType = strFilePath.Substring(strFilePath.Length - 3, 3).ToUpper

            If strFileType <> "TXT" And strFileType <> "CSV" And strFileType <> "DAT" Then
                MessageBox.Show("Invalid file type.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The wait cursor stays on through counting and writing; the Finally block restores
            ' the default cursor.
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)

            ' The main-criteria count is used unless advanced criteria exist, in which case it is
            ' replaced by the advanced count.
            intTotal = _classLARUtility.RetrieveRecordCountWithMainCriteria()

            If _classLARUtility._classAdvancedLARSearchParameters.blnHasAdvanced Then

                intTotal = _classLARUtility.RetrieveRecordCountWithAdvancedCriteria()
                ' A -1 from the advanced count is treated as the user cancelling the count, not as
                ' zero matches.
                If intTotal = -1 Then
                    Call _classLARUtility.DisplayCancelMessage("EXPORT")
                    Exit Sub
                End If
            End If

            ' Zero or a negative count means there is nothing to export, so no file is created.
            If intTotal <= 0 Then
                classLARUtility.DisplayNoMatchingRecordWarning()
                Exit Sub
            End If

            If classLARUtility.DisplayRecordCountWarning(intTotal, "EXPORT") = -1 Then
                Exit Sub
            End If

            If _classLARUtility.CheckDiskSpace(strFilePath.Substring(0, 2), strFileType, intTotal) = -1 Then
                Exit Sub
            End If

            ' The progress bar is opened only after every check has passed, so an early exit
            ' leaves no progress form behind.
            classLARUtility.OpenProgressBar(intTotal, "EXPORT", "Exporting LAR Data")
            classReferenceManager._frmProgress.Progress(0, "Exporting record  0  of " & intTotal.ToString)

            FileHandle = File.CreateText(strFilePath)
            ' The parameter object carries the criteria, totals, format and open writer to
            ' classDBManager, which writes the rows itself through FileHandle.
            Dim paramobj As New classParamObject

            paramobj.MainCriteria = _classLARUtility._classLARSearchParameters
            paramobj.AdvCriteria = _classLARUtility._classAdvancedLARSearchParameters
            paramobj.intTotalRecords = intTotal
            paramobj.strFilePath = strFilePath
            paramobj.strFileType = strFileType
            paramobj.strOperationType = "EXPORT"
            paramobj.strDataSourceType = "DISK"
            paramobj.FileHandle = FileHandle
            paramobj.intTotalDisks = _classLARUtility.intTotalDisks

            ' For PMIC without a location search, one RetrieveLAR call covers all records;
            ' otherwise the records are fetched state by state below.
            If HMDARawData.strAppName = "PMIC" And _classLARUtility._classLARSearchParameters.blnLocation = False Then
                If classDBManager.RetrieveLAR(paramobj) = -1 Then
                    _blnProgressCancel = True
                End If
            Else
                ' Walks the selected states from index 0 to intUpperBound; each state's disk comes
                ' from GetRegionCode and its record count from intStateTotal at the same index,
                ' replacing the overall total set above.
                For intCount = 0 To _classLARUtility.intUpperBound
                    intState = _classLARUtility.intStates(intCount)
                    intDisk = HMDARawData.GetRegionCode(intState)
                    paramobj.intState = intState
                    paramobj.intDisk = intDisk
                    paramobj.intTotalRecords = _classLARUtility.intStateTotal(intCount)
                    ' A -1 from a state's retrieval marks the run as cancelled and stops; the flag
                    ' is also checked after a successful call in case it was raised while that
                    ' state was being written.
                    If classDBManager.RetrieveLAR(paramobj) = -1 Then
                        _blnProgressCancel = True
                        Exit For
                    Else
                        If _blnProgressCancel Then
                            Exit For
                        End If
                    End If
                Next intCount
            End If
            ' Closed before the result message so a cancelled file can be deleted.
            FileHandle.Close()
            classReferenceManager._frmProgress.Close()

            If _blnProgressCancel = False Then
                MessageBox.Show("Export of LAR records completed!", HMDARawData.strAppTitle)
            Else
                MessageBox.Show("Export of LAR records cancelled!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                DeleteExportFile(strFilePath)
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            If Not FileHandle Is Nothing Then FileHandle.Close()
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
            If Not classReferenceManager._frmProgress Is Nothing Then
                If classReferenceManager._frmProgress.Visible Then
                    classReferenceManager._frmProgress.Close()
                End If
            End If
            classReferenceManager._frmLarSearch.SetControls(True)
            classReferenceManager._frmFrame.Activate()
        End Try
    End Sub

    ''' <summary>
    ''' Exports the matching records from a snapshot file through a SQL CE connection instead of the
    ''' main database, following the same count, confirm, space-check and write order as
    ''' ExportFromDisk.
    ''' </summary>
    Public Sub ExportFromSnapshot()
        Dim strFilePath As String = ""
        Dim strFileType As String = ""
        Dim intTotal As Int32
        Dim frm As New frmDisplayMessage
        Dim FileHandle As StreamWriter = Nothing

        Try

            Initialize()

            If OpenExportFile(strFilePath) = -1 Then
                Exit Sub
            End If
            strFileType = strFilePath.Substring(strFilePath.Length - 3, 3).ToUpper

            If strFileType <> "TXT" And strFileType <> "CSV" And strFileType <> "DAT" Then
                MessageBox.Show("Invalid file type.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)

            intTotal = _classLARUtility.RetrieveRecordCountWithMainCriteria()

            ' The snapshot connection must be set up before the advanced count and the retrieval,
            ' both of which read from the snapshot.
            classDBManager.InitializeSqlCeConnectionObjectSnapShot(classReferenceManager._classSnapshot.strSnapshotFilePath)
            If _classLARUtility._classAdvancedLARSearchParameters.blnHasAdvanced Then

                ' A message form is shown while the advanced count runs and closed afterwards; if
                ' the count throws, the Finally block closes it.
                _classLARUtility.DisplayMessageForm(frm)
                intTotal = classDBManager.RetrieveCountForAdvancedCriteriaFromSnapShot(_classLARUtility._classLARSearchParameters, _classLARUtility._classAdvancedLARSearchParameters)
                frm.Close()
            End If
            If intTotal <= 0 Then
                classLARUtility.DisplayNoMatchingRecordWarning()
                Exit Sub
            End If

            If classLARUtility.DisplayRecordCountWarning(intTotal, "EXPORT") = -1 Then
                Exit Sub
            End If

            ' Lets the screen repaint after the count warning closes and before the disk-space
            ' check.
            Application.DoEvents()

            If _classLARUtility.CheckDiskSpace(strFilePath.Substring(0, 2), strFileType, intTotal) = -1 Then
                Exit Sub
            End If

            classLARUtility.OpenProgressBar(intTotal, "EXPORT", "Exporting LAR Data")
            classReferenceManager._frmProgress.Progress(0, "Exporting record  0  of " & intTotal.ToString)

            FileHandle = File.CreateText(strFilePath)
            Dim paramobj As New classParamObject

            paramobj.MainCriteria = _classLARUtility._classLARSearchParameters
            paramobj.AdvCriteria = _classLARUtility._classAdvancedLARSearchParameters
            paramobj.intTotalRecords = intTotal
            paramobj.strFilePath = strFilePath
            paramobj.strFileType = strFileType
            paramobj.strOperationType = "EXPORT"
            paramobj.strDataSourceType = "SNAPSHOT"
            paramobj.FileHandle = FileHandle
            paramobj.intTotalDisks = _classLARUtility.intTotalDisks

            ' One call writes every matching row through FileHandle; a cancel is seen here only
            ' through _blnProgressCancel, read after the call returns.
            classDBManager.RetrieveLARFromSnapShot(paramobj)

            classReferenceManager._frmProgress.Close()
            FileHandle.Close()

            If _blnProgressCancel = False Then
                MessageBox.Show("Export of LAR records completed!", HMDARawData.strAppTitle)
            Else
                MessageBox.Show("Export of LAR records cancelled!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                DeleteExportFile(strFilePath)
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            If Not FileHandle Is Nothing Then FileHandle.Close()
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
            If Not frm Is Nothing Then
                If frm.Visible Then
                    frm.Close()
                End If
            End If
            If Not classReferenceManager._frmProgress Is Nothing Then
                If classReferenceManager._frmProgress.Visible Then
                    classReferenceManager._frmProgress.Close()
                End If
            End If
            classReferenceManager._frmFrame.Activate()
        End Try
    End Sub

    ''' <summary>
    ''' Exports every institution (TS) record, formatting each row here with BuildTSRow.
    ''' </summary>
    Public Sub ExportAllInstitution()
        Dim strFilePath As String = ""
        Dim strFileType As String = ""
        Dim frm As New frmDisplayMessage
        Dim strRecord As String
        Dim TSrow As dsPanelTS.hmda_panel_tsRow
        Dim FileHandle As StreamWriter = Nothing
        Dim intCount As Integer
        Dim intTotal As Integer

        Try
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)

            ' The count shown in the prompt and used for the progress bar comes from the cached
            ' institution_list table, while the rows written come from a separate query below.
            intTotal = HMDARawData.dsCache.Tables("institution_list").Rows.Count
            If MessageBox.Show("You are about to export " & intTotal.ToString & " TS records." & vbCr & vbCrLf & _
                               " Press OK to export the records or cancel to stop exporting.", "Warning", _
                               MessageBoxButtons.OKCancel, MessageBoxIcon.Information, _
                               MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            If OpenExportFile(strFilePath) = -1 Then
                Exit Sub
            End If
            strFileType = strFilePath.Substring(strFilePath.Length - 3, 3).ToUpper

            If strFileType <> "TXT" And strFileType <> "CSV" And strFileType <> "DAT" Then
                MessageBox.Show("Invalid file type.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' A message form covers the query time and is closed just before the progress form
            ' opens.
            frm.UpdateDisplayForm("", "Exporting TS Records...", "")
            frm.Show()
            frm.BringToFront()
            Application.DoEvents()

            Dim TSdatatable As dsPanelTS.hmda_panel_tsDataTable

            TSdatatable = classDBManager.ExportAllInstitutions()

            ' Any existing file is removed only after the query has returned, so a failed query
            ' leaves the old file in place.
            If DeleteExportFile(strFilePath) = -1 Then
                Exit Sub
            End If

            FileHandle = File.CreateText(strFilePath)

            frm.Close()
            classLARUtility.OpenProgressBar(intTotal, "EXPORT", "Exporting Institution Data")

            ' Reset here because this method does not call Initialize.
            _blnProgressCancel = False
            classReferenceManager._frmProgress.Progress(0, "Exporting record 0 of " & intTotal.ToString)
            For Each TSrow In TSdatatable.Rows
                If _blnProgressCancel Then
                    Exit For
                End If
                strRecord = BuildTSRow(strFileType, TSrow)
                FileHandle.WriteLine(strRecord)
                intCount += 1
                ' Progress is refreshed on every row here, while DoEvents runs only every 100
                ' rows.
                classReferenceManager._frmProgress.Progress(intCount, "Exporting record " & intCount.ToString & " of " & intTotal.ToString)
                If intCount Mod 100 = 0 Then
                    Application.DoEvents()
                End If
            Next
            FileHandle.Close()
            classReferenceManager._frmProgress.Close()
            ' The table is released once all rows are written; on an exception it is not disposed
            ' by the Finally block.
            TSdatatable.Dispose()
            If _blnProgressCancel = False Then
                MessageBox.Show("TS records export completed!", HMDARawData.strAppTitle)
            Else
                MessageBox.Show("TS records export cancelled!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                DeleteExportFile(strFilePath)
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            If Not FileHandle Is Nothing Then FileHandle.Close()
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
            If Not classReferenceManager._frmProgress Is Nothing Then
                If classReferenceManager._frmProgress.Visible Then
                    classReferenceManager._frmProgress.Close()
                End If
            End If
            If Not frm Is Nothing Then
                If frm.Visible Then
                    frm.Close()
                End If
            End If
            classReferenceManager._frmFrame.Activate()
        End Try
    End Sub

    ''' <summary>
    ''' Exports every LAR record stored for one disk number, calling classDBManager.ExportLARCD once
    ''' per state listed for that disk.
    ''' </summary>
    Public Sub ExportLARCD(ByVal intCDNumber As Integer)
        Dim strFilePath As String = ""
        Dim strFileType As String = ""
        Dim StateRow As DataRow
        Dim datatb As DataTable
        Dim frmMsg As New frmDisplayMessage
        Dim filehandler As StreamWriter = Nothing
        Dim strMsg As String
        Dim intTotal As Integer

        Try
            ' Counters are reset directly instead of through Initialize, so the disk array and the
            ' utility's criteria are left as they are.
            _intCurrentTotal = 0
            _blnProgressCancel = False

            frmMsg.UpdateDisplayForm("", "Counting total number of LAR Records...", "")
            frmMsg.Show()
            frmMsg.BringToFront()
            Application.DoEvents()

            ' The message form stays up only while the count runs and is closed before the
            ' confirmation prompt.
            intTotal = classDBManager.RetrieveCountForLARCDExport(intCDNumber)

            If frmMsg.Visible Then frmMsg.Close()

            If MessageBox.Show("You are about to export " & intTotal.ToString & " LAR records." & vbCr & vbCrLf & _
                                "Press OK to export the records or cancel to stop exporting.", "Warning", _
                                MessageBoxButtons.OKCancel, MessageBoxIcon.Information, _
                                MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            If OpenExportFile(strFilePath) = -1 Then
                Exit Sub
            End If
            strFileType = strFilePath.Substring(strFilePath.Length - 3, 3).ToUpper

            If strFileType <> "TXT" And strFileType <> "CSV" And strFileType <> "DAT" Then
                MessageBox.Show("Invalid file type.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If _classLARUtility.CheckDiskSpace(strFilePath.Substring(0, 2), strFileType, intTotal) = -1 Then
                Exit Sub
            End If

            If DeleteExportFile(strFilePath) = -1 Then
                Exit Sub
            End If

            filehandler = File.CreateText(strFilePath)

            classReferenceManager._frmLarSearch.SetControls(False)
            ' For HMDA the progress title names the disk number; other apps use a generic title.
            If HMDARawData.strAppName = "HMDA" Then
                strMsg = "Exporting Database " & intCDNumber.ToString & " LAR Data"
            Else
                strMsg = "Exporting LAR Database"
            End If
            classLARUtility.OpenProgressBar(intTotal, "EXPORT", strMsg)
            classReferenceManager._frmProgress.Progress(0, "Exporting record 0 of " & intTotal.ToString)

            ' Each row of this state list supplies one state_code, and each state is exported with
            ' a separate call that appends to the same open file.
            datatb = classDBManager.RetrieveStateListForLARCDExport(intCDNumber)

            Dim paramobj As New classParamObject
            paramobj.intTotalRecords = intTotal
            paramobj.strFilePath = strFilePath
            paramobj.strFileType = strFileType
            paramobj.FileHandle = filehandler
            ' The disk number stays fixed for every state in the loop; only intState changes per
            ' call.
            paramobj.intDisk = intCDNumber

            For Each StateRow In datatb.Rows
                paramobj.intState = Convert.ToInt32(StateRow.Item("state_code"))
                ' A -1 from the per-state export marks the run cancelled; the flag check after it
                ' stops the loop whether the flag was set by this call or raised elsewhere.
                If classDBManager.ExportLARCD(paramobj) = -1 Then
                    _blnProgressCancel = True
                End If
                If _blnProgressCancel Then
                    Exit For
                End If
            Next StateRow
            filehandler.Close()
            classReferenceManager._frmProgress.Close()
            datatb.Dispose()

            ' The result messages differ by app name, but both branches delete the partial file on
            ' cancel.
            If HMDARawData.strAppName = "PMIC" Then
                If _blnProgressCancel = False Then
                    MessageBox.Show("Export of LAR Database completed!", HMDARawData.strAppTitle)
                Else
                    MessageBox.Show("Export of LAR Database cancelled!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    DeleteExportFile(strFilePath)
                End If
            Else
                If _blnProgressCancel = False Then
                    MessageBox.Show("Export of Database " & intCDNumber.ToString & " completed!", HMDARawData.strAppTitle)
                Else
                    MessageBox.Show("Export of Database " & intCDNumber.ToString & " cancelled!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    DeleteExportFile(strFilePath)
                End If
            End If

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            If Not filehandler Is Nothing Then filehandler.Close()
            classReferenceManager._frmLarSearch.SetControls(True)
            If Not classReferenceManager._frmProgress Is Nothing Then
                If classReferenceManager._frmProgress.Visible Then
                    classReferenceManager._frmProgress.Close()
                End If
            End If
            If Not frmMsg Is Nothing Then
                If frmMsg.Visible Then
                    frmMsg.Close()
                End If
            End If
            classReferenceManager._frmFrame.Activate()
        End Try

    End Sub

    ''' <summary>
    ''' Exports all MSA/MD office records; classDBManager.ExportMSAOffice writes the rows itself
    ''' through the writer in the parameter object.
    ''' </summary>
    Public Sub ExportAllMSAOffices()
        Dim strFilePath As String = ""
        Dim strFileType As String = ""
        Dim filehandler As StreamWriter = Nothing
        Dim paramobj As classParamObject
        Dim intTotal As Int32

        Try
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)

            _intCurrentTotal = 0
            _blnProgressCancel = False

            ' The count feeds the confirmation prompt and the progress bar total.
            intTotal = classDBManager.RetrieveCountForMSAOffice

            If MessageBox.Show("You are about to export " & intTotal.ToString & " MSA/MD Office records." & vbCr & vbCrLf & _
                               " Press OK to export the records or cancel to stop exporting.", "Warning", _
                               MessageBoxButtons.OKCancel, MessageBoxIcon.Information, _
                               MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If


            If OpenExportFile(strFilePath) = -1 Then
                Exit Sub
            End If

            strFileType = strFilePath.Substring(strFilePath.Length - 3, 3).ToUpper


            If strFileType <> "TXT" And strFileType <> "CSV" And strFileType <> "DAT" Then
                MessageBox.Show("Invalid file type.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            classLARUtility.OpenProgressBar(intTotal, "EXPORT", "Exporting MSA/MD Offices Data")

            _blnProgressCancel = False

            ' This placeholder text stays on the progress form until the export call updates it.
            classReferenceManager._frmProgress.Progress(0, "Preparing query..  Please wait..... ")

            If DeleteExportFile(strFilePath) = -1 Then
                Exit Sub
            End If

            filehandler = File.CreateText(strFilePath)

            paramobj = New classParamObject
            paramobj.intTotalRecords = intTotal
            paramobj.strFilePath = strFilePath
            paramobj.strFileType = strFileType
            paramobj.FileHandle = filehandler

            ' One call writes every office row; a cancel is seen only through the flag read
            ' afterwards.
            classDBManager.ExportMSAOffice(paramobj)
            Application.DoEvents()
            filehandler.Close()
            classReferenceManager._frmProgress.Close()

            ' Reads the cancel flag through the public property, which returns the same backing
            ' field.
            If blnProgressCancel = False Then
                MessageBox.Show("MSA/MD office export completed!", HMDARawData.strAppTitle)
            Else
                MessageBox.Show("MSA/MD office export cancelled!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                DeleteExportFile(strFilePath)
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            If Not filehandler Is Nothing Then filehandler.Close()
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
            If Not classReferenceManager._frmProgress Is Nothing Then
                If classReferenceManager._frmProgress.Visible Then
                    classReferenceManager._frmProgress.Close()
                End If
            End If
            Application.DoEvents()
            classReferenceManager._frmFrame.Activate()
        End Try
    End Sub

    ''' <summary>
    ''' Exports the MSA/MD code and name list from the cached msa_list table, with no count prompt,
    ''' disk-space check, progress bar or cancel check.
    ''' </summary>
    Public Sub ExportAllMSADescription()
        Dim strFilePath As String = ""
        Dim strFileType As String = ""
        Dim frm As New frmDisplayMessage
        Dim strRecord As String
        Dim drows As DataRow
        Dim filehandler As StreamWriter = Nothing

        Try
            If OpenExportFile(strFilePath) = -1 Then
                Exit Sub
            End If
            strFileType = strFilePath.Substring(strFilePath.Length - 3, 3).ToUpper

            If strFileType <> "TXT" And strFileType <> "CSV" And strFileType <> "DAT" Then
                MessageBox.Show("Invalid file type.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            frm.UpdateDisplayForm("", "Exporting MSA/MD Records......", "")
            frm.Show()
            frm.BringToFront()
            Application.DoEvents()

            If DeleteExportFile(strFilePath) = -1 Then
                Exit Sub
            End If

            filehandler = File.CreateText(strFilePath)

            ' Every cached row is formatted by BuildMSADescriptionRow and written as one line.
            For Each drows In HMDARawData.dsCache.Tables("msa_list").Rows
                strRecord = BuildMSADescriptionRow(strFileType, drows)
                filehandler.WriteLine(strRecord)
            Next
            filehandler.Close()
            frm.Close()

            MessageBox.Show("MSA/MD Description export completed!", HMDARawData.strAppTitle)

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            If Not filehandler Is Nothing Then filehandler.Close()
            If Not frm Is Nothing Then
                If frm.Visible Then
                    frm.Close()
                End If
            End If
            classReferenceManager._frmFrame.Activate()
        End Try
    End Sub

    ''' <summary>
    ''' Exports every LAR record for one agency code, one classDBManager.ExportLARByAgency call per
    ''' state, with the states ordered so the current disk's states come first for HMDA.
    ''' </summary>
    Public Sub ExportAgency(ByVal intAgencyCode As Integer)
        Dim strFilePath As String = ""
        Dim strFileType As String = ""

        Dim dtStates As Data.DataTable
        Dim dvStates As Data.DataView
        Dim drView As Data.DataRowView
        Dim paramobj As classParamObject
        Dim filehandler As StreamWriter = Nothing
        Dim frm As New frmDisplayMessage
        Dim intCount As Int32
        Dim intCDNumber As Int32
        Dim intTotal As Int32

        Try
            _intCurrentTotal = 0
            _blnProgressCancel = False

            'Initialize the current disk arrays
            For intCount = 0 To HMDARawData.intCDCount - 1
                intCurrentDisks(intCount) = 0
            Next intCount
            ' Clears the utility's search state because this export does not use the current
            ' search criteria.
            _classLARUtility.ClearVariables()
            frm.UpdateDisplayForm("", "Counting total number of LAR Records...", "")
            frm.Show()
            frm.BringToFront()
            Application.DoEvents()
            ' Total across all disks for the agency, used for the prompt, disk-space check and
            ' progress bar.
            intTotal = classDBManager.RetrieveTotalCountForAgencyExport(intAgencyCode)
            frm.Close()

            If MessageBox.Show("You are about to export " & intTotal.ToString & " LAR records." & vbCr & vbCrLf & _
                               " Press OK to export the records or cancel to stop exporting.", "Warning", _
                               MessageBoxButtons.OKCancel, MessageBoxIcon.Information, _
                               MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            If OpenExportFile(strFilePath) = -1 Then
                Exit Sub
            End If
            strFileType = strFilePath.Substring(strFilePath.Length - 3, 3).ToUpper

            If strFileType <> "TXT" And strFileType <> "CSV" And strFileType <> "DAT" Then
                MessageBox.Show("Invalid file type.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If _classLARUtility.CheckDiskSpace(strFilePath.Substring(0, 2), strFileType, intTotal) = -1 Then
                Exit Sub
            End If

            If DeleteExportFile(strFilePath) = -1 Then
                Exit Sub
            End If

            filehandler = File.CreateText(strFilePath)

            paramobj = New classParamObject
            paramobj.intTotalRecords = intTotal
            paramobj.strFilePath = strFilePath
            paramobj.strFileType = strFileType
            paramobj.FileHandle = filehandler
            ' The number of disks holding records for this agency is passed along with the total.
            paramobj.intTotalDisks = classDBManager.RetrieveCountForAgencyExportByCD(intAgencyCode)

            paramobj.intAgencyCode = intAgencyCode

            classReferenceManager._frmLarSearch.SetControls(False)

            classLARUtility.OpenProgressBar(intTotal, "EXPORT", "Exporting LAR Data")

            classReferenceManager._frmProgress.Progress(0, "Exporting record 0 of " & intTotal.ToString)
            ' The state list supplies the state_code and region_code that choose the state and
            ' disk for each call.
            dtStates = classDBManager.RetrieveStateList()

            If HMDARawData.strAppName = "HMDA" Then
                ' A positive disk number puts that disk's states first; zero or less falls back to
                ' plain region and state order.
                intCDNumber = _classLARUtility.GetCDNumber()
                If intCDNumber > 0 Then
                    ' The computed column is 1 for states on the current disk and 100 for all
                    ' others; with disk 2, region 2 states sort first, then the remaining regions
                    ' in ascending order, each by state_code.
                    dtStates.Columns.Add("sort_by_current_cd_region_code", Type.GetType("System.Int32"), "IIF(region_code = " & intCDNumber.ToString & ", 1, 100)")
                    dvStates = New Data.DataView(dtStates)
                    dvStates.Sort = "sort_by_current_cd_region_code, region_code, state_code "
                Else
                    dvStates = New Data.DataView(dtStates)
                    dvStates.Sort = "region_code, state_code "
                End If
            Else
                ' For non-HMDA apps the view is left unsorted, so states are exported in table
                ' order.
                dvStates = New Data.DataView(dtStates)
            End If

            For Each drView In dvStates
                paramobj.intState = Convert.ToInt32(drView.Item("state_code"))
                paramobj.intDisk = Convert.ToInt32(drView.Item("region_code"))
                ' Rows with state_code 100 are skipped and produce no export call.
                If paramobj.intState <> 100 Then
                    ' A region_code of 0 is mapped to the last disk number, e.g. 4 when intCDCount
                    ' is 4.
                    If paramobj.intDisk = 0 Then
                        paramobj.intDisk = HMDARawData.intCDCount
                    End If
                    If classDBManager.ExportLARByAgency(paramobj) = -1 Then
                        _blnProgressCancel = True
                    End If
                    If _blnProgressCancel Then
                        Exit For
                    End If
                End If

            Next
            filehandler.Close()
            classReferenceManager._frmProgress.Close()
            ' The view and table are released after the loop; on an exception they are not
            ' disposed by the Finally block.
            dvStates.Dispose()
            dtStates.Dispose()

            If blnProgressCancel = False Then
                MessageBox.Show("Export of Agency " & intAgencyCode.ToString & " completed!", HMDARawData.strAppTitle)
            Else
                MessageBox.Show("Export of Agency " & intAgencyCode.ToString & " cancelled!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                DeleteExportFile(strFilePath)
            End If

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        Finally
            If Not filehandler Is Nothing Then filehandler.Close()
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
            classReferenceManager._frmLarSearch.SetControls(True)
            If Not classReferenceManager._frmProgress Is Nothing Then
                If classReferenceManager._frmProgress.Visible Then
                    classReferenceManager._frmProgress.Close()
                End If
            End If
            If Not frm Is Nothing Then
                If frm.Visible Then
                    frm.Close()
                End If
            End If
            classReferenceManager._frmFrame.Activate()
        End Try
    End Sub

#End Region

#Region " Shared Methods "

    ''' <summary>
    ''' Returns 1 and sets strFilePath when the user confirms the dialog, or -1 and leaves
    ''' strFilePath unchanged when the dialog is cancelled; the filter order makes TXT, CSV and DAT
    ''' the three choices, with TXT first.
    ''' </summary>
    Public Shared Function OpenExportFile(ByRef strFilePath As String) As Int32
        'Opens file dialog and get the output filepath.
        'Save dialog box
        Dim savefileObj As New SaveFileDialog

        savefileObj.Title = ("Select File")
        savefileObj.InitialDirectory = Directory.GetCurrentDirectory
        ' With DefaultExt set, a file name typed without an extension gets .TXT added, so the
        ' three-character type check in the callers still works.
        savefileObj.DefaultExt = "TXT"
        savefileObj.CheckPathExists = True
        savefileObj.Filter = "Tab Delimited Files (*.TXT)|*.TXT|Comma Delimited Files (*.CSV)|*.CSV|Fixed Width (*.DAT)|*.DAT"
        If savefileObj.ShowDialog() = Windows.Forms.DialogResult.OK Then
            strFilePath = savefileObj.FileName
            ' Lets the window under the closed dialog repaint before the caller begins its
            ' long-running work.
            Application.DoEvents()
            Return 1
        Else
            Application.DoEvents()
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Returns 1 when no file exists or it was removed, and -1 when it is still present after the
    ''' delete attempt.
    ''' </summary>
    Public Shared Function DeleteExportFile(ByVal strFilePath As String) As Integer
        If File.Exists(strFilePath) Then
            ' Resetting the attributes first clears read-only, so File.Delete can remove a file
            ' that was marked read-only.
            File.SetAttributes(strFilePath, FileAttributes.Normal)
            File.Delete(strFilePath)
            ' Checked again so the caller can abort instead of appending to or overwriting a file
            ' that is still there.
            If File.Exists(strFilePath) Then
                MessageBox.Show("Cannot remove export file: " & strFilePath & ".  Aborting export!", HMDARawData.strAppTitle)
                Return -1
            End If
        End If
        Return 1
    End Function
    ''' <summary>
    ''' Formats one LAR row in the same field order for all three types; the fields used only by
    ''' HMDA (preapprovals, rate_spread, HOEPA_status) become empty columns or blank positions in
    ''' other apps so the column layout stays the same.
    ''' </summary>
    Public Shared Function BuildLARRow(ByVal strFileType As String, ByVal LarRow As classLarRow) As String
        Dim strRecord As String = ""
        Select Case strFileType.ToUpper
            Case "TXT"
                ' Tab-separated, with a tab after each field except the last one on the line.
                strRecord = LarRow.year & Chr(9) & _
                            LarRow.respid & Chr(9) & _
                            LarRow.agycd & Chr(9) & _
                            LarRow.loan_type & Chr(9) & _
                            LarRow.property_type & Chr(9) & _
                            LarRow.loan_purpose & Chr(9) & _
                            LarRow.occupancy & Chr(9) & _
                            LarRow.loan_amount & Chr(9)
                If HMDARawData.strAppName = "HMDA" Then
                    strRecord &= LarRow.preapprovals & Chr(9)
                Else
                    ' A lone tab keeps the preapprovals column present but empty.
                    strRecord &= Chr(9)
                End If
                strRecord = strRecord & LarRow.action_type & Chr(9) & _
                             LarRow.msa_code & Chr(9) & _
                             LarRow.state_code & Chr(9) & _
                             LarRow.county_code & Chr(9) & _
                             LarRow.tract_code & Chr(9) & _
                             LarRow.applicant_ethnicity & Chr(9) & _
                             LarRow.co_applicant_ethnicity & Chr(9) & _
                             LarRow.applicant_race_1 & Chr(9) & _
                             LarRow.applicant_race_2 & Chr(9) & _
                             LarRow.applicant_race_3 & Chr(9) & _
                             LarRow.applicant_race_4 & Chr(9) & _
                             LarRow.applicant_race_5 & Chr(9) & _
                             LarRow.co_applicant_race_1 & Chr(9) & _
                             LarRow.co_applicant_race_2 & Chr(9) & _
                             LarRow.co_applicant_race_3 & Chr(9) & _
                             LarRow.co_applicant_race_4 & Chr(9) & _
                             LarRow.co_applicant_race_5 & Chr(9) & _
                             LarRow.applicant_sex & Chr(9) & _
                             LarRow.co_applicant_sex & Chr(9) & _
                             LarRow.applicant_income & Chr(9) & _
                             LarRow.purchaser_type & Chr(9) & _
                             LarRow.denial_reason_1 & Chr(9) & _
                             LarRow.denial_reason_2 & Chr(9) & _
                             LarRow.denial_reason_3 & Chr(9)
                If HMDARawData.strAppName = "HMDA" Then
                    strRecord = strRecord & LarRow.rate_spread & Chr(9) & _
                                LarRow.HOEPA_status & Chr(9)
                Else
                    ' Two tabs stand in for the rate_spread and HOEPA_status columns.
                    strRecord &= Chr(9) & Chr(9)
                End If
                strRecord = strRecord & LarRow.lien_status & Chr(9) & _
                                  LarRow.edit_status & Chr(9) & _
                                  LarRow.sequence & Chr(9) & _
                                  LarRow.population & Chr(9) & _
                                  LarRow.minority_population_percent & Chr(9) & _
                                  LarRow.median_income & Chr(9) & _
                                  LarRow.tract_msa_income_percent & Chr(9) & _
                                  LarRow.owner_occ_units & Chr(9) & _
                                  LarRow.owner_occ_1_to_4_family & Chr(9) & _
                                  LarRow.app_date_pre_2004
            ' Comma-separated with no quoting, so a field value that contains a comma would add an
            ' extra column.
            Case "CSV"

                strRecord = LarRow.year & "," & _
                            LarRow.respid & "," & _
                            LarRow.agycd & "," & _
                            LarRow.loan_type & "," & _
                            LarRow.property_type & "," & _
                            LarRow.loan_purpose & "," & _
                            LarRow.occupancy & "," & _
                            LarRow.loan_amount & ","
                If HMDARawData.strAppName = "HMDA" Then
                    strRecord &= LarRow.preapprovals & ","
                Else
                    strRecord &= ","
                End If
                strRecord = strRecord & LarRow.action_type & "," & _
                             LarRow.msa_code & "," & _
                             LarRow.state_code & "," & _
                             LarRow.county_code & "," & _
                             LarRow.tract_code & "," & _
                             LarRow.applicant_ethnicity & "," & _
                             LarRow.co_applicant_ethnicity & "," & _
                             LarRow.applicant_race_1 & "," & _
                             LarRow.applicant_race_2 & "," & _
                             LarRow.applicant_race_3 & "," & _
                             LarRow.applicant_race_4 & "," & _
                             LarRow.applicant_race_5 & "," & _
                             LarRow.co_applicant_race_1 & "," & _
                             LarRow.co_applicant_race_2 & "," & _
                             LarRow.co_applicant_race_3 & "," & _
                             LarRow.co_applicant_race_4 & "," & _
                             LarRow.co_applicant_race_5 & "," & _
                             LarRow.applicant_sex & "," & _
                             LarRow.co_applicant_sex & "," & _
                             LarRow.applicant_income & "," & _
                             LarRow.purchaser_type & "," & _
                             LarRow.denial_reason_1 & "," & _
                             LarRow.denial_reason_2 & "," & _
                             LarRow.denial_reason_3 & ","
                If HMDARawData.strAppName = "HMDA" Then
                    strRecord = strRecord & LarRow.rate_spread & "," & _
                                LarRow.HOEPA_status & ","
                Else
                    ' Two commas stand in for the rate_spread and HOEPA_status columns.
                    strRecord &= ",,"
                End If
                strRecord = strRecord & LarRow.lien_status & "," & _
                                  LarRow.edit_status & "," & _
                                  LarRow.sequence & "," & _
                                  LarRow.population & "," & _
                                  LarRow.minority_population_percent & "," & _
                                  LarRow.median_income & "," & _
                                  LarRow.tract_msa_income_percent & "," & _
                                  LarRow.owner_occ_units & "," & _
                                  LarRow.owner_occ_1_to_4_family & "," & _
                                  LarRow.app_date_pre_2004
            ' Fixed width: each value is followed by a fill count equal to the field width minus
            ' the value's length, e.g. respid "12345" in a 10-wide field gets a fill of 5.
            Case "DAT"
                strRecord = LarRow.year & _
                            HMDARawData.FillStringWithSpaces(4 - LarRow.year.Length) & _
                            LarRow.respid & _
                            HMDARawData.FillStringWithSpaces(10 - LarRow.respid.Length) & _
                            LarRow.agycd & _
                            HMDARawData.FillStringWithSpaces(1 - LarRow.agycd.Length) & _
                            LarRow.loan_type & _
                            HMDARawData.FillStringWithSpaces(1 - LarRow.loan_type.Length) & _
                            LarRow.property_type & _
                            HMDARawData.FillStringWithSpaces(1 - LarRow.property_type.Length) & _
                            LarRow.loan_purpose & _
                            HMDARawData.FillStringWithSpaces(1 - LarRow.loan_purpose.Length) & _
                            LarRow.occupancy & _
                            HMDARawData.FillStringWithSpaces(1 - LarRow.occupancy.Length) & _
                            LarRow.loan_amount & _
                            HMDARawData.FillStringWithSpaces(5 - LarRow.loan_amount.Length)
                If HMDARawData.strAppName = "HMDA" Then
                    strRecord &= LarRow.preapprovals & _
                                 HMDARawData.FillStringWithSpaces(1 - LarRow.preapprovals.Length)
                Else
                    ' One blank takes the place of the one-character preapprovals field.
                    strRecord &= " "
                End If
                strRecord = strRecord & LarRow.action_type & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.action_type.Length) & _
                             LarRow.msa_code & _
                             HMDARawData.FillStringWithSpaces(5 - LarRow.msa_code.Length) & _
                             LarRow.state_code & _
                             HMDARawData.FillStringWithSpaces(2 - LarRow.state_code.Length) & _
                             LarRow.county_code & _
                             HMDARawData.FillStringWithSpaces(3 - LarRow.county_code.Length) & _
                             LarRow.tract_code & _
                             HMDARawData.FillStringWithSpaces(7 - LarRow.tract_code.Length) & _
                             LarRow.applicant_ethnicity & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.applicant_ethnicity.Length) & _
                             LarRow.co_applicant_ethnicity & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.co_applicant_ethnicity.Length) & _
                             LarRow.applicant_race_1 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.applicant_race_1.Length) & _
                             LarRow.applicant_race_2 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.applicant_race_2.Length) & _
                             LarRow.applicant_race_3 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.applicant_race_3.Length) & _
                             LarRow.applicant_race_4 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.applicant_race_4.Length) & _
                             LarRow.applicant_race_5 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.applicant_race_5.Length) & _
                             LarRow.co_applicant_race_1 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.co_applicant_race_1.Length) & _
                             LarRow.co_applicant_race_2 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.co_applicant_race_2.Length) & _
                             LarRow.co_applicant_race_3 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.co_applicant_race_3.Length) & _
                             LarRow.co_applicant_race_4 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.co_applicant_race_4.Length) & _
                             LarRow.co_applicant_race_5 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.co_applicant_race_5.Length) & _
                             LarRow.applicant_sex & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.applicant_sex.Length) & _
                             LarRow.co_applicant_sex & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.co_applicant_sex.Length) & _
                             LarRow.applicant_income & _
                             HMDARawData.FillStringWithSpaces(4 - LarRow.applicant_income.Length) & _
                             LarRow.purchaser_type & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.purchaser_type.Length) & _
                             LarRow.denial_reason_1 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.denial_reason_1.Length) & _
                             LarRow.denial_reason_2 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.denial_reason_2.Length) & _
                             LarRow.denial_reason_3 & _
                             HMDARawData.FillStringWithSpaces(1 - LarRow.denial_reason_3.Length)
                If HMDARawData.strAppName = "HMDA" Then
                    strRecord = strRecord & LarRow.rate_spread & _
                                HMDARawData.FillStringWithSpaces(5 - LarRow.rate_spread.Length) & _
                                LarRow.HOEPA_status & _
                                HMDARawData.FillStringWithSpaces(1 - LarRow.HOEPA_status.Length)
                Else
                    ' Six blanks take the place of rate_spread (width 5) and HOEPA_status (width
                    ' 1), keeping later fields at the same positions.
                    strRecord &= "      "
                End If
                strRecord = strRecord & LarRow.lien_status & _
                                  HMDARawData.FillStringWithSpaces(1 - LarRow.lien_status.Length) & _
                                  LarRow.edit_status & _
                                  HMDARawData.FillStringWithSpaces(1 - LarRow.edit_status.Length) & _
                                  LarRow.sequence & _
                                  HMDARawData.FillStringWithSpaces(7 - LarRow.sequence.Length) & _
                                  LarRow.population & _
                                  HMDARawData.FillStringWithSpaces(8 - LarRow.population.Length) & _
                                  LarRow.minority_population_percent & _
                                  HMDARawData.FillStringWithSpaces(6 - LarRow.minority_population_percent.Length) & _
                                  LarRow.median_income & _
                                  HMDARawData.FillStringWithSpaces(8 - LarRow.median_income.Length) & _
                                  LarRow.tract_msa_income_percent & _
                                  HMDARawData.FillStringWithSpaces(6 - LarRow.tract_msa_income_percent.Length) & _
                                  LarRow.owner_occ_units & _
                                  HMDARawData.FillStringWithSpaces(8 - LarRow.owner_occ_units.Length) & _
                                  LarRow.owner_occ_1_to_4_family & _
                                  HMDARawData.FillStringWithSpaces(8 - LarRow.owner_occ_1_to_4_family.Length) & _
                                  LarRow.app_date_pre_2004 & _
                                  HMDARawData.FillStringWithSpaces(1 - LarRow.app_date_pre_2004.Length)
        End Select
        ' The whole record is uppercased, and an unrecognised file type returns an empty string.
        Return strRecord.ToUpper
    End Function

    ''' <summary>
    ''' Formats one institution (TS) row in the chosen file type, with the parent institution fields
    ''' left empty for non-HMDA apps.
    ''' </summary>
    Private Function BuildTSRow(ByVal strFileType As String, ByVal row As dsPanelTS.hmda_panel_tsRow) As String

        Dim strRecord As String = ""

        Select Case strFileType.ToUpper
            Case "TXT"
                strRecord = row.year & Chr(9) & _
                            row.respid & Chr(9) & _
                            row.agycd & Chr(9) & _
                            row.ts_tax_id & Chr(9) & _
                            row.ts_name & Chr(9) & _
                            row.ts_address & Chr(9) & _
                            row.ts_city & Chr(9) & _
                            row.ts_state & Chr(9) & _
                            row.ts_zip & Chr(9)
                If HMDARawData.strAppName = "HMDA" Then
                    strRecord = strRecord & row.parent_name & Chr(9) & _
                                row.parent_address & Chr(9) & _
                                row.parent_city & Chr(9) & _
                                row.parent_state & Chr(9) & _
                                row.parent_zip & Chr(9)
                Else
                    ' Five tabs stand in for the five parent fields: name, address, city, state
                    ' and zip.
                    strRecord &= Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9)
                End If
                strRecord = strRecord & row.panel_name & Chr(9) & _
                             row.panel_city & Chr(9) & _
                             row.panel_state & Chr(9) & _
                             row.panel_assets & Chr(9) & _
                             row.panel_other_lender & Chr(9) & _
                             row.panel_region & Chr(9) & _
                             row.record_count & Chr(9) & _
                             row.validity_error
            Case "CSV"
                strRecord = row.year & "," & _
                            row.respid & "," & _
                            row.agycd & "," & _
                            row.ts_tax_id & ","

                ' Text fields are wrapped in double quotes when they contain a comma past position
                ' 0, e.g. Smith, Inc becomes "Smith, Inc"; a comma at position 0 does not trigger
                ' quoting.
                If row.ts_name.IndexOf(",") > 0 Then
                    strRecord = strRecord & Chr(34) & row.ts_name & Chr(34) & ","
                Else
                    strRecord = strRecord & row.ts_name & ","
                End If

                If row.ts_address.IndexOf(",") > 0 Then
                    strRecord = strRecord & Chr(34) & row.ts_address & Chr(34) & ","
                Else
                    strRecord = strRecord & row.ts_address & ","
                End If

                If row.ts_city.IndexOf(",") > 0 Then
                    strRecord = strRecord & Chr(34) & row.ts_city & Chr(34) & ","
                Else
                    strRecord = strRecord & row.ts_city & ","
                End If
                strRecord = strRecord & row.ts_state & "," & _
                             row.ts_zip & ","

                If HMDARawData.strAppName = "HMDA" Then
                    If row.parent_name.IndexOf(",") > 0 Then
                        strRecord = strRecord & Chr(34) & row.parent_name & Chr(34) & ","
                    Else
                        strRecord = strRecord & row.parent_name & ","
                    End If
                    If row.parent_address.IndexOf(",") > 0 Then
                        strRecord = strRecord & Chr(34) & row.parent_address & Chr(34) & ","
                    Else
                        strRecord = strRecord & row.parent_address & ","
                    End If
                    If row.parent_city.IndexOf(",") > 0 Then
                        strRecord = strRecord & Chr(34) & row.parent_city & Chr(34) & ","
                    Else
                        strRecord = strRecord & row.parent_city & ","
                    End If
                    strRecord = strRecord & row.parent_state & "," & _
                                 row.parent_zip & ","
                Else
                    ' Five empty columns stand in for the parent name, address, city, state and
                    ' zip.
                    strRecord &= ",,,,,"
                End If
                If row.panel_name.IndexOf(",") > 0 Then
                    strRecord = strRecord & Chr(34) & row.panel_name & Chr(34) & ","
                Else
                    strRecord = strRecord & row.panel_name & ","
                End If

                If row.panel_city.IndexOf(",") > 0 Then
                    strRecord = strRecord & Chr(34) & row.panel_city & Chr(34) & ","
                Else
                    strRecord = strRecord & row.panel_city & ","
                End If
                strRecord = strRecord & row.panel_state & "," & _
                                 row.panel_assets & "," & _
                                 row.panel_other_lender & "," & _
                                 row.panel_region & "," & _
                                 row.record_count & "," & _
                                 row.validity_error
            Case "DAT"
                ' The year is formatted to four digits instead of being padded, e.g. 7 becomes
                ' 0007.
                strRecord = (row.year).ToString("0000") & _
                            row.respid & _
                            HMDARawData.FillStringWithSpaces(10 - row.respid.Length) & _
                            row.agycd & _
                            HMDARawData.FillStringWithSpaces(1 - row.agycd.Length) & _
                            row.ts_tax_id & _
                            HMDARawData.FillStringWithSpaces(10 - row.ts_tax_id.Length) & _
                            row.ts_name & _
                            HMDARawData.FillStringWithSpaces(30 - row.ts_name.Length) & _
                            row.ts_address & _
                            HMDARawData.FillStringWithSpaces(40 - row.ts_address.Length) & _
                            row.ts_city & _
                            HMDARawData.FillStringWithSpaces(25 - row.ts_city.Length) & _
                            row.ts_state & _
                            HMDARawData.FillStringWithSpaces(2 - row.ts_state.Length) & _
                            row.ts_zip & _
                            HMDARawData.FillStringWithSpaces(10 - row.ts_zip.Length)

                If HMDARawData.strAppName = "HMDA" Then
                    strRecord = strRecord & row.parent_name & _
                                HMDARawData.FillStringWithSpaces(30 - row.parent_name.Length) & _
                                row.parent_address & _
                                HMDARawData.FillStringWithSpaces(40 - row.parent_address.Length) & _
                                row.parent_city & _
                                HMDARawData.FillStringWithSpaces(25 - row.parent_city.Length) & _
                                row.parent_state & _
                                HMDARawData.FillStringWithSpaces(2 - row.parent_state.Length) & _
                                row.parent_zip & _
                                HMDARawData.FillStringWithSpaces(10 - row.parent_zip.Length)
                Else
                    ' 107 is the combined width of the parent fields: 30 + 40 + 25 + 2 + 10.
                    strRecord &= HMDARawData.FillStringWithSpaces(107)
                End If
                strRecord = strRecord & row.panel_name & _
                            HMDARawData.FillStringWithSpaces(30 - row.panel_name.Length) & _
                            row.panel_city & _
                            HMDARawData.FillStringWithSpaces(25 - row.panel_city.Length) & _
                            row.panel_state & _
                            HMDARawData.FillStringWithSpaces(2 - row.panel_state.Length) & _
                            row.panel_assets.ToString("0000000000") & _
                            row.panel_other_lender.ToString("0") & _
                            row.panel_region.ToString("00") & _
                            row.record_count.ToString("0000000000") & _
                            row.validity_error & _
                            HMDARawData.FillStringWithSpaces(1 - row.validity_error.Length)

        End Select

        ' The whole record is uppercased before it is written.
        Return strRecord.ToUpper

    End Function

    ''' <summary>
    ''' Formats one MSA/MD code and name; the type is matched without ToUpper, so callers must pass
    ''' TXT, CSV or DAT in uppercase, as ExportAllMSADescription does.
    ''' </summary>
    Private Function BuildMSADescriptionRow(ByVal strFileType As String, ByVal drow As DataRow) As String
        Dim strRecord As String = ""
        ' The code is zero-padded to five digits, e.g. 123 becomes 00123; this conversion runs
        ' outside the Try, so a bad value throws straight to the caller.
        Dim strMSACode As String = Convert.ToInt32(drow("msa_code")).ToString("00000")
        Dim strMSAName As String = Convert.ToString(drow("msa_name"))

        Try
            Select Case strFileType
                Case "TXT"
                    strRecord = strMSACode & Chr(9) & strMSAName
                Case "CSV"
                    ' In CSV the name is always wrapped in double quotes, whether or not it
                    ' contains a comma.
                    strRecord = strMSACode & "," & Chr(34) & strMSAName & Chr(34)
                Case "DAT"
                    ' In DAT the name starts right after the five-digit code and is filled to a
                    ' width of 50.
                    strRecord = strMSACode & strMSAName & _
                                HMDARawData.FillStringWithSpaces(50 - strMSAName.Length)

            End Select
            Return strRecord.ToUpper

        Catch ex As Exception
            ' Exceptions go back to ExportAllMSADescription, whose Catch shows and logs them.
            Throw ex
        End Try

    End Function

#End Region

End Class
