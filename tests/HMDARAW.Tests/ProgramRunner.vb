''' <summary>
''' Runs the program's Sub Main in an AppDomain of its own, configured by HMDARAW.exe.config,
''' with a folder of databases made by make-databases.sh as the current (application) folder.
''' A timer on the program's UI thread calls back each tick, so a test sees the open forms,
''' answers dialogs and finally closes the frame.
''' </summary>
Public Class ProgramRunner
    Inherits MarshalByRefObject

    Public Shared ReadOnly BinDir As String = Path.GetDirectoryName(GetType(ProgramRunner).Assembly.Location)
    Public Shared ReadOnly ConfigFile As String = Path.Combine(BinDir, "HMDARAW.exe.config")
    ''' <summary>The sample rows of the tests: the master's and those of disks 1 and 3.</summary>
    Public Shared ReadOnly SampleData As String() = { _
        Path.Combine(BinDir, "../../data/sample-master.sql"), _
        Path.Combine(BinDir, "../../data/sample-disk1.sql"), _
        Path.Combine(BinDir, "../../data/sample-disk3.sql")}
    Private Shared ReadOnly DataDir As String = Path.GetFullPath(Path.Combine(BinDir, "../../../../008_HMDARAW/data"))

    ''' <summary>Makes the master, disk and snapshot template databases in a new folder.</summary>
    Public Shared Function MakeDatabases(ByVal ParamArray sqlFiles As String()) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hmdaraw-" & Guid.NewGuid.ToString("N"))
        Dim args As String = """" & Path.Combine(DataDir, "make-databases.sh") & """ """ & dir & """"
        For Each f As String In sqlFiles
            args &= " """ & f & """"
        Next
        Dim p As Process = Process.Start(New ProcessStartInfo("bash", args) With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.AreEqual(0, p.ExitCode, "make-databases.sh failed")
        Return dir
    End Function

    ''' <summary>Sets one appSettings value of HMDARAW.exe.config.</summary>
    Public Shared Sub SetConfig(ByVal key As String, ByVal value As String)
        Dim doc As New Xml.XmlDocument
        doc.Load(ConfigFile)
        CType(doc.SelectSingleNode("configuration/appSettings/add[@key='" & key & "']"), Xml.XmlElement).SetAttribute("value", value)
        doc.Save(ConfigFile)
    End Sub

    Public Shared Function GetConfig(ByVal key As String) As String
        Dim doc As New Xml.XmlDocument
        doc.Load(ConfigFile)
        Return CType(doc.SelectSingleNode("configuration/appSettings/add[@key='" & key & "']"), Xml.XmlElement).GetAttribute("value")
    End Function

    ''' <summary>
    ''' Runs Main in a new domain; onTick gets the tick count and returns False when the program
    ''' may go on without further ticks. Returns what onTick logged. The .config holds the
    ''' folders storedDir gives, by default none, as after a new install.
    ''' </summary>
    Public Shared Function Run(ByVal workDir As String, ByVal script As Type, Optional ByVal storedDir As String = "") As String
        Dim storedDrive As String = If(storedDir = "", "", storedDir & "\")
        SetConfig("AppDir", storedDir)
        SetConfig("CDDrive", storedDrive)
        SetConfig("CDDrive_orig", storedDrive)
        Dim setup As New AppDomainSetup
        setup.ApplicationBase = BinDir
        setup.ConfigurationFile = ConfigFile
        Dim domain As AppDomain = AppDomain.CreateDomain("HMDARAW", Nothing, setup)
        Try
            Dim runner As ProgramRunner = CType(domain.CreateInstanceAndUnwrap(GetType(ProgramRunner).Assembly.FullName, GetType(ProgramRunner).FullName), ProgramRunner)
            Return runner.RunMain(workDir, script.AssemblyQualifiedName)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Function

    Private _log As New Text.StringBuilder
    Private _script As IScript
    Private _ticks As Integer

    Public Function RunMain(ByVal workDir As String, ByVal scriptType As String) As String
        Directory.SetCurrentDirectory(workDir)
        _script = CType(Activator.CreateInstance(Type.GetType(scriptType)), IScript)
        Dim timer As New Timer
        timer.Interval = 200
        AddHandler timer.Tick, AddressOf OnTick
        timer.Start()
        HMDARAW.HMDARawData.Main(New String() {})
        timer.Stop()
        Return _log.ToString
    End Function

    Private _busy As Boolean

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        If _busy Then Return
        _busy = True
        Try
            _ticks += 1
            _script.Tick(_ticks, _log)
        Catch ex As Exception
            _log.AppendLine("TICK ERROR " & ex.ToString)
        Finally
            _busy = False
        End Try
    End Sub

    ''' <summary>
    ''' Closes the frame, which ends Main, from the program's message loop, not from within an
    ''' Application.DoEvents of the program (Mono's DoEvents would take the quit message, and Main
    ''' would run on).
    ''' </summary>
    Public Shared Sub CloseFrame(ByVal frame As Form)
        Dim later As New Timer With {.Interval = 50}
        AddHandler later.Tick, Sub()
                                   If InDoEvents() Then Return
                                   later.Dispose()
                                   frame.Close()
                               End Sub
        later.Start()
    End Sub

    ''' <summary>True when the innermost message loop is an Application.DoEvents inside the program's loop.</summary>
    Private Shared Function InDoEvents() As Boolean
        Dim names As String() = (From f In New StackTrace().GetFrames Select f.GetMethod.Name).ToArray
        Dim doEvents As Integer = Array.IndexOf(names, "DoEvents")
        Return doEvents >= 0 AndAlso doEvents < Array.IndexOf(names, "RunLoop")
    End Function

    ''' <summary>The first open form whose type name is given, or Nothing.</summary>
    Public Shared Function FindForm(ByVal typeName As String) As Form
        For Each f As Form In Application.OpenForms
            If f.GetType.Name = typeName AndAlso f.Visible Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Answers an open message box with "Yes" when it offers it, else "OK" (closing it when it
    ''' has neither), or hides an open splash. Returns the message box's text (its caption in
    ''' caption), "" for the splash, Nothing when neither is open.
    ''' </summary>
    Public Shared Function AnswerOpenDialog(ByRef caption As String) As String
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            If Not f.Visible Then Continue For
            If f.GetType.Name.Contains("MessageBox") Then
                ' Mono's message box draws its text; it keeps it in the field msgbox_text.
                Dim text As String = CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                caption = f.Text
                Dim button As Button = If(JobScript.FindButton(f, "Yes"), JobScript.FindButton(f, "OK"))
                If button Is Nothing Then f.Close() Else button.PerformClick()
                Return text
            End If
            If f.Controls.Count = 1 AndAlso f.Controls(0).GetType.Name = "ucSplashScreen" Then
                f.Hide()
                Return ""
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function AllText(ByVal c As Control) As String
        Dim s As String = c.Text
        For Each child As Control In c.Controls
            s &= " " & AllText(child)
        Next
        Return s
    End Function
End Class

''' <summary>What a test does on each tick of the program's UI loop.</summary>
Public Interface IScript
    Sub Tick(ByVal tick As Integer, ByVal log As Text.StringBuilder)
End Interface
