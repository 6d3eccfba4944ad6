' Runs the SQL Server Compact queries the application needs: opening and closing the shared
' connections, counting records, filling combo box, report and typed datasets, showing LAR search
' results, copying rows into a snapshot database and writing export files. Connections are held
' outside the class in conSqlCe, indexed by disk number with 0 as the main database, and in
' conSnapShot; nothing in the query methods opens a connection, so the open routines or
' ConnectDisk must run first. Public Retrieve and Export methods build SQL text from parameter
' objects and pass it to a few private executors: ExecuteScalar for single values, FillDataSet and
' its typed variants for tables, and reader loops that stream rows into the grid, the snapshot or
' an open file. The reader loops share running counters and a cancel flag on _classDisplayLAR,
' _classSnapshot or _classExport with the progress form, and call Application.DoEvents at
' intervals so that a cancel click can take effect during a long loop.
Imports System.Data.SqlServerCe

Public Class classDBOperations

#Region "Module level procedures accessing the open/close database connection procedures"

#Region "Subroutine OpenDatabaseConnection()"
    ''' <summary>
    ''' Opens the main connection (index 0) only when it is not already open, so a second call does
    ''' nothing; any failure from Open is passed on to the caller.
    ''' </summary>
    Public Shared Sub OpenDatabaseConnection()
        Try
            If conSqlCe(0).State <> ConnectionState.Open Then
                conSqlCe(0).Open()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Subroutine OpenDatabaseConnection(ByVal intCDNumber As Integer)"
    ''' <summary>
    ''' Works like the parameterless overload but on the connection at intCDNumber, which must be a
    ''' valid index into conSqlCe: 0 for the main database, or a disk number for that disk's own
    ''' file.
    ''' </summary>
    Public Shared Sub OpenDatabaseConnection(ByVal intCDNumber As Integer)
        Try
            If conSqlCe(intCDNumber).State <> ConnectionState.Open Then
                conSqlCe(intCDNumber).Open()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Subroutine CloseDatabaseConnection()"
    ''' <summary>
    ''' Closes the main connection only if it is open, so calling it on an already closed connection
    ''' does nothing.
    ''' </summary>
    Public Shared Sub CloseDatabaseConnection()
        If conSqlCe(0).State = ConnectionState.Open Then
            conSqlCe(0).Close()
        End If
    End Sub
#End Region

#Region "Subroutine CloseDatabaseConnection(ByVal intCDNumber As Integer)"
    ''' <summary>
    ''' Per-disk counterpart of the close above; intCDNumber must be a valid index into conSqlCe.
    ''' </summary>
    Public Shared Sub CloseDatabaseConnection(ByVal intCDNumber As Integer)
        If conSqlCe(intCDNumber).State = ConnectionState.Open Then
            conSqlCe(intCDNumber).Close()
        End If
    End Sub
#End Region

#Region "Subroutine OpenSnapshotDatabaseConnection()"
    ''' <summary>
    ''' Opens the snapshot connection if it is not open. Unlike CloseSnapshotDatabaseConnection it
    ''' reads conSnapShot without a Nothing check, so the connection object must already exist.
    ''' </summary>
    Public Shared Sub OpenSnapshotDatabaseConnection()
        Try
            If conSnapShot.State <> ConnectionState.Open Then
                conSnapShot.Open()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Subroutine CloseSnapshotDatabaseConnection()"
    ''' <summary>
    ''' Checks for a missing connection object as well as a closed one, so it can be called during
    ''' cleanup even when no snapshot was ever created.
    ''' </summary>
    Public Shared Sub CloseSnapshotDatabaseConnection()
        If Not conSnapShot Is Nothing Then
            If conSnapShot.State = ConnectionState.Open Then conSnapShot.Close()
        End If
    End Sub
#End Region

#Region "Function ConnectDisk(ByVal intDisk As Integer) as integer"
    ''' <summary>
    ''' Makes sure the database file for disk intDisk is reachable and its connection is open.
    ''' Returns -1 when CheckCDRomDrive reports -1 for that disk's path in strSDFFile and 1
    ''' otherwise; a failure to open is rethrown, not returned. The wait cursor set on the progress
    ''' form is reset in Finally on every path, including both early returns.
    ''' </summary>
    Public Function ConnectDisk(ByVal intDisk As Integer) As Integer

        Try
            ' The progress form may not exist or may be hidden, so the cursor is changed only when
            ' it is both present and visible.
            If Not _frmProgress Is Nothing AndAlso _frmProgress.Visible Then _frmProgress.Cursor = Cursors.WaitCursor

            ' The drive check comes before the state test, so a disk that cannot be reached
            ' returns -1 even if its connection was left open earlier.
            If CheckCDRomDrive(strSDFFile(intDisk)) = -1 Then Return -1

            'If previously connected to this disk and the connection hasn't been closed then leave
            If conSqlCe(intDisk).State = ConnectionState.Open Then Return 1

            ' Lets pending window messages, such as repainting the wait cursor, be handled before
            ' Open blocks the UI thread.
            Application.DoEvents()

            OpenDatabaseConnection(intDisk)
            Return 1
        Catch ex As Exception
            Throw ex
        Finally
            If Not _frmProgress Is Nothing AndAlso _frmProgress.Visible Then _frmProgress.Cursor = Cursors.Default
        End Try
    End Function
#End Region
#End Region

#Region "Module level procedures executing fill data reader, fill dataset, export and execute scalar functions"

#Region "Private Function ExecuteScalar(ByVal strSQL As String, ByVal conTemp As SqlCeConnection) as object"
    ''' <summary>
    ''' Runs strSQL on the given connection and returns the first column of the first row. A
    ''' database NULL, such as SUM over no matching rows, comes back as Nothing, and Convert.ToInt32
    ''' in the callers turns Nothing into 0, so an empty count reads as 0 instead of failing. The
    ''' command is disposed in Finally, while the connection is left open for the next query.
    ''' </summary>
    Private Function ExecuteScalar(ByVal strSQL As String, ByVal conTemp As SqlCeConnection) As Object
        Dim cmdSqlCe As New SqlCeCommand
        Dim objReturn As Object
        Dim objCount As Object

        Try
            With cmdSqlCe
                .Connection = conTemp
                .CommandText = strSQL

                objCount = .ExecuteScalar()

                If IsDBNull(objCount) Then
                    objReturn = Nothing
                Else
                    objReturn = objCount
                End If
            End With

            Return objReturn
        Catch ex As Exception
            Throw ex
        Finally
            cmdSqlCe.Dispose()
        End Try

    End Function
#End Region

#Region "Private Sub FillDataSet(ByVal ds As DataSet, ByVal strSQL As String, Optional ByVal strTableName As String = "")"
    ''' <summary>
    ''' Fills ds from strSQL, always on the main connection (index 0); disk and snapshot connections
    ''' are never used here. With strTableName empty the adapter uses its default table name, which
    ''' is why the callers that pass no name read the result through Tables(0). Fill adds rows to
    ''' whatever ds already holds, and nothing here clears it first.
    ''' </summary>
    Private Sub FillDataSet(ByVal ds As DataSet, ByVal strSQL As String, Optional ByVal strTableName As String = "")
        Dim cmdSqlCe As New SqlCeCommand
        Dim DaSqlCe As New SqlCeDataAdapter
        Dim intRowsRead As Integer

        Try
            With cmdSqlCe
                .Connection = conSqlCe(0)
                .CommandText = strSQL
                .CommandType = CommandType.Text
            End With

            With DaSqlCe
                .SelectCommand = cmdSqlCe

                If strTableName = "" Then
                    intRowsRead = .Fill(ds)
                Else
                    intRowsRead = .Fill(ds, strTableName)
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            cmdSqlCe.Dispose()
            DaSqlCe.Dispose()
        End Try

    End Sub
#End Region

#Region "Private Function ExecuteDataReader(ByVal strSQL As String) As String()"

    'Used to fill the array  with three elements
    Private Function ExecuteDataReader(ByVal strSQL As String) As String()
        ' Reads only the first row of strSQL on the main connection and copies its first three
        ' columns as strings into a fresh three-slot array. When the query returns no row, the
        ' array keeps its three empty strings. GetString fails on a NULL column, so queries passed
        ' here should not return NULLs; RetrieveStateMSACountyNames wraps each column in coalesce
        ' for this reason.
        Dim cmdSqlCe As New SqlCeCommand
        Dim dtrSqlCe As SqlCeDataReader

        Dim strNames(2) As String

        'Initialize the array to empty strings
        strNames(0) = ""
        strNames(1) = ""
        strNames(2) = ""

        Try
            With cmdSqlCe
                .Connection = conSqlCe(0)
                .CommandText = strSQL
                .CommandType = CommandType.Text

                dtrSqlCe = .ExecuteReader()
                ' Only one Read is done, so any rows after the first are ignored.
                If dtrSqlCe.Read() Then
                    strNames(0) = dtrSqlCe.GetString(0)
                    strNames(1) = dtrSqlCe.GetString(1)
                    strNames(2) = dtrSqlCe.GetString(2)
                End If
                dtrSqlCe.Close()
            End With

            Return strNames
        Catch ex As Exception
            Throw ex
        Finally
            cmdSqlCe.Dispose()
        End Try

    End Function
#End Region

