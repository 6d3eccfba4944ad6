''' <summary>
''' Handles two Windows tasks: playing a wave file, and reading a drive's total and free space in
''' kilobytes. PlayWav calls winmm functions directly, while the disk figures come from
''' System.IO.DriveInfo.
''' </summary>
Public Class classWindowsAPI

#Region "Declares"
    Private Declare Auto Function PlaySound Lib "winmm.dll" ( _
        ByVal name As String, ByVal hmod As Int32, ByVal flags As Int32) As Int32
    Private Declare Function waveOutGetNumDevs Lib "winmm.dll" Alias "waveOutGetNumDevs" () As Int32
    'http://msdn.microsoft.com/archive/default.asp?url=/archive/en-us/win32/Win32_History.asp
    Private Declare Function GetDiskFreeSpaceEx Lib "kernel32" Alias _
        "GetDiskFreeSpaceExA" (ByVal lpDirectoryName As String, _
        ByRef lpFreeBytesAvailableToCaller As Long, _
        ByRef lpTotalNumberOfBytes As Long, _
        ByRef lpTotalNumberOfFreeBytes As Long) As Int32

    Private Const SND_SYNC As Integer = 0
    Private Const SND_ASYNC As Integer = 1
    Private Const SND_FILENAME As Integer = &H20000
    Private Const SND_RESOURCE As Integer = &H40004

#End Region
    ''' <summary>
    ''' Plays asynchronously, and only when waveOutGetNumDevs reports at least one output device;
    ''' every error is ignored, so a sound failure never reaches the caller.
    ''' </summary>
    Public Sub PlayWav(ByVal strFileName As String)
        Dim result As Int32
        Try
            result = waveOutGetNumDevs()
            If result > 0 Then PlaySound(strFileName, 0, SND_ASYNC Or SND_FILENAME)
        Catch eException As System.Exception
        End Try

    End Sub
    ''' <summary>
    ''' GetFullPath turns strDrive into a full path, from which DriveInfo takes the drive. Both
    ''' ByRef results are converted to KB by HMDARawData.BytesToKB. A drive that is not ready raises
    ''' "Invalid or unreadable drive", which is rethrown.
    ''' </summary>
    Public Sub GetDiskSpaceAPI(ByVal strDrive As String, ByRef lngTotalSpace As Long, ByRef lngTotalFreeSpace As Long)
        Dim result As Long
        Dim tempTotalSpace, tempTotalFreeSpace, tempFreeBytes As Long
        Try
            'Get the drive space: the framework's DriveInfo for kernel32 GetDiskFreeSpaceEx, missing under Mono
            Dim drive As New System.IO.DriveInfo(System.IO.Path.GetFullPath(strDrive))
            If drive.IsReady Then
                tempTotalSpace = drive.TotalSize
                tempTotalFreeSpace = drive.TotalFreeSpace
                result = 1
            End If
            '> 0 (1) means success
            If result > 0 Then
                lngTotalSpace = HMDARawData.BytesToKB(tempTotalSpace)
                lngTotalFreeSpace = HMDARawData.BytesToKB(tempTotalFreeSpace)
            Else
                Throw New Exception("Invalid or unreadable drive")
            End If
        Catch eException As Exception
            Throw
        End Try
    End Sub
End Class
