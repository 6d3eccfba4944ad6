''' <summary>
''' Builds the names and .sdf file paths of SQL Server Compact databases and creates connection
''' objects for them, using shared variables and arrays declared outside this class. Index 0 is the
''' main database, and indexes 1 to intCDCount are the numbered CD databases.
''' InitializeSqlCeVariables must run before the two connection methods, because they read the paths
''' it stores in strSDFFile. A snapshot connection is built separately from a path the caller
''' supplies. StopDatabase runs an external stop program and then calls CheckDatabaseRunning to
''' confirm the database is gone.
''' </summary>
Public Class classDBInit
    Public Sub InitializeSqlCeVariables()
        Dim intI As Integer

        ' For example, strAppName "HMDA" and year 2009 give "HMDARAW09", and CD index 2 gives
        ' "HMDARAW09_2"; if intCDCount is 0 the loop adds no CD names.
        strSqlCeDB(0) = strAppName & "RAW" & Right(intProductYear.ToString, 2)
        For intI = 1 To intCDCount
            strSqlCeDB(intI) = strAppName & "RAW" & Right(intProductYear.ToString, 2) & "_" & intI.ToString
        Next intI

        ' SDF file path
        If strAppName = "HMDA" Then
            ' The trailing backslash test avoids a doubled separator when joining the directory
            ' and file name.
            If Right(strAppDir, 1) = "\" Then
                strSDFFile(0) = strAppDir & strSqlCeDB(0) & ".sdf"
            Else
                strSDFFile(0) = strAppDir & "\" & strSqlCeDB(0) & ".sdf"
            End If
        Else
            If Right(strCDDrive, 1) = "\" Then
                strSDFFile(0) = strCDDrive & strAppName & "RAW" & Right(intProductYear.ToString, 2) & "\" & strSqlCeDB(0) & ".sdf"
            Else
                strSDFFile(0) = strCDDrive & "\" & strAppName & "RAW" & Right(intProductYear.ToString, 2) & "\" & strSqlCeDB(0) & ".sdf"
            End If
        End If
        ' Each CD database sits in its own folder, for example "HMDARAW09_2\HMDARAW09_2.sdf" under
        ' the CD drive.
        If Right(strCDDrive, 1) = "\" Then
            For intI = 1 To intCDCount
                strSDFFile(intI) = strCDDrive & strAppName & "RAW" & Right(intProductYear.ToString, 2) & "_" & intI.ToString & "\" & strSqlCeDB(intI) & ".sdf"
            Next intI
        Else
            For intI = 1 To intCDCount
                strSDFFile(intI) = strCDDrive & "\" & strAppName & "RAW" & Right(intProductYear.ToString, 2) & "_" & intI.ToString & "\" & strSqlCeDB(intI) & ".sdf"
            Next intI
        End If
    End Sub
    Public Sub InitializeSqlCeConnectionObjectHardDrive()
        conSqlCe(0) = New System.Data.SqlServerCe.SqlCeConnection
        ' The connection is only created here, not opened; Max Database Size is given in
        ' megabytes.
        conSqlCe(0).ConnectionString = "Data Source = " & strSDFFile(0) & ";Max Database Size = 4090;"
    End Sub
    Public Sub InitializeSqlCeConnectionObjectCD()
        Dim intI As Integer

        For intI = 1 To intCDCount
            conSqlCe(intI) = New System.Data.SqlServerCe.SqlCeConnection
            conSqlCe(intI).ConnectionString = "Data Source = " & strSDFFile(intI) & ";Max Database Size = 4090;"
        Next intI
    End Sub
    Public Sub InitializeSqlCeConnectionObjectSnapShot(ByVal strFilePath As String)
        Try
            ' Checks if file exists
            If Not System.IO.File.Exists(strFilePath) Then
                ' Throwing before the assignment leaves any earlier conSnapShot unchanged when the
                ' file is missing.
                Throw New Exception("Database file for snapshot database does not exist")
            End If

            conSnapShot = New System.Data.SqlServerCe.SqlCeConnection
            conSnapShot.ConnectionString = "Data Source = " & strFilePath & ";Max Database Size = 4090;"
        Catch ex As System.Security.SecurityException
            ' A security failure is wrapped in a message about privileges, keeping the original
            ' text at the end.
            Throw New Exception("Registry setting for database connection failed.  " & _
                "You may not have sufficient privileges on this computer.  Please contact your system administrator.  " & _
                "The exact error message was: " & ex.Message)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Sub SetupDatabase()
    End Sub
    Public Sub StopDatabase()
        Dim intReturn As Integer
        Dim strCommand As String
        Dim endTime As Date

        Try
            strCommand = strAppDir & "\DBSTOP.EXE -q " & Chr(34) & strSqlCeDB(0) & ""
            ' Shell waits up to 3000 milliseconds for the stop program to finish.
            intReturn = Shell(strCommand, AppWinStyle.MinimizedNoFocus, True, 3000)
            ' The five-second wait pumps window messages so the interface keeps responding while
            ' the database shuts down, before the recheck.
            endTime = Now()
            endTime = endTime.AddSeconds(5)
            Do
                Application.DoEvents()
            Loop Until Now >= endTime

            ' Recheck for the database
            If CheckDatabaseRunning() = 1 Then
                Throw New Exception("Failed to stop database: " & strSqlCeDB(0) & ".  This database should be disconnected before running " & strAppTitle & ".")
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns 1 when a window matching the database name or any database instance is found,
    ''' otherwise -1; an error is logged as a warning when the error service exists and is reported
    ''' as not running.
    ''' </summary>
    Public Function CheckDatabaseRunning() As Integer
        Try
            If FindWindow(strSqlCeDB(0)) = 1 Then
                Return 1
            End If

            If CountOfDatabaseInstances() > 0 Then
                Return 1
            End If

            Return -1

        Catch ex As Exception
            If Not classReferenceManager._classErrorService Is Nothing Then
                classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, False)
            End If
            Return -1
        End Try
    End Function
End Class