#Region "Private Sub FillLARDataReader(ByVal strSQL As String, parameters As classParamObject)"
    ''' <summary>
    ''' Streams search results into _frmLarSearch.LarRowCollection, one classLarRow per row, for the
    ''' grid dgLAR. When strDataSourceType is exactly "DISK", the rows come from conSqlCe: the
    ''' disk's own connection for HMDA, the main one otherwise. Any other value reads from
    ''' conSnapShot. The loop ends early, keeping the rows already added, when the user cancels or
    ''' when the shared running total reaches intMaxDisplayCount. The counters on _classDisplayLAR
    ''' are only incremented here, never reset, so a search over several disks keeps adding to one
    ''' total.
    ''' </summary>
    Private Sub FillLARDataReader(ByVal strSQL As String, parameters As classParamObject)
        Dim cmdSqlCe As New SqlCeCommand
        Dim dtrSqlCe As SqlCeDataReader
        Dim lrwLarRow As classLarRow

        ' Interval for grid refresh, progress and DoEvents: with 1000, a 3500-row result refreshes
        ' after rows 1000, 2000 and 3000, then once more after the loop for the last 500.
        Dim intUIUpdateInterval As Integer = 1000
        Dim intRead As Integer = 0
        Dim intCDNumber As Integer = 0

        Try

            If parameters.strDataSourceType = "DISK" Then
                If strAppName = "HMDA" Then
                    cmdSqlCe.Connection = conSqlCe(parameters.intDisk)
                Else
                    cmdSqlCe.Connection = conSqlCe(0)
                End If
            Else
                cmdSqlCe.Connection = conSnapShot
            End If
            cmdSqlCe.CommandText = strSQL
            cmdSqlCe.CommandType = CommandType.Text

            dtrSqlCe = cmdSqlCe.ExecuteReader()

            Do While dtrSqlCe.Read
                ' The flag is set from outside this loop, so it can only change between reads
                ' because DoEvents runs at each refresh interval below.
                If _classDisplayLAR.blnProgressCancel = True Then       'check to see if user has pressed x on progress form
                    dtrSqlCe.Close()
                    Exit Sub
                Else
                    ' Tested before the row is counted, so exactly intMaxDisplayCount rows are
                    ' shown across all disks; the test is for equality, so it relies on the total
                    ' never starting above the limit.
                    If _classDisplayLAR.intCurrentTotal = intMaxDisplayCount Then
                        _classDisplayLAR.MaxDisplayReached()
                        dtrSqlCe.Close()
                        Exit Sub
                    End If

                    intRead += 1

                    ' An intDisk of 0 means no per-disk tally; disk n is tallied in slot n - 1 of
                    ' intCurrentDisks.
                    If parameters.intDisk > 0 Then _classDisplayLAR.intCurrentDisks(parameters.intDisk - 1) += 1
                    _classDisplayLAR.intCurrentTotal += 1

                    lrwLarRow = New classLarRow
                    ' Ordinals 0 to 44 must match the column order of LARSearchSQLForDisplay
                    ' exactly. CStr fails on a database NULL, and the display SELECT turns the
                    ' nullable census columns into 'NA' text before they reach this point.
                    lrwLarRow.sequence = CStr(dtrSqlCe(0))                                       'char(7)
                    lrwLarRow.respid = CStr(dtrSqlCe(1))                                         'char(10)
                    lrwLarRow.agycd = CStr(dtrSqlCe(2))                                          'char(1)
                    lrwLarRow.msa_code = CStr(dtrSqlCe(3))                                       'char(5)
                    lrwLarRow.state_code = CStr(dtrSqlCe(4))                                     'char(2)
                    lrwLarRow.county_code = CStr(dtrSqlCe(5))                                    'char(3)
                    lrwLarRow.tract_code = CStr(dtrSqlCe(6))                                     'char(7)
                    lrwLarRow.year = CStr(dtrSqlCe(7))                                           'char(4)
                    lrwLarRow.loan_type = CStr(dtrSqlCe(8))                                      'char(1)
                    lrwLarRow.property_type = CStr(dtrSqlCe(9))                                  'char(1)
                    lrwLarRow.loan_purpose = CStr(dtrSqlCe(10))                                 'char(1)
                    lrwLarRow.occupancy = CStr(dtrSqlCe(11))                                     'char(1)
                    lrwLarRow.loan_amount = CStr(dtrSqlCe(12))                                   'char(5)
                    lrwLarRow.preapprovals = CStr(dtrSqlCe(13))                                   'char(1)
                    lrwLarRow.action_type = CStr(dtrSqlCe(14))                                  'char(1)
                    lrwLarRow.applicant_ethnicity = CStr(dtrSqlCe(15))                       'char(1)
                    lrwLarRow.co_applicant_ethnicity = CStr(dtrSqlCe(16))                 'char(1)
                    lrwLarRow.applicant_race_1 = CStr(dtrSqlCe(17))                            'char(1)
                    lrwLarRow.applicant_race_2 = CStr(dtrSqlCe(18))                            'char(1)
                    lrwLarRow.applicant_race_3 = CStr(dtrSqlCe(19))                            'char(1)
                    lrwLarRow.applicant_race_4 = CStr(dtrSqlCe(20))                           'char(1)
                    lrwLarRow.applicant_race_5 = CStr(dtrSqlCe(21))                           'char(1)
                    lrwLarRow.co_applicant_race_1 = CStr(dtrSqlCe(22))                      'char(1)
                    lrwLarRow.co_applicant_race_2 = CStr(dtrSqlCe(23))                      'char(1)
                    lrwLarRow.co_applicant_race_3 = CStr(dtrSqlCe(24))                      'char(1)
                    lrwLarRow.co_applicant_race_4 = CStr(dtrSqlCe(25))                     'char(1)
                    lrwLarRow.co_applicant_race_5 = CStr(dtrSqlCe(26))                     'char(1)
                    lrwLarRow.applicant_sex = CStr(dtrSqlCe(27))                             'char(1)
                    lrwLarRow.co_applicant_sex = CStr(dtrSqlCe(28))                        'char(1)
                    lrwLarRow.applicant_income = CStr(dtrSqlCe(29))                        'char(3)
                    lrwLarRow.purchaser_type = CStr(dtrSqlCe(30))                        'char(1)
                    lrwLarRow.denial_reason_1 = CStr(dtrSqlCe(31))                        'char(1)
                    lrwLarRow.denial_reason_2 = CStr(dtrSqlCe(32))                        'char(1)
                    lrwLarRow.denial_reason_3 = CStr(dtrSqlCe(33))                        'char(1)
                    lrwLarRow.rate_spread = CStr(dtrSqlCe(34))                        'char(5)
                    lrwLarRow.HOEPA_status = CStr(dtrSqlCe(35))                        'char(1)
                    lrwLarRow.lien_status = CStr(dtrSqlCe(36))                        'char(1)
                    lrwLarRow.edit_status = CStr(dtrSqlCe(37))                        'char(1)
                    lrwLarRow.population = CStr(dtrSqlCe(38))                        'char(8)
                    lrwLarRow.minority_population_percent = CStr(dtrSqlCe(39))                    'char(6)
                    lrwLarRow.median_income = CStr(dtrSqlCe(40))                        'char(8)
                    lrwLarRow.tract_msa_income_percent = CStr(dtrSqlCe(41))                        'char(6)
                    lrwLarRow.owner_occ_units = CStr(dtrSqlCe(42))                        'char(8)
                    lrwLarRow.owner_occ_1_to_4_family = CStr(dtrSqlCe(43))                         'char(8)
                    lrwLarRow.app_date_pre_2004 = CStr(dtrSqlCe(44))                         'char(4)

                    'add record to display array
                    _frmLarSearch.LarRowCollection.Add(lrwLarRow)

                    ' Periodic refresh so that the grid and progress form show rows while the read
                    ' continues, with DoEvents letting a cancel click through.
                    If intRead Mod intUIUpdateInterval = 0 Then
                        _frmLarSearch.dgLAR.Refresh()
                        _frmProgress.Progress(parameters.intTotalDisks, parameters.intDisk, _classDisplayLAR.intCurrentTotal, _classDisplayLAR.intCurrentDisks, True, intUIUpdateInterval)
                        Application.DoEvents()
                    End If
                End If
            Loop

            ' Final refresh so the last partial batch, fewer rows than the interval, also appears
            ' and the progress totals are current.
            _frmLarSearch.dgLAR.Refresh()
            _frmProgress.Progress(parameters.intTotalDisks, parameters.intDisk, _classDisplayLAR.intCurrentTotal, _classDisplayLAR.intCurrentDisks, True, intUIUpdateInterval)
            Application.DoEvents()

            dtrSqlCe.Close()
        Catch ex As Exception
            Throw ex
        Finally
            cmdSqlCe.Dispose()
        End Try
    End Sub
#End Region

#Region "Private Sub FillSnapshotWithDirectTable(ByVal strSQL As String, parameters As classParamObject)"
    ''' <summary>
    ''' Copies every row of strSQL, a SELECT * from one disk's LAR table, into the lar_data table of
    ''' the snapshot database through a TableDirect updatable result set instead of building an
    ''' INSERT per row. Values are copied by ordinal, so the source table and the snapshot's
    ''' lar_data must have the same columns in the same order. Cancel and progress use
    ''' _classSnapshot's counters in the same way FillLARDataReader uses _classDisplayLAR's, but
    ''' there is no display limit here.
    ''' </summary>
    Private Sub FillSnapshotWithDirectTable(ByVal strSQL As String, parameters As classParamObject)
        Dim cmdSqlCeSelect As New SqlCeCommand
        Dim cmdSqlCeInsert As New SqlCeCommand
        Dim dtrSqlCe As SqlCeDataReader
        Dim rs As SqlCeResultSet = Nothing
        Dim DataRecord As SqlCeUpdatableRecord = Nothing
        Dim intRead As Integer = 0
        Dim intUIUpdateInterval As Integer = 1000       'must divide clearly into 5000 which is the update interval for frmProgress

        Try
            'this is the disk reference incremented in displayLAR sub
            If strAppName = "HMDA" Then
                ' HMDA reads from the connection of the disk being processed; other apps read from
                ' the main connection.
                cmdSqlCeSelect.Connection = conSqlCe(parameters.intDisk)
            Else
                cmdSqlCeSelect.Connection = conSqlCe(0)
            End If
            cmdSqlCeSelect.CommandText = strSQL
            cmdSqlCeSelect.CommandType = CommandType.Text

            dtrSqlCe = cmdSqlCeSelect.ExecuteReader

            'Initialize a new command against the snapshot database
            cmdSqlCeInsert.Connection = conSnapShot
            ' The target is the literal table lar_data: the snapshot keeps all copied rows in that
            ' one table, while the source is a renamed lar_data_N table on the disk.
            cmdSqlCeInsert.CommandText = "lar_data"
            cmdSqlCeInsert.CommandType = CommandType.TableDirect

            'Initialize the ResultSet object for the data returned from the query.
            rs = cmdSqlCeInsert.ExecuteResultSet(ResultSetOptions.Updatable Or ResultSetOptions.Scrollable)

            'Initialize the UpdatableRecord object for the insert.
            DataRecord = rs.CreateRecord()

            'Insert the data into lar_data in the snapshot database 
            Do While dtrSqlCe.Read
                ' On cancel, rows already inserted stay in the snapshot table; the reader is
                ' closed and the result set is disposed in Finally.
                If _classSnapshot.blnProgressCancel = True Then       'check to see if user has pressed x on progress form
                    dtrSqlCe.Close()
                    Exit Sub
                Else

                    intRead += 1
                    ' Only HMDA keeps per-disk counts here, and it writes slot intDisk - 1, so
                    ' intDisk must be at least 1 for that app.
                    If strAppName = "HMDA" Then _classSnapshot.intCurrentDisks(parameters.intDisk - 1) += 1
                    _classSnapshot.intCurrentTotal += 1
                    ' One record object is reused for every insert; each column is overwritten
                    ' from the current row before Insert, so no value carries over from the
                    ' previous row.
                    For intFieldCount As Integer = 0 To dtrSqlCe.FieldCount - 1
                        DataRecord.SetValue(intFieldCount, dtrSqlCe(intFieldCount))
                    Next
                    rs.Insert(DataRecord)
                    ' Progress every 1000 rows, while DoEvents below runs only every 5000; 1000
                    ' divides 5000, so every DoEvents call falls right after a progress update.
                    If intRead Mod intUIUpdateInterval = 0 Then
                        _frmProgress.Progress(parameters.intTotalDisks, parameters.intDisk, _classSnapshot.intCurrentTotal, _classSnapshot.intCurrentDisks, True, intUIUpdateInterval)
                    End If

                    If intRead Mod 5000 = 0 Then Application.DoEvents()

                End If
            Loop

            ' Sends a final update only when the last row did not just trigger one: 3000 rows were
            ' already reported at 3000, while 3200 rows need this extra call for the last 200.
            If intRead Mod intUIUpdateInterval <> 0 Then
                _frmProgress.Progress(parameters.intTotalDisks, parameters.intDisk, _classSnapshot.intCurrentTotal, _classSnapshot.intCurrentDisks, True, intUIUpdateInterval)
                Application.DoEvents()
            End If

            dtrSqlCe.Close()
        Catch ex As Exception
            Throw ex
        Finally
            ' rs stays Nothing if ExecuteResultSet failed, hence the check before Dispose.
            If Not rs Is Nothing Then rs.Dispose()
            cmdSqlCeSelect.Dispose()
            cmdSqlCeInsert.Dispose()
        End Try
    End Sub
#End Region

#End Region

#Region "Module level procedures filling a typed dataset"

#Region "Private Sub FillTSDataSet(ByVal strSQL As String, ByVal ds As dsPanelTS)"
    ''' <summary>
    ''' Fills the hmda_panel_ts table of the typed dataset ds from the main connection. The SELECT
    ''' must return columns that fit that table's schema, as TSSearchSQL does.
    ''' </summary>
    Private Sub FillTSDataSet(ByVal strSQL As String, ByVal ds As dsPanelTS)
        Dim cmdSqlCe As New SqlCeCommand
        Dim DaSqlCe As New SqlCeDataAdapter
        Dim intRowsRead As Integer

        Try
            With cmdSqlCe
                .Connection = conSqlCe(0)
                .CommandText = strSQL
                .CommandType = CommandType.Text
            End With

            With DaSqlCe
                .SelectCommand = cmdSqlCe
                intRowsRead = .Fill(ds, "hmda_panel_ts")
            End With
        Catch ex As Exception
            Throw ex
        Finally
            cmdSqlCe.Dispose()
            DaSqlCe.Dispose()
        End Try

    End Sub
#End Region

#Region "Private Sub FillMSAOfficeDataSet(ByVal strSQL As String, ByVal ds As dsMSAOffice)"
    ''' <summary>
    ''' Fills the raw_data_msa_office table of the typed dataset ds from the main connection; the
    ''' query comes from the two-argument MSAOfficeSQL.
    ''' </summary>
    Private Sub FillMSAOfficeDataSet(ByVal strSQL As String, ByVal ds As dsMSAOffice)
        Dim cmdSqlCe As New SqlCeCommand
        Dim DaSqlCe As New SqlCeDataAdapter
        Dim intRowsRead As Integer

        Try
            With cmdSqlCe
                .Connection = conSqlCe(0)
                .CommandText = strSQL
                .CommandType = CommandType.Text
            End With

            With DaSqlCe
                .SelectCommand = cmdSqlCe
                intRowsRead = .Fill(ds, "raw_data_msa_office")
            End With
        Catch ex As Exception
            Throw ex
        Finally
            cmdSqlCe.Dispose()
            DaSqlCe.Dispose()
        End Try

    End Sub
#End Region

#End Region

#Region "Module level procedures exporting data to disk"

#Region "Private Sub ExportMSAOffice(ByVal strSQL As String, parameters As classParamObject)"
    ''' <summary>
    ''' Writes raw_data_msa_office rows to the open parameters.FileHandle, one line per row
    ''' formatted by BuildMSAOfficeRow. The progress text updates on every row, but EstimateTime and
    ''' DoEvents run only every 100 rows, so a cancel click is seen within about 100 rows. The
    ''' SELECT must return year and msa_code as integers and agycd, respid and msa_name as strings,
    ''' in the order BuildMSAOfficeRow reads them.
    ''' </summary>
    Private Sub ExportMSAOffice(ByVal strSQL As String, parameters As classParamObject)
        Dim cmd As New SqlCeCommand
        Dim rdr As SqlCeDataReader
        Dim intRead As Integer
        Dim intUIUpdateCount As Integer = 100

        Try
            cmd.Connection = conSqlCe(0)
            cmd.CommandText = strSQL
            cmd.CommandType = CommandType.Text

            rdr = cmd.ExecuteReader()

            Do While rdr.Read

                ' On the first row the form shows "0 of total" and EstimateTime(0) starts the time
                ' estimate before anything is written.
                If intRead = 0 Then
                    _frmProgress.Progress(0, "Exporting record " & "0" & " of " & parameters.intTotalRecords.ToString)
                    _frmProgress.EstimateTime(0)
                End If

                ' Cancel is checked before writing, so the row just read is not written once
                ' cancel is set.
                If _classExport.blnProgressCancel = True Then       'check to see if user has pressed x on progress form
                    rdr.Close()
                    Exit Sub
                End If

                parameters.FileHandle.WriteLine(BuildMSAOfficeRow(parameters.strFileType, rdr))
                intRead += 1

                _frmProgress.Progress(intRead, "Exporting record " & intRead & " of " & parameters.intTotalRecords.ToString)
                If intRead Mod intUIUpdateCount = 0 Then
                    _frmProgress.EstimateTime(intRead)
                    Application.DoEvents()
                End If

            Loop
            rdr.Close()
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Sub
#End Region

