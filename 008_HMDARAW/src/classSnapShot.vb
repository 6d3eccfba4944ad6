' Saves the current search results as a snapshot database file and loads saved snapshots back into
' the search screen. SaveSnapShot resets the counters and checks the history for identical
' criteria. It then builds a file name from the user's title, copies a template database to that
' path and calls CreateSnapshot to fill it, then adds a history row and writes the history XML.
' CreateSnapshot counts matching records into intSnapShotTotal, which SaveSnapShot then shows and
' stores as the row count. LoadSnapShot reads a history row back and restores its criteria; when
' the file still exists, it points the filename and path properties at it before asking the
' display class to show it.
Imports System.IO
''' <summary>
''' Holds the title, file and counters of the snapshot being saved or loaded; Initialize must run
''' before each save so the counts and the cancel flag start from zero.
''' </summary>
Public Class classSnapShot
    ''' <summary>
    ''' One slot per CD, sized to HMDARawData.intCDCount in the constructor and zeroed by
    ''' Initialize.
    ''' </summary>
    Public intCurrentDisks() As Integer
    Private _strSnapShotTitle As String
    ''' <summary>
    ''' Record count set by CreateSnapshot; SaveSnapShot shows it in the total label and stores it
    ''' as row_count, and LoadSnapShot sets it from a history row.
    ''' </summary>
    Private intSnapShotTotal As Integer
    Private _strSnapshotFilename As String
    Private _strSnapshotFilePath As String
    ''' <summary>
    ''' Supplies the main and advanced criteria, record counts, disk space check, state list and
    ''' per-state totals that the snapshot steps read.
    ''' </summary>
    Public _classLARUtility As New classLARUtility
    Public Property strSnapShotTitle() As String
        Get
            Return _strSnapShotTitle
        End Get
        Set(ByVal Value As String)
            _strSnapShotTitle = Value
        End Set
    End Property
    Public Property strSnapshotFilename() As String
        Get
            Return _strSnapshotFilename
        End Get
        Set(ByVal Value As String)
            _strSnapshotFilename = Value
        End Set
    End Property
    Public Property strSnapshotFilePath() As String
        Get
            Return _strSnapshotFilePath
        End Get
        Set(ByVal Value As String)
            _strSnapshotFilePath = Value
        End Set
    End Property
    Private _intCurrentTotal As Integer
    ''' <summary>
    ''' Cancellation flag that CreateSnapshot checks after each state; it is set when a retrieval
    ''' returns -1, and other code can set it through blnProgressCancel.
    ''' </summary>
    Private _blnProgressCancel As Boolean = False
    Public Sub New()
        InitializeCDCountArrays()
    End Sub
    Public Property intCurrentTotal() As Integer
        Get
            Return _intCurrentTotal
        End Get
        Set(ByVal Value As Integer)
            _intCurrentTotal = Value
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
    Private Sub InitializeCDCountArrays()
        ' ReDim takes an upper bound, so intCDCount - 1 gives intCDCount elements; a count of 3
        ' gives indices 0 to 2. intCDCount must already be set when the class is constructed.
        ReDim intCurrentDisks(HMDARawData.intCDCount - 1)
    End Sub
    ''' <summary>
    ''' Called at the start of SaveSnapShot so the disk counts, the starting total in the progress
    ''' message and the cancel flag from an earlier run do not carry into a new snapshot; it also
    ''' resets the LAR utility.
    ''' </summary>
    Public Sub Initialize()

        For i As Integer = 0 To HMDARawData.intCDCount - 1
            intCurrentDisks(i) = 0
        Next
        _intCurrentTotal = 0
        intSnapShotTotal = 0
        _blnProgressCancel = False
        _classLARUtility.Initialize()

    End Sub
    ''' <summary>
    ''' Any step that returns -1, or a cancelled dialog, ends the save early. An exception is logged
    ''' and the partly written file is deleted. The Finally block closes the title dialog and
    ''' reactivates the main frame in every case.
    ''' </summary>
    Public Sub SaveSnapShot()
        Dim i, j As Integer
        Dim snap As dsSnapshot.SnapShotHistoryRow

        Dim frmNewSnapShot As New frmNewSnapShot
        Dim dv As DataView

        Dim strExtSearchCriteria As String
        Dim strShortSnapShotTitle As String = ""
        Dim strSnapShotTitle As String = ""
        Dim strMainSearchCriteria As String
        Dim strICSearchFileName As String
        Dim strSnapshotFileName As String = ""
        Dim strOrigSnapShotFileName As String
        Dim strOrigSnapShotTitle As String
        Dim intCount As Integer

        Try

            Call Initialize()

            'Reset the main select criteria
            'Get the advanced criteria (Extension search)
            strMainSearchCriteria = _classLARUtility._classLARSearchParameters.GetMainCriteriaString()
            strExtSearchCriteria = _classLARUtility._classAdvancedLARSearchParameters.GetAdvancedCriteriaString()

            If HMDARawData.dsSnapshot1.SnapShotHistory.Rows.Count > 0 Then
                dv = New DataView(HMDARawData.dsSnapshot1.Tables(0))
                ' Quotes inside the criteria are doubled because DataView filter expressions
                ' delimit strings with single quotes; without this, a criterion containing an
                ' apostrophe would break the filter.
                dv.RowFilter = "main_selection='" & strMainSearchCriteria.Replace("'", "''") & "' AND ext_selection='" & strExtSearchCriteria.Replace("'", "''") & "'"
                ' A match only asks the user; answering Yes carries on and builds another snapshot
                ' with the same criteria.
                If dv.Count > 0 Then
                    If MessageBox.Show("The snapshot with the same selection criteria already exists." & _
                                        vbCr + vbCrLf + "Do you want to recreate it anyway?", HMDARawData.strAppTitle, _
                                        MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) _
                                        = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If
            End If

            'Prompt for Snapshot Title
            If frmNewSnapShot.ShowDialog(classReferenceManager._frmLarSearch) = Windows.Forms.DialogResult.Cancel Then
                MessageBox.Show("User cancelled saving the snapshot.", HMDARawData.strAppTitle)
                Exit Sub
            End If

            ' The title is read from _strSnapShotTitle, so it must be set when the dialog returns.
            ' Only its first 16 characters are used, and each listed character becomes an
            ' underscore: "Q3 Report: Boston area" becomes "Q3 Report: Bosto", then
            ' "Q3_Report__Bosto".
            If _strSnapShotTitle.Length > 16 Then
                strShortSnapShotTitle = _strSnapShotTitle.Substring(0, 16)
            Else
                strShortSnapShotTitle = _strSnapShotTitle
            End If
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("\", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("#", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("*", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("/", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace(".", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace(":", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace(";", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace(" ", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace(Chr(34), "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("'", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("{", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("}", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("<", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace(">", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("(", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace(")", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("^", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("%", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("$", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("!", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("@", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("|", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("[", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("]", "_")
            strShortSnapShotTitle = strShortSnapShotTitle.Replace("?", "_")

            ' The base name sits in the application directory with no extension, so the loop below
            ' can add a suffix before ".sdf".
            strSnapShotTitle = HMDARawData.strAppDir & "\" & strShortSnapShotTitle
            strSnapshotFileName = strSnapShotTitle

            ' intCount starts at 0, so suffixes begin at ~1; with X.sdf and X~1.sdf already
            ' present, the suggested name becomes X~2.sdf.
            While File.Exists(strSnapshotFileName & ".sdf")
                intCount = intCount + 1
                strSnapshotFileName = strSnapShotTitle & "~" & intCount.ToString()
            End While

            strSnapShotTitle = strSnapshotFileName & ".sdf"

            Dim oSFD As New SaveFileDialog

            With oSFD
                .Title = "Select File"
                ' The generated name is only a suggestion; the path the user picks replaces it,
                ' and cancelling ends the save before any file is touched.
                .FileName = strSnapShotTitle
                .DefaultExt = "SDF"
                .CheckPathExists = True
                .Filter = "Snapshot Database Files (*.SDF)|*.SDF"

                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    strSnapShotTitle = .FileName
                Else
                    Exit Sub
                End If
            End With
            ' Lets the screen repaint after the dialog closes and before the long work below.
            Application.DoEvents()

            ' Takes the text after the last backslash and drops the last three characters (the
            ' extension letters); the result is the short name stored as the history file_name.
            i = strSnapShotTitle.LastIndexOf("\") + 1
            strShortSnapShotTitle = strSnapShotTitle.Substring(i, strSnapShotTitle.Length - i - 3)

            'Check to see if snapshot name is unique, if not then reset the file name with a sequential number
            If HMDARawData.dsSnapshot1.SnapShotHistory.Rows.Count > 0 Then

                dv = New DataView(HMDARawData.dsSnapshot1.Tables(0))
                ' Find needs the view sorted on file_name. The loop appends _1, _2 and so on to
                ' both the short name and the full path until the short name is no longer in the
                ' history.
                dv.Sort = "file_name"
                intCount = 1
                strOrigSnapShotTitle = strSnapShotTitle
                strOrigSnapShotFileName = strShortSnapShotTitle
                While (dv.Find(strOrigSnapShotFileName)) > -1
                    strOrigSnapShotTitle = strSnapShotTitle.Substring(0, strSnapShotTitle.Length - 3) & "_" & intCount.ToString() & ".sdf"
                    strOrigSnapShotFileName = strShortSnapShotTitle & "_" & intCount.ToString()
                    intCount = intCount + 1
                End While
                strSnapShotTitle = strOrigSnapShotTitle
                strShortSnapShotTitle = strOrigSnapShotFileName

            End If

            'Save over any existing snapshots with the same title
            If File.Exists(strSnapShotTitle) Then
                ' Removes any file already at the final path; if it cannot be removed,
                ' DeleteSnapshotFile shows a message and the save stops.
                If DeleteSnapshotFile(strSnapShotTitle) = -1 Then Exit Sub
            End If

            ' The new snapshot starts as a copy of temp_snapshot.sdf from the application
            ' directory, and CreateSnapshot then fills it.
            If FileCopy(HMDARawData.strAppDir & "\" & "temp_snapshot.sdf", strSnapShotTitle) = -1 Then Exit Sub

            ' A failed or cancelled fill deletes the copied file, so no database is left without a
            ' history row.
            If CreateSnapshot(strShortSnapShotTitle, strSnapShotTitle) = -1 Then
                DeleteSnapShot(strShortSnapShotTitle, strSnapShotTitle)
                Exit Sub
            End If

            ' intSnapShotTotal here is the count CreateSnapshot has just set.
            classReferenceManager._frmLarSearch.lblTotalCount.Text = "Total Record Count: " & intSnapShotTotal.ToString
            classReferenceManager._frmLarSearch.lblMaxCount.Text = ""

            'Create the history information
            snap = HMDARawData.dsSnapshot1.SnapShotHistory.NewSnapShotHistoryRow()
            ' The row keeps the full title as entered, not the shortened one, and both criteria
            ' strings, so the duplicate check above and LoadSnapShot can match and restore them.
            snap.BeginEdit()
            snap.add_date_time = Now.ToString()
            snap.report_desc = _strSnapShotTitle
            snap.main_selection = strMainSearchCriteria
            snap.ext_selection = strExtSearchCriteria
            snap.file_name = strShortSnapShotTitle
            snap.file_path = strSnapShotTitle
            snap.row_count = intSnapShotTotal
            snap.EndEdit()

            HMDARawData.dsSnapshot1.SnapShotHistory.AddSnapShotHistoryRow(snap)

            'Update the XML History file
            If HMDARawData.WriteSnapShotXML() = -1 Then Exit Sub

            ' The display code uses these properties to know which file to read when the snapshot
            ' is viewed.
            _strSnapshotFilename = strShortSnapShotTitle
            _strSnapshotFilePath = strSnapShotTitle

            'Rebuild the snapshot history
            classReferenceManager._frmLarSearch.BuildSnapShotArray()

            'In case the snapshot is exactly the same pool as the current search critera display it
            classReferenceManager._frmLarSearch.blnSnapShot = True
            classReferenceManager._frmLarSearch.lblSnapShot.Visible = True
            
        Catch eException As Exception
            ' Both names may still be empty, or hold only the suggested path, when an early step
            ' throws; DeleteSnapShot skips empty values and missing files.
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", eException, True)
            'Delete the new snapshot file
            DeleteSnapShot(strShortSnapShotTitle, strSnapShotTitle)
        Finally
            If Not frmNewSnapShot Is Nothing Then
                If frmNewSnapShot.Visible Then frmNewSnapShot.Close()
            End If
            classReferenceManager._frmFrame.Activate()
        End Try

    End Sub
    ''' <summary>
    ''' Fills the snapshot database at strFilePath and returns 1 on success. It returns -1 when
    ''' nothing matches, the count warning is declined, disk space is short or the run is cancelled.
    ''' Exceptions are rethrown for SaveSnapShot to log. The Finally block restores the cursor,
    ''' re-enables the search controls and closes the progress form on every path.
    ''' </summary>
    Private Function CreateSnapshot(ByVal strFileName As String, ByVal strFilePath As String) As Integer
        Dim i, j, k, intDisk, intCDIndex As Integer
        Dim lngDiskCount(HMDARawData.intCDCount - 1) As Long
        Dim classParamObject As classParamObject

        Try

            HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)
            classReferenceManager._frmLarSearch.SetControls(False)

            'Re(Open) the snapshot database connection
            classDBManager.SetupSnapshotDatabaseConnection(strFileName, strFilePath)

            'Obtain a count of records that match the main select criteria
            intSnapShotTotal = _classLARUtility.RetrieveRecordCountWithMainCriteria()
            'Obtain a count of records that match the ext select criteria
            'Note: only the advanced code set is used to insert the records into the snapshot
            'database because those are the only 2 codesets that rows are unique to
            If _classLARUtility._classAdvancedLARSearchParameters.blnHasAdvanced Then
                ' When advanced criteria exist, their count replaces the main count, and -1 from
                ' this call is treated as a user cancel.
                intSnapShotTotal = _classLARUtility.RetrieveRecordCountWithAdvancedCriteria()
                If intSnapShotTotal = -1 Then
                    _classLARUtility.DisplayCancelMessage("SNAPSHOT")
                    Return -1
                End If
            End If

            ' Also catches a main-criteria count of zero or below when there are no advanced
            ' criteria.
            If intSnapShotTotal <= 0 Then
                classLARUtility.DisplayNoMatchingRecordWarning()
                Return -1
            End If

            'If the count is over the presumed limit display a warning.
            If classLARUtility.DisplayRecordCountWarning(intSnapShotTotal, "SNAPSHOT") = -1 Then
                Return -1
            End If

            Application.DoEvents()

            'Check the temp disk space first
            If _classLARUtility.CheckDiskSpace(strFilePath.Substring(0, 2), "TXT", intSnapShotTotal) = -1 Then
                Return -1
            End If

            ' Carries both criteria sets and the totals to classDBManager.RetrieveLAR; the state,
            ' disk and record total are overwritten for each state in the loop below.
            classParamObject = New classParamObject
            classParamObject.MainCriteria = _classLARUtility._classLARSearchParameters
            classParamObject.AdvCriteria = _classLARUtility._classAdvancedLARSearchParameters
            classParamObject.intTotalRecords = intSnapShotTotal
            classParamObject.intTotalDisks = _classLARUtility.intTotalDisks
            'As this is only an result file on the key data elements
            classParamObject.strOperationType = "SNAPSHOT"
            classParamObject.strDataSourceType = "DISK"

            classLARUtility.OpenProgressBar(intSnapShotTotal, "SNAPSHOT", "Creating Snapshot")
            ' intCurrentTotal is 0 here because SaveSnapShot calls Initialize first.
            classReferenceManager._frmProgress.Progress(0, "Writing record " & intCurrentTotal & " of " & intSnapShotTotal.ToString)

            ' For the PMIC application without location criteria, one retrieval covers everything.
            ' Otherwise there is one retrieval per entry of intStates from 0 to intUpperBound,
            ' each with that state's own record total.
            If (HMDARawData.strAppName = "PMIC") And (_classLARUtility._classLARSearchParameters.blnLocation = False) Then
                'Add all matching records to the file
                If classDBManager.RetrieveLAR(classParamObject) = -1 Then
                    _blnProgressCancel = True
                End If
            Else
                For k = 0 To _classLARUtility.intUpperBound
                    intDisk = _classLARUtility.intStates(k)
                    ' The region code of the state is what goes into intDisk, while intState holds
                    ' the state value itself.
                    intCDIndex = HMDARawData.GetRegionCode(intDisk)

                    classParamObject.intState = intDisk
                    classParamObject.intDisk = intCDIndex
                    classParamObject.intTotalRecords = _classLARUtility.intStateTotal(k)

                    'Add all matching records to the file
                    If classDBManager.RetrieveLAR(classParamObject) = -1 Then
                        _blnProgressCancel = True
                        Exit For
                    End If
                    ' Also stops when the flag was set from outside this loop during a retrieval.
                    If _blnProgressCancel Then Exit For
                Next k
            End If

            ' The progress form is closed before the result message; the Finally block checks
            ' Visible, so it does not close the form a second time.
            classReferenceManager._frmProgress.Close()

            If _blnProgressCancel Then
                MessageBox.Show("Snapshot cancelled!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return -1
            Else
                MessageBox.Show("Snapshot completed!", HMDARawData.strAppTitle)
            End If

            Return 1

        Catch eException As Exception
            Throw eException
        Finally
            Call HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
            Call classReferenceManager._frmLarSearch.SetControls(True)
            If Not classReferenceManager._frmProgress Is Nothing Then
                If classReferenceManager._frmProgress.Visible Then classReferenceManager._frmProgress.Close()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Lets the user pick a saved snapshot, restores its criteria to the search screen and, when
    ''' its database file exists, shows its records. Errors are logged, and the Finally block
    ''' restores the cursor.
    ''' </summary>
    Public Sub LoadSnapShot()
        Dim i As Integer
        Dim blnFileError As Boolean
        Dim strFileName As String = ""
        Dim strFilePath As String = ""
        Dim strMainSelection As String = ""
        Dim strExtSelection As String = ""
        Dim intRowCount As Integer

        Try
            HMDARawData.SetCursorForMainLARScreenControls(Cursors.WaitCursor)
            If HMDARawData.dsSnapshot1.SnapShotHistory.Rows.Count = 0 Then
                MessageBox.Show("There are no saved snapshots to view!", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            Dim fm As New frmViewSnapshot()

            'If the users cancels the snapshot to view don't load it
            If fm.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            Application.DoEvents()

            Dim dv As DataView = New DataView(HMDARawData.dsSnapshot1.SnapShotHistory)
            dv.Sort = "report_desc"
            ' Find on the report_desc sort returns the index of a row whose title equals
            ' _strSnapShotTitle, or -1; the title must be set by the time the view dialog returns.
            i = dv.Find(_strSnapShotTitle)
            'If the snapshot is not in the snapshot history exit
            If i < 0 Then
                MessageBox.Show("The selected snapshot title: " & _strSnapShotTitle & " was not found in the snapshot history", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            strFileName = Convert.ToString(dv.Item(i)("file_name"))
            strFilePath = Convert.ToString(dv.Item(i)("file_path"))
            strMainSelection = Convert.ToString(dv.Item(i)("main_selection"))
            strExtSelection = Convert.ToString(dv.Item(i)("ext_selection"))
            intRowCount = Convert.ToInt32(dv.Item(i)("row_count"))

            ' A missing file does not stop the load if the user agrees: the criteria are still
            ' restored, but blnFileError keeps the record display below from running.
            If Not File.Exists(strFilePath) Then
                blnFileError = True
                If MessageBox.Show("The database file for the snapshot does not exist!  Do you want to load the snapshot criteria instead?", HMDARawData.strAppTitle, _
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                Application.DoEvents()
            End If

            Call classReferenceManager._frmLarSearch.ResetScreen()

            classReferenceManager._frmLarSearch._ucSearch.ExtractMainCriteria(strMainSelection)
            classReferenceManager._frmLarSearch._ucSearch.strLastColumn = ""
            classReferenceManager._frmLarSearch._ucAdvancedSearch.ExtractAdvancedCriteria(strExtSelection)

            Application.DoEvents()

            'Rebuild the snapshot history
            Call classReferenceManager._frmLarSearch.BuildSnapShotArray()

            ' The advanced panel is collapsed only when the form's blnSnapShotAdvanced flag is
            ' False; otherwise it is left as it was.
            If classReferenceManager._frmLarSearch.blnSnapShotAdvanced = False Then
                classReferenceManager._frmLarSearch.pnlAdvancedSearch.Visible = False
                classReferenceManager._frmLarSearch.btnAdvanced.Text = "&Advanced"
            End If

            classReferenceManager._frmLarSearch.SetButtons()

            ' The file name, path and row count are assigned before RetrieveFromSnapShot is
            ' called, so they describe the selected snapshot when it runs.
            If (strFileName <> "" And strFileName IsNot Nothing) And Not blnFileError Then
                'Assign the values to the class variables in order to view the snapshot
                strSnapshotFilename = strFileName
                strSnapshotFilePath = strFilePath
                intSnapShotTotal = intRowCount
                classReferenceManager._frmLarSearch.blnSnapShot = True
                classReferenceManager._frmLarSearch.lblSnapShot.Visible = True
                'Retrieve and display the snapshot file
                classReferenceManager._classDisplayLAR.RetrieveFromSnapShot()

            End If

            Application.DoEvents()

        Catch eException As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", eException, True)
        Finally
            Call HMDARawData.SetCursorForMainLARScreenControls(Cursors.Default)
            classReferenceManager._frmFrame.Activate()
        End Try

    End Sub
    ''' <summary>
    ''' Shared, so it can be called without an instance. It deletes strFilePath only when both
    ''' arguments are non-empty and the file exists; the read-only attribute is cleared first
    ''' because File.Delete refuses read-only files. Errors are logged and shown, not thrown, so the
    ''' caller carries on.
    ''' </summary>
    Public Shared Sub DeleteSnapShot(ByVal strFileName As String, ByVal strFilePath As String)

        Try
            If strFileName Is Nothing Or strFilePath Is Nothing Then
                Exit Sub
            End If
            If strFilePath.Length > 0 And strFileName.Length > 0 Then
                'Check if the file exists
                If File.Exists(strFilePath) Then
                    'Remove the read only attribute
                    File.SetAttributes(strFilePath, FileAttributes.Normal)
                    'Delete the file
                    File.Delete(strFilePath)
                End If
            End If
        Catch eException As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", eException, True)
            MessageBox.Show("Error: Cannot delete snapshot.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub
    ''' <summary>
    ''' Returns 1 when the file is absent or was removed, and -1 when it still exists after the
    ''' delete. Exceptions are not caught here and reach SaveSnapShot's handler.
    ''' </summary>
    Private Function DeleteSnapshotFile(ByVal strFilePath As String) As Integer
        'Delete an existing snapshot file
        If File.Exists(strFilePath) Then
            'Remove the read only attribute
            File.SetAttributes(strFilePath, FileAttributes.Normal)
            File.Delete(strFilePath)
            If File.Exists(strFilePath) Then
                MessageBox.Show("Cannot remove snapshot file: " & strFilePath & ".  Aborting Snapshot!", HMDARawData.strAppTitle)
                Return -1
            End If
        End If

        Return 1

    End Function
    ''' <summary>
    ''' Returns 1 on success. It returns -1 with a message when the template is missing, an existing
    ''' destination cannot be removed or the copy is not found afterwards, and -1 after logging any
    ''' exception.
    ''' </summary>
    Private Function FileCopy(ByVal strSource As String, _
                                ByVal strDestination As String) As Integer

        Try
            If Not File.Exists(strSource) Then
                MessageBox.Show("The template snapshot database file not found! Aborting snapshot creation!", HMDARawData.strAppTitle)
                Return -1
            End If

            'Check if the destination file already exists
            If File.Exists(strDestination) Then
                'Remove the read only attribute
                File.SetAttributes(strDestination, FileAttributes.Normal)
                'Delete the old temp file
                File.Delete(strDestination)
                If File.Exists(strDestination) Then
                    MessageBox.Show("Cannot remove existing snapshot database file: " & strDestination & ".  Aborting snapshot creation!", HMDARawData.strAppTitle)
                    Return -1
                End If
            End If

            ' The overwrite flag is passed even though any existing destination was removed above.
            File.Copy(strSource, strDestination, True)
            If Not File.Exists(strDestination) Then
                MessageBox.Show("The new snapshot database file not found! .  Aborting snapshot creation!", HMDARawData.strAppTitle)
                Return -1
            End If

            Return 1

        Catch eException As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", eException, True)
            Return -1
        End Try

    End Function
    Private Function CheckRegistryKeyExists(ByVal strFileName As String) As Integer
        Dim rkTemp As Microsoft.Win32.RegistryKey
        Dim strKey As String

        strKey = "Software\ODBC\ODBC.INI\" & strFileName

        Try
            'Check if the key is already in the registry.
            rkTemp = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strKey, True)
            If rkTemp Is Nothing Then
                Return -1
            End If

            Return 1

        Catch eException As Exception
            Throw eException
        End Try

    End Function

End Class
