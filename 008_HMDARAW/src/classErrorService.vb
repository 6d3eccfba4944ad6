' Writes exception details to ErrorLog.txt in the application directory and optionally shows the
' message in a message box. DisplayAndLogErrorMessage opens the log through InitializeLogFile,
' writes one line and closes it, but only for SYSTEM_CRASH and WARNING; INFORMATION is shown
' without being logged.
Imports System.IO
Public Class classErrorService


    Dim strLogFilename As String = HMDARawData.strAppDir & "\ErrorLog.txt"
    Dim logFile As StreamWriter


    Private Sub InitializeLogFile()
        Try
            If System.IO.File.Exists(strLogFilename) = False Then
                System.IO.File.Create(strLogFilename).Close()
            End If

            Dim logFileInfo As FileInfo = New FileInfo(strLogFilename)
            ' A log over 10000 bytes is deleted, and AppendText then creates a fresh empty file,
            ' so the log restarts instead of growing without limit.
            If logFileInfo.Exists AndAlso logFileInfo.Length > 10000 Then
                logFileInfo.Delete()
            End If

            logFile = logFileInfo.AppendText()
        Catch ex As Exception
            MessageBox.Show(ex.Message, HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    Public Sub CloseLogFile()
        logFile.Close()
    End Sub

    Public Sub DisplayAndLogErrorMessage(ByVal strErrorSeverity As String, ByVal ex As Exception, Optional ByVal blnDisplayErrorMessage As Boolean = True)

        Dim intError As MessageBoxIcon
        Try
            If strErrorSeverity = "SYSTEM_CRASH" Or strErrorSeverity = "WARNING" Then

                InitializeLogFile()
                ' Each entry has the date only, without time, followed by the full exception text
                ' including its stack trace.
                logFile.WriteLine(Now.ToShortDateString & " - " & ex.ToString())
                CloseLogFile()

            End If

            If blnDisplayErrorMessage Then

                ' SYSTEM_CRASH shows the warning icon and WARNING shows the error icon; any other
                ' string leaves the icon at MessageBoxIcon.None.
                Select Case strErrorSeverity
                    Case "SYSTEM_CRASH"
                        intError = MessageBoxIcon.Warning
                    Case "WARNING"
                        intError = MessageBoxIcon.Error
                    Case "INFORMATION"
                        intError = MessageBoxIcon.Information
                End Select

                Beep()


                MessageBox.Show(ex.Message, HMDARawData.strAppTitle, MessageBoxButtons.OK, intError)
            End If
        Catch e As Exception

            ' If opening the log failed, logFile is not usable and the write throws; that error is
            ' caught here and shown on its own.
            MessageBox.Show(e.Message, HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub


End Class