#Region "Public Shared Function BuildMSAOfficeRow(ByVal strFileType As String, ByVal dtrSqlCe As SqlCeDataReader) as string"
    ''' <summary>
    ''' Formats one MSA office reader row as an export line. Year and MSA code are read as integers
    ''' and zero-padded to 4 and 5 digits (MSA 123 becomes "00123"); a NULL MSA name becomes empty.
    ''' TXT separates fields with tabs, CSV separates them with commas and quotes only the name, and
    ''' DAT pads each field to a fixed width with no separator. Any other file type returns an empty
    ''' string, and the whole row is upper-cased.
    ''' </summary>
    Public Shared Function BuildMSAOfficeRow(ByVal strFileType As String, ByVal dtrSqlCe As SqlCeDataReader) As String
        Dim strRow As String = ""
        Dim strYearNo As String
        Dim strAgencyCode As String
        Dim strRid As String
        Dim strMSA As String
        Dim strMSAName As String

        'Constant length
        strYearNo = dtrSqlCe.GetInt32(0).ToString("0000")      'nchar(4)
        strAgencyCode = dtrSqlCe.GetString(1)           'Nchar(1)
        strRid = dtrSqlCe.GetString(2)                  'nchar(10)
        strMSA = dtrSqlCe.GetInt32(3).ToString("00000")  'nchar(5)
        ' Only the name column is checked for NULL; the four columns before it are read with typed
        ' getters that expect values.
        If dtrSqlCe.IsDBNull(4) Then
            strMSAName = "" 'nvarchar
        Else
            strMSAName = dtrSqlCe.GetString(4)
        End If

        Try

            ''Buildrow
            Select Case strFileType
                Case "TXT"
                    strRow = strYearNo & vbTab & strAgencyCode & vbTab & strRid & vbTab & strMSA & vbTab & strMSAName
                Case "CSV"
                    ' Only the name is wrapped in double quotes; the other fields are codes
                    ' written as they are.
                    strRow = strYearNo & "," & strAgencyCode & "," & strRid & "," & strMSA & ",""" & strMSAName & """"
                Case "DAT"
                    ' DAT widths are 4, 1, 10, 5 and 50. The year needs no padding because the
                    ' "0000" format already gives four digits, and a 7-character respondent id
                    ' gets 3 trailing spaces to reach 10.
                    strRow = strYearNo & strAgencyCode & FillStringWithSpaces(1 - strAgencyCode.Length) & strRid & FillStringWithSpaces(10 - strRid.Length) & strMSA & FillStringWithSpaces(5 - strMSA.Length) & strMSAName & FillStringWithSpaces(50 - strMSAName.Length)
            End Select

            Return strRow.ToUpper
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#End Region

#Region "Private Sub ExportDataReader(ByVal strSQL As String, parameters As classParamObject)"
    ''' <summary>
    ''' Writes the first column of each row as one line of the export file. The export SELECT from
    ''' LARSearchSQLForExport joins every field into that single column, so no formatting happens
    ''' here. The source is the snapshot when strDataSourceType is "SNAPSHOT" in any case; otherwise
    ''' it is the disk connection for HMDA or the main connection. Snapshot exports report a plain
    ''' "record x of total" message, while disk exports use the per-disk progress overload.
    ''' </summary>
    Private Sub ExportDataReader(ByVal strSQL As String, parameters As classParamObject)
        Dim cmdSqlCe As New SqlCeCommand
        Dim dtrSqlCe As SqlCeDataReader
        Dim intRead As Integer
        Dim intUIUpdateCount = 1000
        Dim strLogData As String = ""

        Try
            'If exporting from snapshot then use snapshot connection
            'otherwise, use master connection or disk connection
            If parameters.strDataSourceType.ToUpper = "SNAPSHOT" Then
                cmdSqlCe.Connection = conSnapShot
            ElseIf strAppName = "HMDA" Then
                cmdSqlCe.Connection = conSqlCe(parameters.intDisk)
            Else
                cmdSqlCe.Connection = conSqlCe(0)
            End If
            cmdSqlCe.CommandText = strSQL
            cmdSqlCe.CommandType = CommandType.Text

            dtrSqlCe = cmdSqlCe.ExecuteReader()

            ' Starts the time estimate before the first row so later EstimateTime calls have a
            ' base.
            _frmProgress.EstimateTime(0)

            Do While dtrSqlCe.Read

                If _classExport.blnProgressCancel = True Then       'check to see if user has pressed x on progress form
                    dtrSqlCe.Close()
                    Exit Sub
                Else
                    intRead += 1
                    ' Per-disk counts are kept only for HMDA exports from disk, in slot intDisk -
                    ' 1, so intDisk must be 1 or more on that path.
                    If strAppName = "HMDA" And Not parameters.strDataSourceType = "SNAPSHOT" Then _classExport.intCurrentDisks(parameters.intDisk - 1) += 1
                    _classExport.intCurrentTotal += 1

                    parameters.FileHandle.WriteLine(CStr(dtrSqlCe.GetValue(0)))


                    ' Progress every 1000 rows and DoEvents every 5000, so a cancel click can take
                    ' up to 5000 rows to be seen.
                    If intRead Mod intUIUpdateCount = 0 Then
                        If parameters.strDataSourceType.ToUpper = "SNAPSHOT" Then
                            _frmProgress.Progress(_classExport.intCurrentTotal, "Exporting record " & _classExport.intCurrentTotal.ToString & " of " & parameters.intTotalRecords.ToString)
                            _frmProgress.EstimateTime(_classExport.intCurrentTotal)
                        Else
                            _frmProgress.Progress(parameters.intTotalDisks, parameters.intDisk, _classExport.intCurrentTotal, _classExport.intCurrentDisks, True, intUIUpdateCount)
                        End If
                    End If

                    If intRead Mod 5000 = 0 Then
                        Application.DoEvents()
                    End If
                End If
            Loop

            'Final update to the UI
            If parameters.strDataSourceType.ToUpper = "SNAPSHOT" Then
                ' Final update after the loop so totals that are not a multiple of 1000 are still
                ' reported.
                _frmProgress.Progress(_classExport.intCurrentTotal, "Exporting record " & _classExport.intCurrentTotal.ToString & " of " & parameters.intTotalRecords.ToString)
                _frmProgress.EstimateTime(_classExport.intCurrentTotal)
            Else
                _frmProgress.Progress(parameters.intTotalDisks, parameters.intDisk, _classExport.intCurrentTotal, _classExport.intCurrentDisks, True, intUIUpdateCount)
            End If

            Application.DoEvents()

            dtrSqlCe.Close()

        Catch ex As Exception
            Throw ex
        Finally
            cmdSqlCe.Dispose()
        End Try
    End Sub
#End Region

#Region "Private Sub ExportLARCDDataReader(ByVal strSQL As String, parameters As classParamObject)"
    ''' <summary>
    ''' Exports one state's whole LAR table for the LAR CD export; the SQL from ExportLARCDSQL has
    ''' no WHERE. Only the running total on _classExport advances, not the per-disk counts.
    ''' Progress, time estimate and DoEvents run together every 5000 rows and once after the loop.
    ''' </summary>
    Private Sub ExportLARCDDataReader(ByVal strSQL As String, parameters As classParamObject)
        Dim cmdSqlCe As New SqlCeCommand
        Dim dtrSqlCe As SqlCeDataReader
        Dim intRead As Integer
        Dim intUIUpdateCount = 5000     'must divide clearly into 5000 as this is the update 
        'interval for frmProgress

        Try

            If strAppName = "HMDA" Then
                cmdSqlCe.Connection = conSqlCe(parameters.intDisk)
            Else
                cmdSqlCe.Connection = conSqlCe(0)
            End If

            cmdSqlCe.CommandText = strSQL
            cmdSqlCe.CommandType = CommandType.Text

            dtrSqlCe = cmdSqlCe.ExecuteReader()

            Do While dtrSqlCe.Read

                If _classExport.blnProgressCancel = True Then       'check to see if user has pressed x on progress form
                    dtrSqlCe.Close()
                    Exit Sub
                Else
                    intRead += 1
                    _classExport.intCurrentTotal += 1

                    parameters.FileHandle.WriteLine(CStr(dtrSqlCe.GetValue(0)))


                    ' With 12000 rows, updates happen at 5000 and 10000, then the call after the
                    ' loop reports the full 12000.
                    If intRead Mod intUIUpdateCount = 0 Then
                        _frmProgress.Progress(_classExport.intCurrentTotal, "Exporting record " & _classExport.intCurrentTotal.ToString & " of " & parameters.intTotalRecords.ToString)
                        _frmProgress.EstimateTime(_classExport.intCurrentTotal)
                        Application.DoEvents()
                    End If


                End If
            Loop

            _frmProgress.Progress(_classExport.intCurrentTotal, "Exporting record " & _classExport.intCurrentTotal.ToString & " of " & parameters.intTotalRecords.ToString)
            _frmProgress.EstimateTime(_classExport.intCurrentTotal)
            Application.DoEvents()

            dtrSqlCe.Close()

        Catch ex As Exception
            Throw ex
        Finally
            cmdSqlCe.Dispose()
        End Try
    End Sub
#End Region

#Region "Private Sub ExportAgencyDataReader(ByVal strSQL As String, parameters As classParamObject)"
    ''' <summary>
    ''' Works like ExportLARCDDataReader but for the agency export: it also counts per disk in slot
    ''' intDisk - 1, so intDisk must be 1 or more, and it reports through the per-disk progress
    ''' overload.
    ''' </summary>
    Private Sub ExportAgencyDataReader(ByVal strSQL As String, parameters As classParamObject)
        Dim cmdSqlCe As New SqlCeCommand
        Dim dtrSqlCe As SqlCeDataReader
        Dim intRead As Integer
        Dim intUIUpdateCount = 5000     'must divide clearly into 5000 as this is the update 
        'interval for frmProgress

        Try

            If strAppName = "HMDA" Then
                cmdSqlCe.Connection = conSqlCe(parameters.intDisk)
            Else
                cmdSqlCe.Connection = conSqlCe(0)
            End If

            cmdSqlCe.CommandText = strSQL
            cmdSqlCe.CommandType = CommandType.Text

            dtrSqlCe = cmdSqlCe.ExecuteReader()

            Do While dtrSqlCe.Read

                If _classExport.blnProgressCancel = True Then       'check to see if user has pressed x on progress form
                    dtrSqlCe.Close()
                    Exit Sub
                Else
                    intRead += 1
                    _classExport.intCurrentTotal += 1
                    _classExport.intCurrentDisks(parameters.intDisk - 1) += 1

                    'remember that the disk counter is zero based because it was intended to
                    'be used with an array
                    parameters.FileHandle.WriteLine(CStr(dtrSqlCe.GetValue(0)))


                    If intRead Mod intUIUpdateCount = 0 Then
                        _frmProgress.Progress(parameters.intTotalDisks, parameters.intDisk, _classExport.intCurrentTotal, _classExport.intCurrentDisks, True, intUIUpdateCount)
                        Application.DoEvents()
                    End If


                End If
            Loop

            _frmProgress.Progress(parameters.intTotalDisks, parameters.intDisk, _classExport.intCurrentTotal, _classExport.intCurrentDisks, True, intUIUpdateCount)
            Application.DoEvents()

            dtrSqlCe.Close()

        Catch ex As Exception
            Throw ex
        Finally
            cmdSqlCe.Dispose()
        End Try
    End Sub
#End Region

#Region "Public Function RetrieveRecordCount(param as classLARSearchParameters) as integer"
    ''' <summary>
    ''' Returns the number of records matching the main search criteria by summing record_count in a
    ''' pre-summed table, not by counting lar_data rows. The first branch whose flags all match
    ''' picks the table, so the order matters and the fuller combinations are tested first. Returns
    ''' -1 when BuildWhereClause("") gives an empty string or when no branch matches, for example
    ''' county alone. A sum over no rows gives 0 through ExecuteScalar.
    ''' </summary>
    Public Function RetrieveRecordCount(ByVal param As classLARSearchParameters) As Integer
        Dim strSQL As String = ""
        Dim strWhereClause As String = ""

        Try
            ' An empty prefix gives bare column names, so the clause works against whichever table
            ' the branches below pick, as long as that table has the columns named.
            strWhereClause = param.BuildWhereClause("")
            If Not strWhereClause = "" Then
                'Three criteria
                If param.blnRID = True And param.blnState = True And param.blnMSA = True And param.blnCounty = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_record_count WHERE " & strWhereClause
                ElseIf param.blnRID = True And param.blnState = True And param.blnMSA = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_inst_msa_state WHERE " & strWhereClause
                ElseIf param.blnRID = True And param.blnState = True And param.blnCounty = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_record_count WHERE " & strWhereClause

                    'Two criteria
                ElseIf param.blnRID = True And param.blnMSA = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_inst_msa_state WHERE " & strWhereClause
                ElseIf param.blnRID = True And param.blnState = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_inst_state WHERE " & strWhereClause
                ElseIf param.blnRID = True Then
                    ' RID alone, and agency alone further down, sum record_count straight from
                    ' hmda_panel_ts.
                    strSQL = "SELECT sum(record_count) FROM hmda_panel_ts WHERE " & strWhereClause
                ElseIf param.blnState = True And param.blnMSA = True And param.blnCounty = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_msa_state_county WHERE " & strWhereClause
                ElseIf param.blnState = True And param.blnMSA = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_msa_state WHERE " & strWhereClause
                ElseIf param.blnState = True And param.blnCounty = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_msa_state_county WHERE " & strWhereClause

                    'One criterria
                ElseIf param.blnState = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_state WHERE " & strWhereClause
                ElseIf param.blnMSA = True Then
                    strSQL = "SELECT sum(record_count) FROM raw_data_msa_state WHERE " & strWhereClause
                ElseIf param.blnAgencyCode = True Then
                    strSQL = "SELECT sum(record_count) FROM hmda_panel_ts WHERE " & strWhereClause
                Else
                    strSQL = ""
                End If


                'Now execute the criteria
                If Not strSQL = "" Then
                    ' The result is assigned to the function name rather than returned; both this
                    ' path and the -1 path fall through to End Function.
                    RetrieveRecordCount = Convert.ToInt32(ExecuteScalar(strSQL, conSqlCe(0)))
                Else
                    RetrieveRecordCount = -1
                End If
            Else
                Return -1
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveRecordCountByState(param as classLARSearchParameters, state as integer) as integer"
    ''' <summary>
    ''' Counts records for one state under the main criteria by adding a state filter to the
    ''' raw_data_record_count sum. State 99 is a special case: the query joins raw_data_state and
    ''' also counts rows whose state has no name, so those rows land in the same total as 99. A sum
    ''' over no rows gives 0.
    ''' </summary>
    Public Function RetrieveRecordCountByState(ByVal _classLARSearchParameters As classLARSearchParameters, ByVal intState As Integer) As Integer
        Dim strSQL As String
        Dim strWhereClause As String
        Try
            strWhereClause = _classLARSearchParameters.BuildWhereClause("")
            If intState <> 99 Then
                strSQL = "SELECT sum(record_count) FROM raw_data_record_count WHERE " & strWhereClause & " and state_code = " & intState
            Else
                strSQL = "SELECT sum(raw_data_record_count.record_count) FROM raw_data_record_count, raw_data_state WHERE raw_data_record_count.state_code = raw_data_state.state_code and " & strWhereClause & " and (raw_data_record_count.state_code = 99 or state_name is null)"
            End If
            RetrieveRecordCountByState = Convert.ToInt32(ExecuteScalar(strSQL, conSqlCe(0)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function MaxRegionCode() as object"
    ''' <summary>
    ''' Returns the highest region_code in raw_data_state, or Nothing when the table is empty or
    ''' every code is NULL, because ExecuteScalar maps DBNull to Nothing.
    ''' </summary>
    Public Function MaxRegionCode() As Object
        Try
            Return ExecuteScalar("Select max(raw_data_state.region_code) FROM raw_data_state", conSqlCe(0))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveRegionCode() as DataTable"
    ''' <summary>
    ''' Returns one row per state with its region_code; the table is named region_code, but the
    ''' caller gets it through Tables(0).
    ''' </summary>
    Public Function RetrieveRegionCode() As DataTable
        Dim dsRegionCode As DataSet
        Try
            dsRegionCode = New DataSet
            FillDataSet(dsRegionCode, "SELECT region_code, state_code from raw_data_state", "region_code")
            Return dsRegionCode.Tables(0)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveCountForAdvancedCriteria(parameters As classParamObject) as integer"
    ''' <summary>
    ''' Counts lar_data rows matching the main and advanced criteria directly with count(*). Every
    ''' "lar_data" in the text, including the table qualifiers that BuildWhereClause("lar_data")
    ''' puts into the WHERE clause, is replaced with a concrete table name: lar_data_&lt;RID&gt; for
    ''' PMIC without a location filter, otherwise lar_data_&lt;state&gt;. HMDA runs it on the
    ''' connection of disk intDisk; other apps use the main connection.
    ''' </summary>
    Public Function RetrieveCountForAdvancedCriteria(parameters As classParamObject) As Integer
        Dim strSQL As String
        Dim strSearch As String
        Dim intInstance As Integer
        Dim strTable As String

        Try
            strSearch = "SELECT count(*) as total FROM lar_data WHERE " & _
                        BuildLARSearchWhereClause(parameters.MainCriteria, parameters.AdvCriteria)
            If strAppName = "PMIC" And parameters.MainCriteria.blnLocation = False Then
                strTable = "lar_data_" & parameters.MainCriteria.strRID
                ' Replace works on plain text over the whole statement: for state 6, "FROM
                ' lar_data WHERE lar_data.x" becomes "FROM lar_data_6 WHERE lar_data_6.x".
                strSQL = strSearch.Replace("lar_data", strTable)       'find lar_data and replace with lar_data_#
            Else
                strTable = "lar_data_" & parameters.intState
                strSQL = strSearch.Replace("lar_data", strTable)       'find lar_data and replace with lar_data_#
            End If

            If strAppName = "HMDA" Then
                intInstance = parameters.intDisk
            Else
                intInstance = 0
            End If

            Return Convert.ToInt32(ExecuteScalar(strSQL, conSqlCe(intInstance)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveCountForAdvancedCriteriaFromSnapShot(_classLARSearchParameters as classLARSearchParameters, _classAdvancedLARSearchParameters as classAdvancedLARSearchParameters) as Integer"
    ''' <summary>
    ''' Snapshot version of the advanced count: the same WHERE clause runs on conSnapShot with no
    ''' renaming, because the snapshot keeps its rows in plain lar_data.
    ''' </summary>
    Public Function RetrieveCountForAdvancedCriteriaFromSnapShot(ByVal _classLARSearchParameters As classLARSearchParameters, ByVal _classAdvancedLARSearchParameters As classAdvancedLARSearchParameters) As Integer
        Dim strSQL As String
        Try
            strSQL = "SELECT count(*) as total FROM lar_data WHERE " & BuildLARSearchWhereClause(_classLARSearchParameters, _classAdvancedLARSearchParameters)
            Return Convert.ToInt32(ExecuteScalar(strSQL, conSnapShot))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveRIDCombobox(param as classLARSearchParameters) as DataSet"
    ''' <summary>
    ''' Returns institutions for the RID combo box, limited to those with data in the chosen
    ''' location. With param Nothing it lists every institution with record_count &gt; 0. With no
    ''' state, MSA or county flag it returns the shared dsCache object itself, so changes a caller
    ''' makes to it affect every later caller. Otherwise it joins hmda_panel_ts to the summary table
    ''' that fits the location flags, matching on respid and agycd.
    ''' </summary>
    Public Function RetrieveRIDCombobox(ByVal param As classLARSearchParameters) As DataSet
        Dim ds As New DataSet
        Dim strSQL As String
        Dim strWhereClause As String
        Dim strTable As String

        strWhereClause = ""
        strTable = ""

        ' rid_agency joins respid and agycd into one key string: respid "0000012345" with agycd
        ' "1" gives "00000123451".
        strSQL = "SELECT DISTINCT hmda_panel_ts.respid, hmda_panel_ts.ts_name, hmda_panel_ts.agycd, hmda_panel_ts.respid+hmda_panel_ts.agycd As rid_agency, hmda_panel_ts.record_count, hmda_panel_ts.validity_error "
        Try
            If param Is Nothing Then
                strSQL = strSQL & "FROM hmda_panel_ts WHERE (record_count > 0) "
            Else
                If param.blnState = False And param.blnMSA = False And param.blnCounty = False Then
                    'no location criteria so get a list of institutions from the cache
                    Return dsCache

                ElseIf param.blnState = True And param.blnMSA = True And param.blnCounty = True Then
                    strTable = "raw_data_record_count"
                    strWhereClause = strTable & "." & param.GetStateCriteria & _
                        " AND " & strTable & "." & param.GetMSACriteria & _
                    " AND " & strTable & "." & param.GetCountyCriteria
                ElseIf param.blnState = True And param.blnMSA = True Then
                    strTable = "raw_data_inst_msa_state"
                    strWhereClause = strTable & "." & param.GetStateCriteria & _
                        " AND " & strTable & "." & param.GetMSACriteria
                ElseIf param.blnState = True And param.blnCounty = True Then
                    strTable = "raw_data_record_count"
                    strWhereClause = strTable & "." & param.GetStateCriteria & _
                       " AND " & strTable & "." & param.GetCountyCriteria
                ElseIf param.blnState = True Then
                    strTable = "raw_data_inst_state"
                    strWhereClause = strTable & "." & param.GetStateCriteria
                ElseIf param.blnMSA = True Then
                    strTable = "raw_data_inst_msa_state"
                    strWhereClause = strTable & "." & param.GetMSACriteria
                End If

                ' The two join conditions come first, and the location criteria are wrapped in one
                ' parenthesized group after them.
                strSQL = strSQL & "FROM hmda_panel_ts, " & strTable & _
                        " WHERE ( hmda_panel_ts.agycd = " & strTable & ".agycd ) and" & _
                        " ( hmda_panel_ts.respid = " & strTable & ".respid ) and (" & _
                        strWhereClause & ")"

            End If

            FillDataSet(ds, strSQL, "institution_list")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveStateCombobox(param as classLARSearchParameters) as DataSet"
    ''' <summary>
    ''' Returns states for the state combo box, narrowed by whichever RID, agency or MSA criteria
    ''' are set. formatted_state_name pads the code to two digits and adds the name and
    ''' abbreviation: code 6 with name "ABC" and abbreviation "AB" gives "06 - ABC (AB)", while code
    ''' 99 shows "NA - NA". Only states with a name and record_count &gt; 0 are listed, ordered by
    ''' code.
    ''' </summary>
    Public Function RetrieveStateCombobox(ByVal param As classLARSearchParameters) As DataSet
        Dim ds As New DataSet
        Dim strSQL As String

        strSQL = "SELECT DISTINCT raw_data_state.state_code, CASE WHEN raw_data_state.state_code = 99 THEN 'NA - NA' ELSE REPLICATE('0', 2 - LEN(CONVERT(nvarchar,raw_data_state.state_code))) + CONVERT(nvarchar, raw_data_state.state_code) + ' - ' + rtrim(raw_data_state.state_name) + ' (' + raw_data_state.state_name_abv + ')' END formatted_state_name "
        Try

            'revised code from original project for large "Region:"" dataset!!!
            If param Is Nothing Then
                strSQL = strSQL & "FROM raw_data_state WHERE raw_data_state.record_count > 0 AND ( raw_data_state.state_name is not null ) "
            ElseIf param.blnRID = False And param.blnAgencyCode = False And param.blnMSA = False Then
                strSQL = strSQL & "FROM raw_data_state WHERE raw_data_state.record_count > 0 AND ( raw_data_state.state_name is not null ) "
            ElseIf param.blnRID = True And param.blnMSA = True Then
                strSQL = strSQL & "FROM raw_data_inst_msa_state JOIN raw_data_msa_state " & _
                    "ON ( raw_data_inst_msa_state.state_code = " & _
                    "raw_data_msa_state.state_code ) AND ( raw_data_inst_msa_state.msa_code = " & _
                    "raw_data_msa_state.msa_code ) JOIN raw_data_state ON ( raw_data_state.state_code = raw_data_inst_msa_state.state_code ) WHERE " & _
                    "( raw_data_state.record_count > 0 ) AND  ( raw_data_state.state_name is not null ) AND ( raw_data_msa_state.msa_name is not null ) " & _
                    "AND ( raw_data_inst_msa_state." & param.GetRIDCiteria & ") AND ( raw_data_inst_msa_state." & _
                    param.GetAgencyCodeCriteria & ") AND ( raw_data_inst_msa_state." & _
                    param.GetMSACriteria & " ) "

            ElseIf param.blnRID = True Then
                strSQL = strSQL & "FROM raw_data_state JOIN raw_data_inst_state ON ( raw_data_state.state_code = " & _
                            "raw_data_inst_state.state_code ) WHERE ( raw_data_state.record_count > 0 ) AND  " & _
                            "( raw_data_state.state_name is not null ) AND ( raw_data_inst_state." & _
                            param.GetRIDCiteria & " ) AND  ( raw_data_inst_state." & _
                            param.GetAgencyCodeCriteria & " ) "

            ElseIf param.blnMSA = True Then
                ' The MSA-only branch also matches on year between raw_data_state and
                ' raw_data_msa_state.
                strSQL = strSQL & "FROM raw_data_state JOIN raw_data_msa_state " & _
                    "ON ( raw_data_state.state_code = raw_data_msa_state.state_code ) AND " & _
                    "( raw_data_state.year = raw_data_msa_state.year ) WHERE " & _
                    "( raw_data_state.record_count > 0 ) AND  " & _
                    "( raw_data_state.state_name is not null ) AND " & _
                    "( raw_data_msa_state.msa_name is not null ) " & _
                    "AND ( raw_data_msa_state." & param.GetMSACriteria & " ) "

            ElseIf param.blnAgencyCode = True Then
                strSQL = strSQL & "FROM raw_data_state JOIN raw_data_inst_state ON ( raw_data_state.state_code = " & _
                            "raw_data_inst_state.state_code ) WHERE ( raw_data_state.record_count > 0 ) AND  " & _
                            "( raw_data_state.state_name is not null ) AND ( raw_data_inst_state." & _
                            param.GetAgencyCodeCriteria & " ) "
            End If

            ' Every branch keeps raw_data_state in the FROM list, so this qualified ORDER BY
            ' column is valid whichever branch ran.
            strSQL = strSQL & " ORDER BY raw_data_state.state_code"

            FillDataSet(ds, strSQL, "state_list")

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveMSACombobox(param as classLARSearchParameters) as DataSet"
    ''' <summary>
    ''' Returns MSAs for the MSA combo box. The FROM and WHERE part is built first, and the SELECT
    ''' is put in front of it afterwards because the SELECT needs the table name the branch chose.
    ''' With no RID, agency, state or county criteria it returns the shared dsCache object instead
    ''' of querying.
    ''' </summary>
    Public Function RetrieveMSACombobox(ByVal param As classLARSearchParameters) As DataSet
        Dim ds As New DataSet
        Dim strSQL As String = ""
        Dim strTable As String = ""

        Try
            If param Is Nothing Then
                strTable = "raw_data_msa_state"
                strSQL = "FROM raw_data_msa_state WHERE (record_count > 0)" & _
                        " AND (msa_name is not null) "
            Else
                If param.blnRID = False And param.blnAgencyCode = False And param.blnState = False And param.blnCounty = False Then
                    Return dsCache
                ElseIf param.blnRID = True And param.blnState = True And param.blnCounty = True Then
                    strTable = "raw_data_msa_state_county"
                    strSQL = "FROM raw_data_msa_state_county JOIN raw_data_record_count " & _
                        "ON raw_data_msa_state_county.msa_code = raw_data_record_count.msa_code AND " & _
                        "raw_data_msa_state_county.state_code = raw_data_record_count.state_code WHERE " & _
                        "( raw_data_record_count.record_count > 0 ) AND  " & _
                        "( raw_data_msa_state_county.msa_name is not null ) AND ( raw_data_record_count." & _
                        param.GetRIDCiteria & " ) AND  ( raw_data_record_count." & _
                        param.GetAgencyCodeCriteria & " ) AND  ( raw_data_record_count." & _
                        param.GetStateCriteria & " ) AND ( raw_data_record_count." & _
                        param.GetCountyCriteria & ") "

                ElseIf param.blnRID = True And param.blnState = True Then
                    strTable = "raw_data_msa_state"
                    strSQL = "FROM raw_data_msa_state JOIN raw_data_inst_msa_state " & _
                    "ON raw_data_msa_state.msa_code = raw_data_inst_msa_state.msa_code AND " & _
                    "raw_data_msa_state.state_code = raw_data_inst_msa_state.state_code WHERE " & _
                    "( raw_data_msa_state.record_count > 0 ) AND  " & _
                    "( raw_data_msa_state.msa_name is not null ) AND ( raw_data_inst_msa_state." & _
                    param.GetRIDCiteria & " ) AND  ( raw_data_inst_msa_state." & _
                    param.GetAgencyCodeCriteria & " ) AND  ( raw_data_msa_state." & _
                    param.GetStateCriteria & " ) "
                ElseIf param.blnState = True And param.blnCounty = True Then
                    strTable = "raw_data_msa_state_county"
                    strSQL = "FROM raw_data_msa_state_county  WHERE raw_data_msa_state_county." & _
                    param.GetStateCriteria & " AND raw_data_msa_state_county." & _
                    param.GetCountyCriteria & " AND ( raw_data_msa_state_county.msa_name is not null ) AND ( raw_data_msa_state_county.record_count > 0 ) AND ( raw_data_msa_state_county.msa_name is not null ) "
                ElseIf param.blnRID = True Then
                    strTable = "raw_data_msa_state"
                    strSQL = "FROM raw_data_msa_state JOIN raw_data_inst_msa_state " & _
                    "ON raw_data_msa_state.msa_code = raw_data_inst_msa_state.msa_code AND " & _
                    "raw_data_msa_state.state_code = raw_data_inst_msa_state.state_code WHERE " & _
                    "( raw_data_msa_state.record_count > 0 ) AND  " & _
                    "( raw_data_msa_state.msa_name is not null ) AND ( raw_data_inst_msa_state." & _
                    param.GetRIDCiteria & " ) AND  ( raw_data_inst_msa_state." & _
                    param.GetAgencyCodeCriteria & " ) "
                ElseIf param.blnState = True Then
                    strTable = "raw_data_msa_state"
                    strSQL = "FROM raw_data_msa_state WHERE raw_data_msa_state." & _
                        param.GetStateCriteria & " AND ( raw_data_msa_state.msa_name is not null ) "
                End If
            End If

            ' formatted_msa_name: code 99999 shows "NA - NA", positive codes are zero-padded to
            ' five digits ("00123 - name" for 123), and zero or negative codes show the name
            ' alone.
            strSQL = "SELECT DISTINCT " & strTable & ".msa_code, " & strTable & _
                     ".msa_name, CASE WHEN " & strTable & ".msa_code = 99999 THEN 'NA - NA' WHEN " & _
                      strTable & ".msa_code > 0 THEN REPLICATE('0', 5 - LEN(convert(nvarchar, " & strTable & ".msa_code))) + convert(nvarchar, " & strTable & _
                      ".msa_code) + ' - ' + " & strTable & ".msa_name ELSE " & strTable & ".msa_name " & _
                      "END formatted_msa_name " & strSQL & " ORDER BY " & strTable & ".msa_code"

            FillDataSet(ds, strSQL, "msa_list")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveCountyCombobox(param as classLARSearchParameters) as DataSet"
    ''' <summary>
    ''' Returns counties for the county combo box. param must not be Nothing, since its flags are
    ''' read directly. Both branches require county_code &gt; 0 and a county name and always apply
    ''' the state criteria. Codes 0 and 999 show as "NA - NA", and other codes are padded to three
    ''' digits, so 7 becomes "007 - name".
    ''' </summary>
    Public Function RetrieveCountyCombobox(ByVal param As classLARSearchParameters) As DataSet
        Dim ds As New DataSet
        Dim strSQL As String

        'revised code from original project for large "Region:" dataset!
        strSQL = "SELECT DISTINCT raw_data_msa_state_county.county_code, CASE WHEN (raw_data_msa_state_county.county_code = 0) Or (raw_data_msa_state_county.county_code = 999) Then 'NA - NA' Else REPLICATE('0', 3 - len(convert(nvarchar,raw_data_msa_state_county.county_code))) + convert(nvarchar, raw_data_msa_state_county.county_code) + ' - ' + raw_data_msa_state_county.county_name END formatted_county_name "
        Try
            ' The RID branch joins the county summary to raw_data_record_count on county, MSA and
            ' state, and wraps all criteria in one bracket opened by "AND ( " here and closed by "
            ' ) ) " below.
            If param.blnRID = True Then
                strSQL = strSQL & "FROM raw_data_msa_state_county JOIN raw_data_record_count ON ( " & _
                   "raw_data_msa_state_county.county_code = raw_data_record_count.county_code ) and ( " & _
                   "raw_data_msa_state_county.msa_code = raw_data_record_count.msa_code ) and ( " & _
                   "raw_data_msa_state_county.state_code = raw_data_record_count.state_code ) " & _
                   "WHERE ( raw_data_msa_state_county.county_code > 0 ) AND ( raw_data_msa_state_county.county_name is NOT null) " & _
                   "AND ( "

                If param.blnMSA = True Then
                    strSQL = strSQL & "( raw_data_msa_state_county." & param.GetMSACriteria & _
                       " ) AND "
                End If

                strSQL = strSQL & "( raw_data_record_count." & _
                   param.GetRIDCiteria & " ) AND  ( raw_data_record_count." & _
                   param.GetAgencyCodeCriteria & " ) AND  ( raw_data_msa_state_county." & _
                   param.GetStateCriteria & " ) ) "
            Else
                strSQL = strSQL & "FROM raw_data_msa_state_county WHERE " & _
                   "( raw_data_msa_state_county.county_code > 0 ) AND ( raw_data_msa_state_county.county_name is NOT null) AND "

                ' The MSA filter is optional in both branches; it ends with AND because the state
                ' filter always follows it.
                If param.blnMSA = True Then
                    strSQL = strSQL & "( raw_data_msa_state_county." & _
                       param.GetMSACriteria & ") AND "
                End If

                strSQL = strSQL & "( raw_data_msa_state_county." & _
                   param.GetStateCriteria & " ) "
            End If

            strSQL = strSQL & " ORDER BY raw_data_msa_state_county.county_code"

            FillDataSet(ds, strSQL, "county_list")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveStateListForTSCombobox() as DataSet"
    ''' <summary>
    ''' Lists states for the TS search combo from raw_data_msa_state_county, with the name trimmed
    ''' on both sides and the abbreviation returned as a separate column; code 99 shows "NA - NA".
    ''' </summary>
    Public Function RetrieveStateListForTSCombobox() As DataSet
        Dim ds As New DataSet
        Dim strSQL As String

        Try
            strSQL = "SELECT DISTINCT state_code, CASE WHEN state_code = 99 THEN 'NA - NA' ELSE REPLICATE('0', 2 - len(convert(nvarchar,state_code))) + convert(nvarchar, state_code) + ' - ' + LTRIM(RTRIM(state_name)) + ' (' + state_name_abv + ')' END formatted_state_name, state_name_abv FROM raw_data_msa_state_county WHERE raw_data_msa_state_county.state_name Is Not null ORDER BY state_code"
            FillDataSet(ds, strSQL, "state_list_for_ts")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveStateList(param as classLARSearchParameters) as dataset"
    ''' <summary>
    ''' Returns computed_state_code and computed_region_code pairs for states holding records that
    ''' match the RID, agency and MSA criteria; rows whose state has region_code 0 are reported as
    ''' state 99 in region 3. Returns Nothing, not an empty dataset, when none of the three criteria
    ''' is set, so callers must check for Nothing before use.
    ''' </summary>
    Public Function RetrieveStateList(ByVal param As classLARSearchParameters) As DataSet
        Dim ds As New DataSet
        Dim strSQL As String = "SELECT distinct CASE WHEN raw_data_state.region_code = 0 then 99 else raw_data_record_count.state_code END computed_state_code, CASE WHEN raw_data_state.region_code = 0 then 3 else raw_data_state.region_code END computed_region_code FROM raw_data_record_count join raw_data_state on raw_data_record_count.state_code = raw_data_state.state_code join raw_data_msa_state on raw_data_record_count.state_code = raw_data_msa_state.state_code and raw_data_record_count.msa_code = raw_data_msa_state.msa_code "
        Dim strWhereClause As String = ""

        Try
            If param.blnRID Then
                strWhereClause = strWhereClause & " raw_data_record_count." & param.GetRIDCiteria & " AND "
            End If
            If param.blnAgencyCode Then
                strWhereClause = strWhereClause & " raw_data_record_count." & param.GetAgencyCodeCriteria & " AND "
            End If
            If param.blnMSA Then
                strWhereClause = strWhereClause & " raw_data_record_count." & param.GetMSACriteria & " AND "
            End If

            If Not strWhereClause = "" Then

                'trim the last " AND "
                strWhereClause = strWhereClause.Substring(0, strWhereClause.Length - 4)

                ' The Substring above removes the last "AND " but keeps its leading space: " a AND
                ' " (7 characters) cut to 3 becomes " a ".
                strSQL = strSQL & " WHERE " & strWhereClause & " GROUP BY region_code, raw_data_record_count.state_code"

                FillDataSet(ds, strSQL, "")
            Else
                ds = Nothing
            End If

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Private Function LARSearchSQLForDisplay() as string"
    'This stored procedure also needs to be changed if deleting year column in lar_data
    Private Function LARSearchSQLForDisplay() As String
        ' Builds the display SELECT against lar_data, which RetrieveLAR then renames. Columns come
        ' back as text in the order FillLARDataReader reads by ordinal. Codes are left-padded with
        ' zeros by taking a prefix of a string of zeros: for sequence 123, substring('0000000', 1,
        ' 4) adds four zeros, giving "0000123". MSA 99999, state 99 and county 999 show as NA, and
        ' NULL or zero census values show as NA padded with spaces to the field width.
        Dim strSQL As String
        strSQL = "SELECT substring('0000000', 1, 7 - len(sequence)) + convert(nchar, sequence) as sequence, " & _
        "respid, " & _
        "agycd, " & _
        "case when msa_code = '99999' then 'NA   ' else substring('00000', 1, 5 - len(msa_code)) + convert(nchar, msa_code) end msa_code, " & _
        "case when state_code = '99' then 'NA' else substring('00', 1, 2 - len(state_code)) + convert(nchar, state_code) end state_code, " & _
        "case when county_code = '999' then 'NA ' else substring('000', 1, 3 - len(county_code)) + convert(nchar, county_code) end county_code, " & _
        "tract_code, " & _
        "convert(nchar(4), year) as year, " & _
        "loan_type, " & _
        "property_type, " & _
        "loan_purpose, " & _
        "occupancy, " & _
        "loan_amount, " & _
        "preapprovals, " & _
        "action_type, " & _
        "applicant_ethnicity, " & _
        "co_applicant_ethnicity, " & _
        "applicant_race_1, " & _
        "applicant_race_2, " & _
        "applicant_race_3, " & _
        "applicant_race_4, " & _
        "applicant_race_5, " & _
        "co_applicant_race_1, " & _
        "co_applicant_race_2, " & _
        "co_applicant_race_3, " & _
        "co_applicant_race_4, " & _
        "co_applicant_race_5, " & _
        "applicant_sex, " & _
        "co_applicant_sex, " & _
        "applicant_income, " & _
        "purchaser_type, " & _
        "denial_reason_1, " & _
        "denial_reason_2, " & _
        "denial_reason_3, " & _
        "rate_spread, " & _
        "HOEPA_status, " & _
        "lien_status, " & _
        "edit_status, " & _
        "case when population is null then 'NA      ' when population = 0 then 'NA      ' else substring('00000000', 1, 8 - len(population)) + convert(nchar, population) end population, " & _
        "case when minority_population_percent is null then 'NA    ' when minority_population_percent = 0 then 'NA    ' else substring('000000', 1, 6 - len(minority_population_percent)) + convert(nchar, minority_population_percent) end minority_population_percent, " & _
        "case when median_income is null then 'NA      ' when median_income = 0 then 'NA      ' else substring('00000000', 1, 8 - len(median_income)) + convert(nchar, median_income) end median_income, " & _
        "case when tract_msa_income_percent is null then 'NA    ' when tract_msa_income_percent = 0 then 'NA    ' else substring('000000', 1, 6 - len(tract_msa_income_percent)) + convert(nchar, tract_msa_income_percent) end tract_msa_income_percent, " & _
        "case when owner_occ_units is null then 'NA      ' when owner_occ_units = 0 then 'NA      ' else substring('00000000', 1, 8 - len(owner_occ_units)) + convert(nchar, owner_occ_units) end owner_occ_units, " & _
        "case when owner_occ_1_to_4_family is null then 'NA      ' when owner_occ_1_to_4_family = 0 then 'NA      ' else substring('00000000', 1, 8 - len(owner_occ_1_to_4_family)) + convert(nchar, owner_occ_1_to_4_family) end owner_occ_1_to_4_family, " & _
        "app_date_pre_2004 " & _
        "FROM lar_data"

        Return strSQL

    End Function
#End Region

#Region "Private Function LARSearchSQLForSnapShot() as string"
    ''' <summary>
    ''' SELECT * returns every column in table order, which FillSnapshotWithDirectTable copies by
    ''' ordinal into the snapshot.
    ''' </summary>
    Private Function LARSearchSQLForSnapShot() As String
        Dim strSQL As String
        strSQL = "SELECT * " & _
        "FROM lar_data"

        Return strSQL

    End Function
#End Region

#Region "Private Function LARSearchSQLForExport(ByVal strFileType As String) as string"

    'Changes in this procedure will also require changes for:
    ' lar_search.sql, namely row_desplay_criteria and exportLARCD
    Private Function LARSearchSQLForExport(ByVal strFileType As String) As String
        ' Builds a SELECT that joins all fields of a lar_data row into one string column for the
        ' file type: tab-separated for TXT, comma-separated for CSV, and fixed-width for DAT,
        ' where each field keeps its stored width because nothing separates the fields. Any other
        ' type gives an empty string. The field order differs from the display query: year, respid
        ' and agycd come first, and sequence follows edit_status.
        Dim strSQL As String = ""

        Select Case strFileType.ToUpper
            Case "TXT"
                strSQL = "SELECT convert(nchar(4), year) + '" & vbTab & "' + respid + '" & vbTab & "' + agycd + '" & vbTab & "' + loan_type + '" & vbTab & "' + property_type + '" & vbTab & "' + loan_purpose + '" & vbTab & "' + occupancy + '" & vbTab & "' + loan_amount + '" & vbTab & "' + "   'original values
                ' Apps other than HMDA keep the preapprovals position as an empty field, so every
                ' app's file has the same number of columns.
                If strAppName = "HMDA" Then
                    strSQL = strSQL & "preapprovals + '" & vbTab & "' + "
                Else
                    strSQL = strSQL & "'" & vbTab & "' + "
                End If



                strSQL = strSQL & _
        "action_type + '" & vbTab & "' + " & _
        "(case msa_code when 99999 then upper('NA   ') else substring('00000', 1, 5 - len(msa_code)) + convert(nchar, msa_code) end) + '" & vbTab & "' + " & _
        "(case state_code when 99 then upper('NA') else substring('00', 1, 2 - len(state_code)) + convert(nchar, state_code) end) + '" & vbTab & "' + " & _
        "(case county_code when 999 then upper('NA ') else substring('000', 1, 3 - len(county_code)) + convert(nchar, county_code) end) + '" & vbTab & "' + " & _
        "tract_code + '" & vbTab & "' + " & _
        "applicant_ethnicity + '" & vbTab & "' + " & _
        "co_applicant_ethnicity + '" & vbTab & "' + " & _
        "applicant_race_1 + '" & vbTab & "' + " & _
        "applicant_race_2 + '" & vbTab & "' + " & _
        "applicant_race_3 + '" & vbTab & "' + " & _
        "applicant_race_4 + '" & vbTab & "' + " & _
        "applicant_race_5 + '" & vbTab & "' + " & _
        "co_applicant_race_1 + '" & vbTab & "' + " & _
        "co_applicant_race_2 + '" & vbTab & "' + " & _
        "co_applicant_race_3 + '" & vbTab & "' + " & _
        "co_applicant_race_4 + '" & vbTab & "' + " & _
        "co_applicant_race_5 + '" & vbTab & "' + " & _
        "applicant_sex + '" & vbTab & "' + " & _
        "co_applicant_sex + '" & vbTab & "' + " & _
        "applicant_income + '" & vbTab & "' + " & _
        "purchaser_type + '" & vbTab & "' + " & _
        "denial_reason_1 + '" & vbTab & "' + " & _
        "denial_reason_2 + '" & vbTab & "' + " & _
        "denial_reason_3 + '" & vbTab & "' + "    ' original values
                ' For apps other than HMDA, rate_spread and HOEPA_status each become an empty
                ' field, which is why two separators are written in their place.
                If strAppName = "HMDA" Then
                    strSQL = strSQL & "rate_spread + '" & vbTab & "' + " & _
                        "HOEPA_status + '" & vbTab & "' + "     ' original values
                Else
                    strSQL = strSQL & "'" & vbTab & "' + '" & vbTab & "' + "
                End If
                strSQL = strSQL & _
        "lien_status + '" & vbTab & "' + " & _
        "edit_status + '" & vbTab & "' + " & _
        "substring('0000000', 1, 7 - len(sequence)) + convert(nchar, sequence) + '" & vbTab & "' + " & _
        "(case when population is null then 'NA      ' when population = 0 then 'NA      ' else substring('00000000', 1, 8 - len(population)) + convert(nchar, population) end) + '" & vbTab & "' + " & _
        "(case when minority_population_percent is null then 'NA    ' when minority_population_percent = 0 then 'NA    ' else substring('000000', 1, 6 - len(minority_population_percent)) + convert(nchar, minority_population_percent) end) + '" & vbTab & "' + " & _
        "(case when median_income is null then 'NA      ' when median_income = 0 then 'NA      ' else substring('00000000', 1, 8 - len(median_income)) + convert(nchar, median_income) end) + '" & vbTab & "' + " & _
        "(case when tract_msa_income_percent is null then 'NA    ' when tract_msa_income_percent = 0 then 'NA    ' else substring('000000', 1, 6 - len(tract_msa_income_percent)) + convert(nchar, tract_msa_income_percent) end) + '" & vbTab & "' + " & _
        "(case when owner_occ_units is null then 'NA      ' when owner_occ_units = 0 then 'NA      ' else substring('00000000', 1, 8 - len(owner_occ_units)) + convert(nchar, owner_occ_units) end) + '" & vbTab & "' + " & _
        "(case when owner_occ_1_to_4_family is null then 'NA      ' when owner_occ_1_to_4_family = 0 then 'NA      ' else substring('00000000', 1, 8 - len(owner_occ_1_to_4_family)) + convert(nchar, owner_occ_1_to_4_family) end) + '" & vbTab & "' + " & _
        "app_date_pre_2004  " & _
        "FROM lar_data"

            Case "CSV"
                strSQL = "SELECT convert(nchar(4), year) + ',' + respid + ',' + agycd + ',' + loan_type + ',' + property_type + ',' + loan_purpose + ',' + occupancy + ',' + loan_amount + ',' + "    'original values
                If strAppName = "HMDA" Then
                    strSQL = strSQL & "preapprovals + ',' + "
                Else
                    strSQL = strSQL & "',' + "
                End If
                strSQL = strSQL & _
        "action_type + ',' + " & _
        "(case msa_code when 99999 then upper('NA   ') else substring('00000', 1, 5 - len(msa_code)) + convert(nchar, msa_code) end) + ',' + " & _
        "(case state_code when 99 then upper('NA') else substring('00', 1, 2 - len(state_code)) + convert(nchar, state_code) end) + ',' + " & _
        "(case county_code when 999 then upper('NA ') else substring('000', 1, 3 - len(county_code)) + convert(nchar, county_code) end) + ',' + " & _
        "tract_code + ',' + " & _
        "applicant_ethnicity + ',' + " & _
        "co_applicant_ethnicity + ',' + " & _
        "applicant_race_1 + ',' + " & _
        "applicant_race_2 + ',' + " & _
        "applicant_race_3 + ',' + " & _
        "applicant_race_4 + ',' + " & _
        "applicant_race_5 + ',' + " & _
        "co_applicant_race_1 + ',' + " & _
        "co_applicant_race_2 + ',' + " & _
        "co_applicant_race_3 + ',' + " & _
        "co_applicant_race_4 + ',' + " & _
        "co_applicant_race_5 + ',' + " & _
        "applicant_sex + ',' + " & _
        "co_applicant_sex + ',' + " & _
        "applicant_income + ',' + " & _
        "purchaser_type + ',' + " & _
        "denial_reason_1 + ',' + " & _
        "denial_reason_2 + ',' + " & _
        "denial_reason_3 + ',' + "    'original values
                If strAppName = "HMDA" Then
                    strSQL = strSQL & "rate_spread + ',' + " & _
                        "HOEPA_status + ',' + "     'original values
                Else
                    ' The CSV form of the same gap: with the comma already written after
                    ' denial_reason_3, ",," gives two empty fields before lien_status.
                    strSQL = strSQL & "',,' + "
                End If
                strSQL = strSQL & _
        "lien_status + ',' + " & _
        "edit_status + ',' + " & _
        "substring('0000000', 1, 7 - len(sequence)) + convert(nchar, sequence) + ',' + " & _
        "(case when population is null then 'NA      ' when population = 0 then 'NA      ' else substring('00000000', 1, 8 - len(population)) + convert(nchar, population) end) + ',' + " & _
        "(case when minority_population_percent is null then 'NA    ' when minority_population_percent = 0 then 'NA    ' else substring('000000', 1, 6 - len(minority_population_percent)) + convert(nchar, minority_population_percent) end) + ',' + " & _
        "(case when median_income is null then 'NA      ' when median_income = 0 then 'NA      ' else substring('00000000', 1, 8 - len(median_income)) + convert(nchar, median_income) end) + ',' + " & _
        "(case when tract_msa_income_percent is null then 'NA    ' when tract_msa_income_percent = 0 then 'NA    ' else substring('000000', 1, 6 - len(tract_msa_income_percent)) + convert(nchar, tract_msa_income_percent) end) + ',' + " & _
        "(case when owner_occ_units is null then 'NA      ' when owner_occ_units = 0 then 'NA      ' else substring('00000000', 1, 8 - len(owner_occ_units)) + convert(nchar, owner_occ_units) end) + ',' + " & _
        "(case when owner_occ_1_to_4_family is null then 'NA      ' when owner_occ_1_to_4_family = 0 then 'NA      ' else substring('00000000', 1, 8 - len(owner_occ_1_to_4_family)) + convert(nchar, owner_occ_1_to_4_family) end) + ',' + " & _
        "app_date_pre_2004  " & _
        "FROM lar_data"
            Case "DAT"
                strSQL = "SELECT convert(nchar(4), year) + " & _
                    "respid + " & _
                    "agycd + " & _
                    "loan_type + " & _
                    "property_type + " & _
                    "loan_purpose + " & _
                    "occupancy + " & _
                    "loan_amount + "
                If strAppName = "HMDA" Then
                    strSQL = strSQL & "preapprovals + "
                Else
                    ' DAT keeps preapprovals' one-character width with a single space so later
                    ' fixed positions do not move.
                    strSQL = strSQL & "' ' + "
                End If
                strSQL = strSQL & _
        "action_type + " & _
        "(case msa_code when 99999 then upper('NA   ') else substring('00000', 1, 5 - len(msa_code)) + convert(nchar, msa_code) end) + " & _
        "(case state_code when 99 then upper('NA') else substring('00', 1, 2 - len(state_code)) + convert(nchar, state_code) end) + " & _
        "(case county_code when 999 then upper('NA ') else substring('000', 1, 3 - len(county_code)) + convert(nchar, county_code) end) + " & _
        "tract_code + " & _
        "applicant_ethnicity + " & _
        "co_applicant_ethnicity + " & _
        "applicant_race_1 + " & _
        "applicant_race_2 + " & _
        "applicant_race_3 + " & _
        "applicant_race_4 + " & _
        "applicant_race_5 + " & _
        "co_applicant_race_1 + " & _
        "co_applicant_race_2 + " & _
        "co_applicant_race_3 + " & _
        "co_applicant_race_4 + " & _
        "co_applicant_race_5 + " & _
        "applicant_sex + " & _
        "co_applicant_sex + " & _
        "applicant_income + " & _
        "purchaser_type + " & _
        "denial_reason_1 + " & _
        "denial_reason_2 + " & _
        "denial_reason_3 + "
                If strAppName = "HMDA" Then
                    strSQL = strSQL & "rate_spread + " & _
                       "HOEPA_status + "
                Else
                    ' Six spaces fill the five-character rate_spread and the one-character
                    ' HOEPA_status, keeping every later DAT position in place.
                    strSQL = strSQL & "'      ' + "
                End If
                strSQL = strSQL & _
      "lien_status + " & _
      "edit_status + " & _
      "substring('0000000', 1, 7 - len(sequence)) + convert(nchar, sequence) + " & _
      "(case when population is null then 'NA      ' when population = 0 then 'NA      ' else substring('00000000', 1, 8 - len(population)) + convert(nchar, population) end) + " & _
      "(case when minority_population_percent is null then 'NA    ' when minority_population_percent = 0 then 'NA    ' else substring('000000', 1, 6 - len(minority_population_percent)) + convert(nchar, minority_population_percent) end) + " & _
      "(case when median_income is null then 'NA      ' when median_income = 0 then 'NA      ' else substring('00000000', 1, 8 - len(median_income)) + convert(nchar, median_income) end) + " & _
      "(case when tract_msa_income_percent is null then 'NA    ' when tract_msa_income_percent = 0 then 'NA    ' else substring('000000', 1, 6 - len(tract_msa_income_percent)) + convert(nchar, tract_msa_income_percent) end) + " & _
      "(case when owner_occ_units is null then 'NA      ' when owner_occ_units = 0 then 'NA      ' else substring('00000000', 1, 8 - len(owner_occ_units)) + convert(nchar, owner_occ_units) end) + " & _
      "(case when owner_occ_1_to_4_family is null then 'NA      ' when owner_occ_1_to_4_family = 0 then 'NA      ' else substring('00000000', 1, 8 - len(owner_occ_1_to_4_family)) + convert(nchar, owner_occ_1_to_4_family) end) + " & _
      "app_date_pre_2004  " & _
      "FROM lar_data"
        End Select

        ' Every non-empty result ends with "FROM lar_data", which callers extend by adding "_N", a
        ' WHERE clause, or both.
        Return strSQL
    End Function
#End Region

#Region "Private Function BuildLARSearchWhereClause() as String"
    ''' <summary>
    ''' Combines the main criteria, qualified with the lar_data table name, with the advanced
    ''' criteria joined by AND when blnHasAdvanced is set. The result is a bare condition with no
    ''' WHERE keyword.
    ''' </summary>
    Private Function BuildLARSearchWhereClause(ByVal _classLARSearchParameters As classLARSearchParameters, ByVal _classAdvancedLARSearchParameters As classAdvancedLARSearchParameters) As String
        BuildLARSearchWhereClause = _classLARSearchParameters.BuildWhereClause("lar_data")
        If _classAdvancedLARSearchParameters.blnHasAdvanced Then
            BuildLARSearchWhereClause = BuildLARSearchWhereClause & " AND " & _
               _classAdvancedLARSearchParameters.BuildWhereClause()
        End If
    End Function
#End Region

#Region "Public Sub RetrieveLAR(parameters as classParamObject)"
    ''' <summary>
    ''' Runs a LAR search against one disk or state table. strOperationType, in any case, picks the
    ''' SELECT: RETRIEVE for the grid, EXPORT for a file, SNAPSHOT for copying. Every "lar_data" in
    ''' the full text, WHERE clause included, is then replaced with the concrete table name, and the
    ''' same type picks the executor. An unknown operation type builds an empty search and runs
    ''' nothing.
    ''' </summary>
    Public Sub RetrieveLAR(ByVal parameters As classParamObject)
        Dim strSQL As String
        Dim strSearch As String = ""
        Dim strTable As String

        Try
            Select Case parameters.strOperationType.ToUpper
                Case "RETRIEVE"
                    strSearch = LARSearchSQLForDisplay() & " WHERE " & BuildLARSearchWhereClause(parameters.MainCriteria, parameters.AdvCriteria)
                Case "EXPORT"
                    strSearch = LARSearchSQLForExport(parameters.strFileType) & " WHERE " & BuildLARSearchWhereClause(parameters.MainCriteria, parameters.AdvCriteria)
                Case "SNAPSHOT"
                    strSearch = LARSearchSQLForSnapShot() & " WHERE " & BuildLARSearchWhereClause(parameters.MainCriteria, parameters.AdvCriteria)
            End Select

            'Do the LAR table dynamically
            If strAppName = "PMIC" And parameters.MainCriteria.blnLocation = False Then
                ' PMIC without a location filter reads a table per RID; otherwise the table is per
                ' state, so state 6 gives lar_data_6.
                strTable = "lar_data_" & parameters.MainCriteria.strRID
                strSQL = strSearch.Replace("lar_data", strTable)       'find lar_data and replace with lar_data_#
            Else
                strTable = "lar_data_" & parameters.intState
                strSQL = strSearch.Replace("lar_data", strTable)       'find lar_data and replace with lar_data_#
            End If

            'Execute query 
            Select Case parameters.strOperationType.ToUpper
                Case "RETRIEVE"
                    FillLARDataReader(strSQL, parameters)
                Case "EXPORT"
                    ExportDataReader(strSQL, parameters)
                Case "SNAPSHOT"
                    FillSnapshotWithDirectTable(strSQL, parameters)
            End Select

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Public Sub RetrieveLARFromSnapShot(parameters As classParamObject)"
    ''' <summary>
    ''' Runs the same search against the snapshot, where rows sit in plain lar_data, so no renaming
    ''' is done. Only "EXPORT" in upper case exports; any other operation type, SNAPSHOT included,
    ''' shows the rows in the grid.
    ''' </summary>
    Public Sub RetrieveLARFromSnapShot(ByVal parameters As classParamObject)
        Dim strSQL As String
        Try
            If parameters.strOperationType = "EXPORT" Then
                strSQL = LARSearchSQLForExport(parameters.strFileType) & " WHERE " & BuildLARSearchWhereClause(parameters.MainCriteria, parameters.AdvCriteria)
                ExportDataReader(strSQL, parameters)
            Else
                'display
                strSQL = LARSearchSQLForDisplay() & " WHERE " & BuildLARSearchWhereClause(parameters.MainCriteria, parameters.AdvCriteria)
                FillLARDataReader(strSQL, parameters)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Private Function TSSearchSQL() as string"
    ''' <summary>
    ''' Holds the DISTINCT column list for TS queries; the trailing space after hmda_panel_ts lets
    ''' callers append a join fragment, a WHERE or an ORDER BY directly.
    ''' </summary>
    Private Function TSSearchSQL() As String
        Dim strSQL As String
        strSQL = "SELECT DISTINCT " & _
        "hmda_panel_ts.year, " & _
        "hmda_panel_ts.respid, " & _
        "hmda_panel_ts.agycd, " & _
        "hmda_panel_ts.panel_name, " & _
        "hmda_panel_ts.panel_city, " & _
        "hmda_panel_ts.panel_state, " & _
        "hmda_panel_ts.panel_region, " & _
        "hmda_panel_ts.panel_assets, " & _
        "hmda_panel_ts.panel_other_lender, " & _
        "hmda_panel_ts.ts_name, " & _
        "hmda_panel_ts.ts_address, " & _
        "hmda_panel_ts.ts_city, " & _
        "hmda_panel_ts.ts_state, " & _
        "hmda_panel_ts.ts_zip, " & _
        "hmda_panel_ts.ts_tax_id, " & _
        "hmda_panel_ts.parent_name, " & _
         "hmda_panel_ts.parent_address, " & _
         "hmda_panel_ts.parent_city, " & _
         "hmda_panel_ts.parent_state, " & _
         "hmda_panel_ts.parent_zip, " & _
         "hmda_panel_ts.record_count, " & _
         "hmda_panel_ts.validity_error, " & _
         "hmda_panel_ts.topholder_rssdid, " & _
         "hmda_panel_ts.topholder_name, " & _
         "hmda_panel_ts.topholder_city, " & _
         "hmda_panel_ts.topholder_state, " & _
         "hmda_panel_ts.topholder_country, " & _
         "hmda_panel_ts.respondent_rssdid, " & _
         "hmda_panel_ts.parent_rssdid, " & _
         "hmda_panel_ts.respondent_fips, " & _
         "hmda_panel_ts.depostype " & _
        "FROM hmda_panel_ts "

        Return strSQL

    End Function
#End Region

#Region "Private Function BuildTSSearchWhereClause(parameters as classParamObjectTS) as string"
    ''' <summary>
    ''' Builds the text that follows "FROM hmda_panel_ts" for the TS search type, matched in any
    ''' case. byloanlocation returns a fragment starting with ", table WHERE", which adds a second
    ''' table to the FROM list as a join; the other types return " where " plus conditions. Missing
    ''' criteria and unknown types give an empty string. Free-text values have single quotes doubled
    ''' and match anywhere through LIKE '%...%'.
    ''' </summary>
    Private Function BuildTSSearchWhereClause(ByVal parameters As classParamObjectTS) As String
        Dim strWhere As String = ""

        'Note that the MSA is not included in all cases.
        Select Case parameters.strSearchType.ToLower
            Case "byloanlocation"
                ' When MSA and state are both 0 there is no location filter. MSA > 0 uses the
                ' institution-MSA-state summary with an optional state filter; otherwise only the
                ' state table is used.
                If Not (parameters.intMSA = 0 And parameters.intState = 0) Then
                    If parameters.intMSA > 0 Then      'Therefore we are only going to have to search by MSA and state
                        strWhere = ", raw_data_inst_msa_state  WHERE ( hmda_panel_ts.respid = " & _
                            "raw_data_inst_msa_state.respid ) AND  ( hmda_panel_ts.agycd = " & _
                            "raw_data_inst_msa_state.agycd ) AND  ( ( raw_data_inst_msa_state.msa_code = " & parameters.intMSA.ToString & _
                            " )" & " AND  "
                        If parameters.intState > 0 Then
                            strWhere = strWhere & " ( raw_data_inst_msa_state.state_code = " & parameters.intState.ToString & " ) AND  "
                        End If
                        ' This condition closes the bracket opened before msa_code, so the
                        ' parentheses balance whether or not the state condition was added.
                        strWhere = strWhere & "( raw_data_inst_msa_state.record_count > 0 ) )   "
                    Else            'Therefore we are only going to have to search by state and not MSA
                        strWhere = " , raw_data_inst_state WHERE (hmda_panel_ts.respid = raw_data_inst_state.respid) AND (hmda_panel_ts.agycd = raw_data_inst_state.agycd) AND ((raw_data_inst_state.state_code = " & parameters.intState.ToString & ") AND (raw_data_inst_state.record_count > 0)) "
                    End If
                End If
            Case "homeofficelocation"
                ' Each condition starts with " AND ", and Substring(5) then cuts the first five
                ' characters: " AND ( x )" becomes "( x )" after " where ".
                If Not (parameters.strCity Is Nothing Or parameters.strCity = "") Then
                    strWhere = " AND ( hmda_panel_ts.panel_city like '%" & Replace(parameters.strCity, "'", "''") & "%' ) "
                End If
                If parameters.intState > 0 Then
                    strWhere = strWhere & " AND ( ( hmda_panel_ts.panel_state = '" & Replace(parameters.strStateAbv, "'", "''") & "' ) )"
                End If
                If Not strWhere = "" Then
                    strWhere = " where " & strWhere.Substring(5)
                End If
            Case "institutionname"
                If Not (parameters.strInstName Is Nothing Or parameters.strInstName = "") Then
                    strWhere = strWhere & " AND ( hmda_panel_ts.ts_name like '%" & Replace(parameters.strInstName, "'", "''") & "%' ) "
                End If
                If Not (parameters.strRID Is Nothing Or parameters.strRID = "") Then
                    strWhere = strWhere & " AND ( hmda_panel_ts.respid like '%" & Replace(parameters.strRID, "'", "''") & "%' ) "
                End If
                ' An agency code of "0" is treated the same as an empty one: no agency filter.
                If Not (parameters.strAgencyCode Is Nothing Or parameters.strAgencyCode = "" Or parameters.strAgencyCode = "0") Then
                    strWhere = strWhere & " AND ( hmda_panel_ts.agycd = '" & Replace(parameters.strAgencyCode, "'", "''") & "' ) "
                End If
                If Not strWhere = "" Then
                    strWhere = " where " & strWhere.Substring(5)
                End If
            Case "byotherdetails"
                If Not (parameters.strTaxID Is Nothing Or parameters.strTaxID = "") Then
                    strWhere = strWhere & " AND ( hmda_panel_ts.ts_tax_id like '%" & Replace(parameters.strTaxID, "'", "''") & "%' ) "
                End If
                If Not parameters.lngAsset = 0 Then
                    ' strAssetSymbol is inserted as the comparison operator, so ">" with 500 gives
                    ' "panel_assets > 500"; an lngAsset of 0 means no asset filter.
                    strWhere = strWhere & " AND ( hmda_panel_ts.panel_assets " & parameters.strAssetSymbol & " " & parameters.lngAsset.ToString & " ) "
                End If
                ' An intOtherLenderCode of -1 means no other-lender filter.
                If Not parameters.intOtherLenderCode = -1 Then
                    strWhere = strWhere & " AND ( hmda_panel_ts.panel_other_lender = " & parameters.intOtherLenderCode.ToString & " ) "
                End If
                If Not strWhere = "" Then
                    strWhere = " where " & strWhere.Substring(5)
                End If
            Case "rssdtopholder"
                If Not (parameters.strRespRssd Is Nothing Or parameters.strRespRssd = "") Then
                    strWhere = strWhere & " AND ( hmda_panel_ts.respondent_rssdid like '%" & Replace(parameters.strRespRssd, "'", "''") & "%' ) "
                End If
                If Not (parameters.strThName Is Nothing Or parameters.strThName = "") Then
                    strWhere = strWhere & " AND ( hmda_panel_ts.topholder_name like '%" & Replace(parameters.strThName, "'", "''") & "%' ) "
                End If
                If Not (parameters.strThRssd Is Nothing Or parameters.strThRssd = "") Then
                    strWhere = strWhere & " AND ( hmda_panel_ts.topholder_rssdid like '%" & Replace(parameters.strThRssd, "'", "''") & "%' ) "
                End If
                If Not strWhere = "" Then
                    strWhere = " where " & strWhere.Substring(5)
                End If
        End Select

        Return strWhere
    End Function
#End Region

#Region "Public Sub RetrieveTSSearchResults(parameters As classParamObjectTS)"
    ''' <summary>
    ''' Runs a TS search and fills _frmTSSearch.DsPanelTS1. The condition record_count &gt; 0 on
    ''' hmda_panel_ts is always added, with "and" when the builder already produced a WHERE and as
    ''' the only WHERE when it did not. For byloanlocation the fragment already requires
    ''' record_count &gt; 0 on the summary table, and this adds the same test on hmda_panel_ts.
    ''' </summary>
    Public Sub RetrieveTSSearchResults(ByVal parameters As classParamObjectTS)
        Dim strSQL As String
        Dim strWhere As String
        Try
            strSQL = TSSearchSQL()
            strWhere = BuildTSSearchWhereClause(parameters)
            If strWhere <> "" Then
                strWhere = strWhere & " and hmda_panel_ts.record_count > 0"
            Else
                strWhere = strWhere & " where hmda_panel_ts.record_count > 0"
            End If
            strSQL = strSQL & strWhere
            FillTSDataSet(strSQL, _frmTSSearch.DsPanelTS1)              'Fill typed dataset with current data
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Private Function MSAOfficeSQL(ByVal strRID as String, ByVal strAgencyCode as String) as string"
    ''' <summary>
    ''' Selects one institution's MSA office rows by respid and agycd, with single quotes doubled.
    ''' msa_code is padded with zeros to five characters as text, so "123" becomes "00123".
    ''' </summary>
    Private Function MSAOfficeSQL(ByVal strRID As String, ByVal strAgencyCode As String) As String
        Dim strSQL As String

        strSQL = "SELECT  " & _
    "raw_data_msa_office.year , " & _
    "raw_data_msa_office.agycd , " & _
    "raw_data_msa_office.respid , " & _
    "substring('00000', 1, 5 - len(raw_data_msa_office.msa_code)) + raw_data_msa_office.msa_code as msa_code, " & _
    "raw_data_msa_office.msa_name " & _
    "FROM raw_data_msa_office WHERE ( raw_data_msa_office.respid = '" & Replace(strRID, "'", "''") & "' ) and ( raw_data_msa_office.agycd = '" & Replace(strAgencyCode, "'", "''") & "' )  ORDER BY agycd, respid"

        Return strSQL

    End Function
#End Region

#Region "Public Sub RetrieveMSAOffice(strRID as String, strAgencyCode as String)"
    ''' <summary>
    ''' Fills _frmMSAOffice.DsMSAOffice1 with the offices of one institution.
    ''' </summary>
    Public Sub RetrieveMSAOffice(ByVal strRID As String, ByVal strAgencyCode As String)
        Dim strSQL As String

        Try
            strSQL = MSAOfficeSQL(strRID, strAgencyCode)
            FillMSAOfficeDataSet(strSQL, _frmMSAOffice.DsMSAOffice1)    'Fill typed dataset with current data
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Public Function RetrieveStateMSACountyNames(state as integer, msa as integer, county as integer) as string()"
    ''' <summary>
    ''' Returns state, MSA and county names for one code triple; each name is "" when it is NULL or
    ''' when no row matches.
    ''' </summary>
    Public Function RetrieveStateMSACountyNames(ByVal intState As Integer, _
                                            ByVal intMSA As Integer, _
                                            ByVal intCounty As Integer) As String()
        Dim strNames() As String
        Dim strSQL As String

        Try
            ' coalesce keeps NULLs away from GetString in ExecuteDataReader.
            strSQL = "select coalesce(state_name, '') as state_name, coalesce(msa_name, '') as msa_name, coalesce(county_name, '') as county_name from raw_data_msa_state_county where state_code = " & intState.ToString & _
                        " and msa_code = " & intMSA.ToString & _
                        " and county_code = " & intCounty.ToString
            strNames = ExecuteDataReader(strSQL)
        Catch ex As Exception
            Throw ex
        End Try

        Return strNames
    End Function
#End Region

#Region "Private Function RetrieveStateListForDiskSQL(intDisk as integer) as string"
    ''' <summary>
    ''' Lists "abbreviation-name" for the states in region intDiskNumber; the column alias carries
    ''' the number, so disk 2 gives state_for_region_2.
    ''' </summary>
    Private Function RetrieveStateListForDiskSQL(ByVal intDiskNumber As Integer) As String
        Dim strSQL As String = ""

        strSQL = "SELECT state_name_abv + '-' + state_name as state_for_region_" & intDiskNumber.ToString & " FROM raw_data_state WHERE ( region_code = " & _
                intDiskNumber.ToString & " ) ORDER BY state_name_abv"
        Return strSQL
    End Function
#End Region

#Region "Public Function RetrieveStateListForDisk() as DataTable"
    ''' <summary>
    ''' Builds a side-by-side table with one column per disk, listing that disk's states. Each
    ''' disk's list is first filled into its own table disk_N; then all_disks gets one column disk_N
    ''' per disk and as many rows as the longest list. Shorter columns stay empty below their last
    ''' state: with 3 states on disk_1 and 5 on disk_2, rows 3 and 4 have only disk_2 set. Disks are
    ''' numbered 1 to intCDCount.
    ''' </summary>
    Public Function RetrieveStateListForDisk() As DataTable
        Dim drRows As DataRow
        Dim ds As New DataSet
        Dim intCDRomTable As Integer
        Dim intMaxRowCount As Integer      'Used to keep track of the maximum number of rows in any table
        ' Slot N - 1 holds the row count of disk N's table.
        Dim intTableRowCount(intCDCount - 1) As Integer
        Dim intRow As Integer       'No of rows in an individual table
        Dim intTableRowMax As Integer    'Maximum row count for any table

        Try
            For intCDRomTable = 1 To intCDCount
                FillDataSet(ds, RetrieveStateListForDiskSQL(intCDRomTable), "disk_" & intCDRomTable.ToString)
                intRow = ds.Tables("disk_" & intCDRomTable.ToString).Rows.Count
                intTableRowCount(intCDRomTable - 1) = intRow
                If intRow > intTableRowMax Then intTableRowMax = intRow
            Next

            'Add the main table that is going to have all the individual columns added in
            ds.Tables.Add("all_disks")

            'Populate the main table with the appropriate columns
            For intCDRomTable = 1 To intCDCount
                ds.Tables("all_disks").Columns.Add("disk_" & intCDRomTable.ToString)
            Next

            'Now add the rows
            For intRow = 0 To intTableRowMax - 1
                drRows = ds.Tables("all_disks").NewRow
                For intCDRomTable = 1 To intCDCount
                    ' The disk still has a state at this row index when its count minus 1 is at
                    ' least intRow.
                    If intTableRowCount(intCDRomTable - 1) - 1 >= intRow Then
                        drRows("disk_" & intCDRomTable.ToString) = ds.Tables("disk_" & intCDRomTable.ToString).Rows(intRow).Item(0)
                    End If
                Next
                ds.Tables("all_disks").Rows.Add(drRows)
            Next

            RetrieveStateListForDisk = ds.Tables("all_disks")
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Private Function InstitutionListSQL() as string"
    ''' <summary>
    ''' Lists every institution with its rid_agency key; a NULL record_count is reported as 0, and
    ''' rows are ordered by agency and then respid.
    ''' </summary>
    Private Function InstitutionListSQL() As String
        Dim strSQL As String
        strSQL = "SELECT  " & _
   "hmda_panel_ts.respid , " & _
   "hmda_panel_ts.agycd , " & _
   "hmda_panel_ts.respid+hmda_panel_ts.agycd As rid_agency, " & _
   "hmda_panel_ts.panel_name , " & _
   "hmda_panel_ts.ts_name ,  " & _
   "CASE when record_count IS NULL THEN 0 ELSE record_count END record_count , " & _
   "hmda_panel_ts.validity_error " & _
   "FROM hmda_panel_ts ORDER BY agycd, respid"
        Return strSQL
    End Function
#End Region

#Region "Public Function RetrieveInstitutionList() as Dataset"
    ''' <summary>
    ''' Fills a new dataset's institution_list table with every institution.
    ''' </summary>
    Public Function RetrieveInstitutionList() As DataSet
        Dim strSQL As String
        Dim ds As New DataSet

        Try

            strSQL = InstitutionListSQL()
            FillDataSet(ds, strSQL, "institution_list")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Private Function MSAReportSQL(ByVal strQueryType as string, ByVal intState as integer) as string"
    ''' <summary>
    ''' Builds MSA report SQL. "&lt;A" returns every MSA, with code 99999 rows added through UNION
    ''' under the name 'NA'; "N/" or "NA" returns only 99999; any other value limits rows to
    ''' intState. An MSA with a NULL name is reported under code 100000. The type is upper-cased, so
    ''' "na" matches too.
    ''' </summary>
    Private Function MSAReportSQL(ByVal strQueryType As String, ByVal intState As Integer) As String
        Dim strSQL As String = ""

        Select Case strQueryType.ToUpper
            Case "<A"
                strSQL = "SELECT case when msa_name is null then 100000 else msa_code end msa_code, raw_data_msa_state.msa_name, sum(raw_data_msa_state.record_count) as record_count " & _
                "FROM raw_data_msa_state WHERE msa_code <> 99999" & _
                " GROUP BY msa_code, msa_name " & _
                "UNION SELECT case when msa_name is null then 100000 else msa_code end msa_code, 'NA' as msa_name, Sum(raw_data_msa_state.record_count) " & _
                "FROM raw_data_msa_state WHERE msa_code = 99999" & _
                " GROUP BY msa_code, msa_name "
            Case "N/", "NA"
                strSQL = "SELECT case when msa_name is null then 100000 else msa_code end msa_code, msa_name, sum(raw_data_msa_state.record_count) as record_count " & _
                "FROM raw_data_msa_state " & _
                " WHERE raw_data_msa_state.msa_code = 99999" & _
                " GROUP BY msa_code, msa_name"
            Case Else
                strSQL = "SELECT case when msa_name is null then 100000 else msa_code end msa_code, msa_name, sum(raw_data_msa_state.record_count) as record_count " & _
                "FROM raw_data_msa_state" & _
                " WHERE raw_data_msa_state.state_code = " & intState.ToString & _
                " GROUP BY msa_code, msa_name"
        End Select

        Return strSQL

    End Function
#End Region

#Region "Public Function RetrieveMSAList(ByVal strQueryType as string, ByVal intState as integer) as DataTable"
    ''' <summary>
    ''' Runs the MSA report query and returns its only table.
    ''' </summary>
    Public Function RetrieveMSAList(ByVal strQueryType As String, ByVal intState As Integer) As DataTable
        Dim ds As New DataSet
        Dim strSQL As String = ""
        Try
            strSQL = MSAReportSQL(strQueryType, intState)
            FillDataSet(ds, strSQL)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Private Function StateReportSQL() as string"
    ''' <summary>
    ''' Builds the state report SQL: states with record_count &gt; 0 and their region, with a
    ''' NULL-name state reported under code 100.
    ''' </summary>
    Private Function StateReportSQL() As String
        Dim strSQL As String

        strSQL = "SELECT case when state_name is null then 100 else state_code end state_code, " & _
            " state_name_abv,  " & _
            " state_name, sum(record_count) as record_count, " & _
            " region_code FROM raw_data_state WHERE raw_data_state.record_count > 0 " & _
            " GROUP BY state_code, state_name_abv, state_name, region_code "

        Return strSQL

    End Function
#End Region

#Region "Public Function RetrieveStateList()  as DataTable"
    ''' <summary>
    ''' Runs the state report query and returns its only table.
    ''' </summary>
    Public Function RetrieveStateList() As DataTable
        Dim ds As New DataSet

        Try
            FillDataSet(ds, StateReportSQL)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Private Function CountyReportSQL(ByVal strQueryType as string, ByVal intState as integer) as string"
    ''' <summary>
    ''' Builds county report SQL. A NULL state name gives state 100 and a NULL county name gives
    ''' county 1000. "&lt;A" returns all counties, "N/" or "NA" returns states 0 and 99, and
    ''' anything else returns one state; the type is upper-cased first.
    ''' </summary>
    Private Function CountyReportSQL(ByVal strQueryType As String, ByVal intState As Integer) As String
        Dim strSQL As String = ""

        Select Case strQueryType.ToUpper
            Case "<A"
                strSQL = "SELECT DISTINCT case when state_name is null then 100 else state_code end state_code, case when county_name is null then 1000 else county_code end county_code, raw_data_msa_state_county.county_name, sum(record_count) as record_count " & _
                    " FROM raw_data_msa_state_county " & _
                    "GROUP BY state_code,state_name, county_code, county_name"
            Case "N/", "NA"
                strSQL = "SELECT DISTINCT case when state_name is null then 100 else state_code end state_code, case when county_name is null then 1000 else county_code end county_code, raw_data_msa_state_county.county_name, sum(record_count) as record_count " & _
                    " FROM raw_data_msa_state_county " & _
                    " WHERE ( state_code = 0 ) OR  ( state_code = 99 ) GROUP BY state_code, state_name, county_code, county_name"
            Case Else
                strSQL = "SELECT DISTINCT case when state_name is null then 100 else state_code end state_code, case when county_name is null then 1000 else county_code end county_code, raw_data_msa_state_county.county_name, sum(record_count) as record_count " & _
                    " FROM raw_data_msa_state_county" & _
                    " WHERE raw_data_msa_state_county.state_code = " & intState.ToString & _
                    " GROUP BY state_code, state_name, county_code, county_name"

        End Select

        Return strSQL

    End Function
#End Region

#Region "Public Function RetrieveCountyList(ByVal strQueryType as string, ByVal intState as integer) as DataTable"
    ''' <summary>
    ''' Runs the county report query and returns its only table.
    ''' </summary>
    Public Function RetrieveCountyList(ByVal strQueryType As String, ByVal intState As Integer) As DataTable
        Dim ds As New DataSet
        Dim strSQL As String = ""

        Try
            strSQL = CountyReportSQL(strQueryType, intState)
            FillDataSet(ds, strSQL)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Public Function ExportAllInstitutions() as dsPanelTS.hmda_panel_tsDataTable"
    ''' <summary>
    ''' Fills a new typed dataset with every institution, ordered by agency and respid, and returns
    ''' its hmda_panel_ts table.
    ''' </summary>
    Public Function ExportAllInstitutions() As dsPanelTS.hmda_panel_tsDataTable
        Dim ds As New dsPanelTS
        Dim strSQL As String
        Try
            strSQL = TSSearchSQL() & "ORDER BY hmda_panel_ts.agycd, hmda_panel_ts.respid"
            FillTSDataSet(strSQL, ds)
            Return ds.hmda_panel_ts
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function CountForLARCDExportSQL(ByVal intCDNumber as integer) as string"
    ''' <summary>
    ''' Builds the record count for one disk of the LAR CD export. The last disk also takes region 0
    ''' and any region above it: with intCDCount 3, disk 1 counts region 1, and disk 3 counts region
    ''' 0 or any region of 3 or more.
    ''' </summary>
    Public Function CountForLARCDExportSQL(ByVal intCDNumber As Integer) As String
        Dim strSQL As String = ""

        If intCDNumber <> intCDCount Then
            strSQL = "Select sum(record_count) FROM raw_data_state WHERE region_code = " & intCDNumber.ToString
        Else
            'Changed from a "between function" as this creates an index seek operation in sql ce which is much quicker than a table scan
            strSQL = "Select sum(record_count) FROM raw_data_state WHERE region_code = 0 or region_code >= " & intCDNumber.ToString
        End If

        Return strSQL
    End Function
#End Region

#Region "Public Function RetrieveCountForLARCDExport(ByVal intCDNumber as integer) as integer"
    ''' <summary>
    ''' Returns the record count for one disk; a NULL sum becomes 0.
    ''' </summary>
    Public Function RetrieveCountForLARCDExport(ByVal intCDNumber As Integer) As Integer
        Try
            Return Convert.ToInt32(ExecuteScalar(CountForLARCDExportSQL(intCDNumber), conSqlCe(0)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Private Function RetrieveStateListForLARCDExportSQL(ByVal intCDNumber as integer) as string"
    ''' <summary>
    ''' HMDA lists the states of one region; other apps list all states through StateReportSQL
    ''' whatever intCDNumber is.
    ''' </summary>
    Private Function RetrieveStateListForLARCDExportSQL(ByVal intCDNumber As Integer) As String
        Dim strSQL As String = ""
        If strAppName = "HMDA" Then
            strSQL = "SELECT  raw_data_state.state_code, raw_data_state.state_name_abv, raw_data_state.state_name, raw_data_state.region_code, raw_data_state.record_count " & _
                    "FROM raw_data_state WHERE raw_data_state.region_code = " & intCDNumber.ToString & _
                    " ORDER BY raw_data_state.state_code"
        Else
            strSQL = StateReportSQL()
        End If
        Return strSQL
    End Function
#End Region

#Region "Public Function RetrieveStateListForLARCDExport(ByVal intCDNumber as integer) as DataTable"
    ''' <summary>
    ''' Runs the state list query for the LAR CD export and returns its only table.
    ''' </summary>
    Public Function RetrieveStateListForLARCDExport(ByVal intCDNumber As Integer) As DataTable
        Dim ds As New DataSet

        Try
            FillDataSet(ds, RetrieveStateListForLARCDExportSQL(intCDNumber))
            Return ds.Tables(0)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Private Function ExportLARCDSQL(ByVal intState As Integer, ByVal strFileType As String) as String"
    ''' <summary>
    ''' Adds "_" and the state to the trailing "FROM lar_data" of the export SELECT, so state 6
    ''' gives "FROM lar_data_6"; with no WHERE, the whole table is exported.
    ''' </summary>
    Private Function ExportLARCDSQL(ByVal intState As Integer, ByVal strFileType As String) As String
        Dim strSearch As String

        strSearch = LARSearchSQLForExport(strFileType) & "_" & intState.ToString

        Return strSearch
    End Function
#End Region

#Region "Public Sub ExportLARCD(parameters as classParamObject)"
    ''' <summary>
    ''' Builds and runs the export for one state's table; there is no Try here, so errors go
    ''' straight to the caller.
    ''' </summary>
    Public Sub ExportLARCD(ByVal parameters As classParamObject)
        Dim strSQL As String

        'Build the SQL
        strSQL = ExportLARCDSQL(parameters.intState, parameters.strFileType)

        'Execute query and export the data
        ExportLARCDDataReader(strSQL, parameters)
    End Sub
#End Region

#Region "Private Function CountForMSAOfficeSQL() as string"
    ''' <summary>
    ''' Counts every row of raw_data_msa_office.
    ''' </summary>
    Private Function CountForMSAOfficeSQL() As String
        Return "SELECT count(*) FROM raw_data_msa_office"
    End Function
#End Region

#Region "Public Function RetrieveCountForMSAOffice() as integer"
    ''' <summary>
    ''' Returns the MSA office row count for the export progress total; NULL becomes 0.
    ''' </summary>
    Public Function RetrieveCountForMSAOffice() As Integer
        Try
            Return Convert.ToInt32(ExecuteScalar(CountForMSAOfficeSQL, conSqlCe(0)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function MSAOfficeSQL() as string"
    ''' <summary>
    ''' Selects every MSA office row in the column order BuildMSAOfficeRow reads: year, agycd,
    ''' respid, msa_code, msa_name, with msa_code left unpadded.
    ''' </summary>
    Public Function MSAOfficeSQL() As String
        Dim strSQL As String

        strSQL = "SELECT  " & _
       "raw_data_msa_office.year , " & _
       "raw_data_msa_office.agycd , " & _
       "raw_data_msa_office.respid , " & _
       "raw_data_msa_office.msa_code , " & _
       "raw_data_msa_office.msa_name " & _
       "FROM raw_data_msa_office "

        Return strSQL
    End Function
#End Region

#Region "Public Sub ExportMSAOffice(parameters as classParamObject)"
    ''' <summary>
    ''' Exports every MSA office row by passing the full-table SQL to the private two-argument
    ''' overload.
    ''' </summary>
    Public Sub ExportMSAOffice(ByVal parameters As classParamObject)
        Try
            ExportMSAOffice(MSAOfficeSQL, parameters)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Private Function MSADescriptionSQL() as string"
    ''' <summary>
    ''' Lists distinct MSA codes and names for MSAs with records and a name.
    ''' </summary>
    Private Function MSADescriptionSQL() As String
        Return "SELECT DISTINCT raw_data_msa_state.msa_code, raw_data_msa_state.msa_name FROM raw_data_msa_state " & _
                " WHERE (raw_data_msa_state.record_count > 0) " & _
                " AND ( raw_data_msa_state.msa_name is not null )"
    End Function
#End Region

#Region "Public Function ExportMSADescription() as DataTable"
    ''' <summary>
    ''' Runs the MSA description query and returns its only table.
    ''' </summary>
    Public Function ExportMSADescription() As DataTable
        Dim ds As New DataSet
        Try
            FillDataSet(ds, MSADescriptionSQL)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Private Function CountForAgencySQL(ByVal intAgencyCode as Integer) as string"
    ''' <summary>
    ''' Sums the records of one agency over raw_data_inst_state; the code is compared as text, so 3
    ''' becomes '3'.
    ''' </summary>
    Private Function CountForAgencySQL(ByVal intAgencyCode As Integer) As String
        Dim strSQL As String

        strSQL = "SELECT sum(record_count) FROM raw_data_inst_state " & _
                " WHERE agycd = '" & _
                intAgencyCode.ToString & "'"

        Return strSQL
    End Function
#End Region

#Region "Public Function RetrieveTotalCountForAgencyExport(ByVal intAgencyCode as Integer) as integer"
    ''' <summary>
    ''' Returns the agency's total record count for the export progress; NULL becomes 0.
    ''' </summary>
    Public Function RetrieveTotalCountForAgencyExport(ByVal intAgencyCode As Integer) As Integer
        Try
            Return Convert.ToInt32(ExecuteScalar(CountForAgencySQL(intAgencyCode), conSqlCe(0)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function CountForAgencyExportByCD(ByVal intCDNumber as integer, ByVal intAgencyCode as Integer) as string"
    ''' <summary>
    ''' Builds the per-disk agency count by joining to raw_data_state for region_code. The last disk
    ''' takes region 0 and regions above it, written here as "= n or = 0 or &gt; n", which selects
    ''' the same rows as the "&gt;=" form in CountForLARCDExportSQL.
    ''' </summary>
    Public Function CountForAgencyExportByCD(ByVal intCDNumber As Integer, ByVal intAgencyCode As Integer) As String
        Dim strSQL As String

        If intCDNumber <> intCDCount Then
            strSQL = "SELECT sum(raw_data_inst_state.record_count) " & _
                    "FROM raw_data_inst_state, raw_data_state " & _
                    "WHERE ( raw_data_inst_state.state_code = raw_data_state.state_code ) and ( (agycd = '" & intAgencyCode.ToString & "' ) and " & _
                    " ( raw_data_state.region_code = " & intCDNumber.ToString & " ) ) "
        Else
            strSQL = "SELECT sum(raw_data_inst_state.record_count)  " & _
                    " FROM raw_data_inst_state, raw_data_state " & _
                    "WHERE ( raw_data_inst_state.state_code = raw_data_state.state_code ) and ( (agycd = '" & intAgencyCode & "' ) and " & _
                    " ( raw_data_state.region_code = " & intCDNumber.ToString & " or raw_data_state.region_code = 0 or raw_data_state.region_code > " & intCDNumber.ToString & ") ) "
        End If

        Return strSQL
    End Function
#End Region

#Region "Public Function RetrieveCountForAgencyExportByCD(ByVal intAgencyCode as Integer) as integer()"
    ''' <summary>
    ''' Slot N - 1 holds the count for disk N, one query per disk; a NULL sum gives 0.
    ''' </summary>
    Public Function RetrieveCountForAgencyExportByCD(ByVal intAgencyCode As Integer) As Integer()
        Dim intCDs(intCDCount - 1) As Integer
        Dim intCDCounter As Integer

        Try
            For intCDCounter = 1 To intCDCount
                intCDs(intCDCounter - 1) = Convert.ToInt32(ExecuteScalar(CountForAgencyExportByCD(intCDCounter, intAgencyCode), conSqlCe(0)))
            Next

            Return intCDs
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Public Function RetrieveStateInformationForAgencyExport() as DataTable"
    ''' <summary>
    ''' Returns the same state report table as RetrieveStateList.
    ''' </summary>
    Public Function RetrieveStateInformationForAgencyExport() As DataTable
        Dim ds As New DataSet
        Try
            FillDataSet(ds, StateReportSQL)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Private Function ExportByAgencySQL(ByVal intState as Integer, ByVal intAgencyCode as Integer, ByVal strFileType as String) as String"
    ''' <summary>
    ''' Adds the table suffix and an agency filter to the export SELECT, so state 6 with agency 3
    ''' gives "FROM lar_data_6 WHERE agycd = '3'".
    ''' </summary>
    Private Function ExportByAgencySQL(ByVal intState As Integer, ByVal intAgencyCode As Integer, ByVal strFileType As String) As String
        Dim strSearch As String

        strSearch = LARSearchSQLForExport(strFileType) & "_" & intState.ToString & " WHERE agycd = '" & intAgencyCode.ToString & "'"

        Return strSearch
    End Function
#End Region

#Region "Public Sub ExportLARByAgency(parameters as classParamObject)"
    ''' <summary>
    ''' Builds the agency export for one state's table and streams it through
    ''' ExportAgencyDataReader; there is no Try here, so errors go straight to the caller.
    ''' </summary>
    Public Sub ExportLARByAgency(ByVal parameters As classParamObject)
        Dim strSQL As String

        'Build the SQL
        strSQL = ExportByAgencySQL(parameters.intState, parameters.intAgencyCode, parameters.strFileType)

        'Execute query and export the data
        ExportAgencyDataReader(strSQL, parameters)
    End Sub
#End Region

End Class
