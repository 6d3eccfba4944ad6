' Starts the desktop raw-data viewer and holds its process-wide state: shared datasets, SQL CE
' connection arrays, and settings mirrored from the appSettings section of the executable's
' .config file. Main runs startup in a fixed order: it shows a status form, loads the config
' fields, creates the shared service objects, stops if another copy is running, sizes the
' connection arrays, builds the in-memory code sheet, initializes the database, loads snapshots
' and fills the lookup cache, then runs the frame form. Every config-backed property setter writes
' its value straight back to the .config file, while assigning a backing field changes memory
' only. The remaining helpers decompress bundled databases, check disc and disk state, number grid
' rows and save snapshots back to XML.
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Win32
Imports System.Configuration
Imports System.Xml
Imports System.Drawing.Printing
Imports System.Security.Principal
Imports System.Management


Module HMDARawData

    ''' <summary>
    ''' Code-to-description lookup tables built once by LARCodeSheet. Each table has the columns
    ''' code and description in that order, and BuildDataRow fills them by position, so the column
    ''' order must not change.
    ''' </summary>
    Public dsLARCodeSheet As New DataSet
    ''' <summary>
    ''' Filled from snapshot.xml by ReadSnapShotXML at startup and written back out by
    ''' WriteSnapShotXML.
    ''' </summary>
    Public dsSnapshot1 As New dsSnapshot
    ''' <summary>
    ''' Filled by SetCache(True) with four copied lookup tables. Table 0 is the institution list
    ''' with an added row_number column, and GetRegionCode reads the table named region_code. After
    ''' SetCache(False) this variable is Nothing.
    ''' </summary>
    Public dsCache As New DataSet

    'DATABASE VARIABLES
    Public conSqlCe() As SqlCeConnection
    Public conSnapShot As SqlCeConnection
    Public strSqlCeDB() As String
    Public strSDFFile() As String
    ''' <summary>
    ''' Shared return codes used across the module. CountOfApplicationInstances also returns FAILURE
    ''' (-1) to mean the user cancelled, which Main checks separately from a process count.
    ''' </summary>
    Public Const SUCCESS As Integer = 1
    Public Const FAILURE As Integer = -1

    'XML CONFIG VARIABLES
    Private _strVersion As String
    ''' <summary>
    ''' The backing fields below are loaded by InitializeConfigFileFields. Assigning a field
    ''' directly changes only the in-memory value, whereas assigning its property also rewrites the
    ''' matching key in the .config file.
    ''' </summary>
    Private _strDatabase As String
    Private _intProductYear As Integer
    Private _intCDCount As Integer
    Private _strDisplayWarning As String
    Private _intWarningCount As Integer
    Private _intMaxDisplayCount As Integer
    Private _strCDDrive As String
    Private _strCDDrive_Orig As String
    Private _strDBLocation As String
    Private _strAppDir As String
    Private _strCheckCD As String
    Private _strAppName As String
    Private _strTips As String
    Private _intTip As Integer
    Private _strAppTitle As String
    Private _strDefaultPrinter As String
    Private _DefaultPageSettings As String
    ''' <summary>
    ''' This field and _strDefaultPrinter are kept only in memory. No config key is read into them
    ''' or written from them.
    ''' </summary>
    Private _psDefaultPageSettings As System.Drawing.Printing.PageSettings
    Private _strDisplayStartUpWarning As String

    ''' <summary>
    ''' Plain in-memory property with no config write, so the page settings last only for the
    ''' current run.
    ''' </summary>
    Property DefaultPageSettings() As PageSettings
        Get
            Return _psDefaultPageSettings
        End Get
        Set(ByVal value As PageSettings)
            _psDefaultPageSettings = value
        End Set
    End Property

    ''' <summary>
    ''' In-memory only, like DefaultPageSettings. The printer choice is not persisted between runs.
    ''' </summary>
    Property DefaultPrinterName() As String
        Get
            Return _strDefaultPrinter
        End Get
        Set(ByVal Value As String)
            _strDefaultPrinter = Value
        End Set
    End Property

    ''' <summary>
    ''' Built once in InitializeConfigFileFields as year, space, AppName and " Raw Data". For
    ''' example, Year 2010 and AppName HMDA give "2010 HMDA Raw Data". It is used as the caption of
    ''' message boxes and the frame form.
    ''' </summary>
    ReadOnly Property strAppTitle() As String
        Get
            Return _strAppTitle
        End Get
    End Property

    ''' <summary>
    ''' Reads the AppVersion key through ConfigurationManager on every call instead of caching a
    ''' field. Nothing in this module writes that key.
    ''' </summary>
    ReadOnly Property strVersionNumber() As String
        Get
            Return ConfigurationManager.AppSettings.Get("AppVersion")
        End Get
    End Property

    ''' <summary>
    ''' The setter saves under the key Database, rewriting the whole config file each time.
    ''' </summary>
    Property strDatabase() As String
        Get
            Return _strDatabase
        End Get
        Set(ByVal Value As String)
            _strDatabase = Value
            WriteConfigSetting("Database", _strDatabase)
        End Set
    End Property

    ''' <summary>
    ''' Saved as a decimal string under the key Year. prepareDB builds its folder names from
    ''' characters 3 and 4 of this number.
    ''' </summary>
    Property intProductYear() As Integer
        Get
            Return _intProductYear
        End Get
        Set(ByVal Value As Integer)
            _intProductYear = Value
            WriteConfigSetting("Year", _intProductYear.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Saved under the key CDCount. The connection arrays are resized only by InitializeArrays
    ''' during startup, so changing this value later does not resize them within the same run.
    ''' </summary>
    Property intCDCount() As Integer
        Get
            Return _intCDCount
        End Get
        Set(ByVal Value As Integer)
            _intCDCount = Value
            WriteConfigSetting("CDCount", _intCDCount.ToString)
        End Set
    End Property

    Property strDisplayWarning() As String
        Get
            Return _strDisplayWarning
        End Get
        Set(ByVal Value As String)
            _strDisplayWarning = Value
            WriteConfigSetting("DisplayWarning", _strDisplayWarning)
        End Set
    End Property

    ''' <summary>
    ''' The config key is Warning, not the property name. The setter and InitializeConfigFileFields
    ''' must keep using that same key.
    ''' </summary>
    Property intWarningCount() As Integer
        Get
            Return _intWarningCount
        End Get
        Set(ByVal Value As Integer)
            _intWarningCount = Value
            WriteConfigSetting("Warning", _intWarningCount.ToString)
        End Set
    End Property

    ''' <summary>
    ''' InitializeConfigFileFields caps the loaded value at 50000, but this setter applies no cap
    ''' and saves whatever it is given.
    ''' </summary>
    Property intMaxDisplayCount() As Integer
        Get
            Return _intMaxDisplayCount
        End Get
        Set(ByVal Value As Integer)
            _intMaxDisplayCount = Value
            WriteConfigSetting("MaxDisplayCount", _intMaxDisplayCount.ToString)
        End Set
    End Property

    ''' <summary>
    ''' After saving, the setter asks the configuration system to reload appSettings so later
    ''' AppSettings reads can see the new value. CheckCDRomDrive shows the first two characters of
    ''' this path in its disc prompt.
    ''' </summary>
    Property strCDDrive() As String
        Get
            Return _strCDDrive
        End Get
        Set(ByVal Value As String)
            _strCDDrive = Value
            WriteConfigSetting("CDDrive", _strCDDrive)
            ConfigurationManager.RefreshSection("appSettings")
        End Set
    End Property

    ''' <summary>
    ''' The config key is spelled CDDrive_orig with a lowercase o. Reads through AppSettings or
    ''' ReadConfigSetting must use that exact spelling.
    ''' </summary>
    Property strCDDrive_Orig() As String
        Get
            Return _strCDDrive_Orig
        End Get
        Set(ByVal Value As String)
            _strCDDrive_Orig = Value
            WriteConfigSetting("CDDrive_orig", _strCDDrive_Orig)
            ConfigurationManager.RefreshSection("appSettings")
        End Set
    End Property

    Property strDBLocation() As String
        Get
            Return _strDBLocation
        End Get
        Set(ByVal Value As String)
            _strDBLocation = Value
            WriteConfigSetting("DBLocation", _strDBLocation)
        End Set
    End Property

    ''' <summary>
    ''' The directory where snapshot.xml is read and written and where CountOfDatabaseInstances
    ''' expects rtdsk50.exe. The setter also reloads appSettings after saving.
    ''' </summary>
    Property strAppDir() As String
        Get
            Return _strAppDir
        End Get
        Set(ByVal Value As String)
            _strAppDir = Value
            WriteConfigSetting("AppDir", _strAppDir)
            ConfigurationManager.RefreshSection("appSettings")
        End Set
    End Property

    ''' <summary>
    ''' CheckCDRomDrive compares this value to "YES" with case-sensitive string equality, so "yes"
    ''' turns the disc prompt off.
    ''' </summary>
    Property strCheckCD() As String
        Get
            Return _strCheckCD
        End Get
        Set(ByVal Value As String)
            _strCheckCD = Value
            WriteConfigSetting("CheckCD", _strCheckCD)
        End Set
    End Property

    ''' <summary>
    ''' The exact value "HMDA" selects the HMDA code set in LARCodeSheet and enables decompression
    ''' in prepareDB. Any other value selects the PMIC codes.
    ''' </summary>
    Property strAppName() As String
        Get
            Return _strAppName
        End Get
        Set(ByVal Value As String)
            _strAppName = Value
            WriteConfigSetting("AppName", _strAppName)
        End Set
    End Property

    Property strTips() As String
        Get
            Return _strTips
        End Get
        Set(ByVal Value As String)
            _strTips = Value
            WriteConfigSetting("TIPS", _strTips)
        End Set
    End Property

    Property intTip() As Integer
        Get
            Return _intTip
        End Get
        Set(ByVal value As Integer)
            _intTip = value
            WriteConfigSetting("TIP", _intTip.ToString)
        End Set
    End Property

    ''' <summary>
    ''' CountOfApplicationInstances compares this value to "YES" after ToUpper, so any
    ''' capitalization of yes turns on the prompt.
    ''' </summary>
    Property strDisplayStartUpWarning() As String
        Get
            Return _strDisplayStartUpWarning
        End Get
        Set(ByVal Value As String)
            _strDisplayStartUpWarning = Value
            WriteConfigSetting("DisplayStartUpWarning", _strDisplayStartUpWarning)
        End Set
    End Property

    ''' <summary>
    ''' Entry point. The order of steps matters: config fields must load before the code sheet and
    ''' the arrays, which both depend on AppName and CDCount, and the error service must exist
    ''' before later failures can be logged.
    ''' </summary>
    Sub Main(ByVal cmdArgs() As String)
        Dim intCount As Integer
        Dim intDB As Integer

        ' The status form is shown first so the user sees progress during slow startup steps.
        ' Refresh forces it to paint because no message loop is running yet.
        Try
            classReferenceManager._frmDisplayMessage = New frmDisplayMessage
            classReferenceManager._frmDisplayMessage.Show()
            classReferenceManager._frmDisplayMessage.Refresh()
            'Initialize the class and object references to prevent multiple instances from being called all over the application
            InitializeConfigFileFields()
            ' Runs after InitializeConfigFileFields. An exception from that call, such as the
            ' display-count cap, reaches the Catch while _classErrorService is still Nothing, so
            ' it appears in a plain message box.
            InitializeClassReferences()
            'Does the application allow multiple instances to run? 

            intCount = CountOfApplicationInstances(intDB)
            ' The count includes this process, so 1 means no other copy is running. The thrown
            ' exception is reported by the Catch below, which then exits the application.
            If intCount > 1 Then
                Throw New Exception("There is another instance of the application already running!")
            End If
            ' The user declined to continue at the uncertain-count prompt, so the application ends
            ' without starting the message loop.
            If intCount = FAILURE Then
                classReferenceManager._frmDisplayMessage.Close()
                Application.Exit()
                Return
            End If

            classReferenceManager._frmDisplayMessage.Refresh()

            ' Must come after InitializeConfigFileFields because the array size comes from
            ' _intCDCount.
            InitializeArrays()
            CheckScreenResolution()


            ' Depends on _strAppName and may run only once per process, because adding a second
            ' table with an existing name to the DataSet throws.
            LARCodeSheet()
            ' The database layer receives the status form so it can report progress. Startup stops
            ' here when it returns FAILURE.
            If classDBManager.InitializeSqlCeDB(classReferenceManager._frmDisplayMessage) = FAILURE Then
                MessageBox.Show("Database Intializiation Failed.  Exiting Application", strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                classReferenceManager._frmDisplayMessage.Close()
                Application.Exit()
                Return
            End If

            'Load the dataset from the XML file
            ReadSnapShotXML()
            'if exists, browse through the XML file to populate the list view
            SetCache(True)

            'Create an instance of the frmLarSearch class to prevent multiple instances of the class
            classReferenceManager._frmLarSearch = New frmLarSearch
            ' The frame starts minimized and hidden from the taskbar. Application.Run blocks until
            ' the frame closes, and then Main returns.
            classReferenceManager._frmFrame = New frmFrame
            classReferenceManager._frmFrame.Text = strAppTitle.ToUpper
            classReferenceManager._frmFrame.WindowState = FormWindowState.Minimized
            classReferenceManager._frmFrame.ShowInTaskbar = False

            Application.Run(classReferenceManager._frmFrame)
        Catch ex As Exception
            ' The error service is Nothing when the failure happened before
            ' InitializeClassReferences, so a raw message box is used instead.
            If classReferenceManager._classErrorService Is Nothing Then
                 MessageBox.Show(ex.ToString, "RAW DATA", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                classReferenceManager._classErrorService.DisplayAndLogErrorMessage("SYSTEM_CRASH", ex, True)
            End If
            ' The status form is closed only if it was created and is still visible. It may
            ' already be closed or may never have been created.
            If Not classReferenceManager._frmDisplayMessage Is Nothing AndAlso classReferenceManager._frmDisplayMessage.Visible Then
                classReferenceManager._frmDisplayMessage.Close()
            End If
            Application.Exit()
        End Try
    End Sub
    ''' <summary>
    ''' Applies only when AppName is HMDA. On first run it expands three gzip-compressed database
    ''' files shipped under the startup folder into .sdf files beside them, and deletes each archive
    ''' after a full expansion.
    ''' </summary>
    Public Sub prepareDB()
        If (strAppName = "HMDA") Then
            Dim projectFolder As String
            Dim appFolderPath As String = Application.StartupPath & "\"
            Dim copyString As String
            ' Substring(2, 2) takes the third and fourth characters of the year, so the year must
            ' have at least four digits or this throws ArgumentOutOfRangeException. Each folder is
            ' named HMDARAW, those two digits, and _1, _2 or _3, and its archive is that same name
            ' plus .sdf.gz.
            projectFolder = "HMDARAW" & intProductYear.ToString.Substring(2, 2) & "_1"
            copyString = appFolderPath + projectFolder + "\" + projectFolder + ".sdf.gz"
            Dim projectFolder2 As String
            Dim copyString2 As String
            projectFolder2 = "HMDARAW" & intProductYear.ToString.Substring(2, 2) & "_2"
            copyString2 = appFolderPath + projectFolder2 + "\" + projectFolder2 + ".sdf.gz"
            Dim projectFolder3 As String
            Dim copyString3 As String
            projectFolder3 = "HMDARAW" & intProductYear.ToString.Substring(2, 2) & "_3"
            copyString3 = appFolderPath + projectFolder3 + "\" + projectFolder3 + ".sdf.gz"
            ' Declaring zipDB(3) in VB gives four slots, 0 through 3. Only the first three are
            ' filled and used.
            Dim zipDB(3) As String
            zipDB(0) = copyString
            zipDB(1) = copyString2
            zipDB(2) = copyString3
            Dim isDBExist As Boolean = False
            ' GetFileNameWithoutExtension strips only .gz, so each check looks for the .sdf
            ' target. The flag turns True when any one of the three targets is missing.
            For p As Integer = 0 To 2
                Dim fileTocheck As String
                fileTocheck = System.IO.Path.GetDirectoryName(zipDB(p)) + "\" + System.IO.Path.GetFileNameWithoutExtension(zipDB(p))
                If Not File.Exists(fileTocheck) Then
                    isDBExist = True
                End If
            Next
            classReferenceManager._frmDisplayMessage.Refresh()
            ' When all three .sdf files already exist, nothing is decompressed and the status text
            ' is left unchanged.
            If isDBExist Then
                classReferenceManager._frmDisplayMessage.UpdateDisplayForm("", "Please wait...", "preparing databases for the first time, this may take a few minutes.")
                Dim blnRet As Boolean = False
                Dim strCDBFile As String
                For i As Integer = 0 To 2
                    strCDBFile = zipDB(i)
                    ' An archive that is not present is skipped. A missing .sdf with no archive is
                    ' left for the database initialization step to deal with.
                    If File.Exists(strCDBFile) Then
                        blnRet = False
                        ' File.Create overwrites any partial .sdf left from an earlier attempt.
                        ' The nested Using blocks close all three streams before the delete below.
                        Using originalFileStream As FileStream = File.OpenRead(strCDBFile)
                            Dim currentFileName As String = System.IO.Path.GetDirectoryName(strCDBFile) + "\" + System.IO.Path.GetFileNameWithoutExtension(strCDBFile)
                            Using decompressedFileStream As FileStream = File.Create(currentFileName)
                                Using decompressionStream As GZipStream = New GZipStream(originalFileStream, CompressionMode.Decompress)
                                    classReferenceManager._frmDisplayMessage.Refresh()
                                    decompressionStream.CopyTo(decompressedFileStream)
                                    ' The flag is set only after CopyTo has finished. If
                                    ' decompression throws, the exception leaves prepareDB and the
                                    ' archive is kept.
                                    blnRet = True
                                    Console.WriteLine("Decompressed and deleted: {0}", strCDBFile)
                                End Using
                            End Using
                        End Using
                    End If
                    ' The archive is deleted only after a complete expansion, so a failed run can
                    ' be retried from the same archive.
                    If blnRet = True Then
                        File.Delete(strCDBFile)
                    End If
                Next
                classReferenceManager._frmDisplayMessage.UpdateDisplayForm("", "Loading, please wait...", "")
            End If
        End If
    End Sub
    ''' <summary>
    ''' ReDim clears all three arrays and sets CDCount as the upper bound. For example, CDCount 3
    ''' gives four elements, indexed 0 to 3.
    ''' </summary>
    Private Sub InitializeArrays()
        ReDim conSqlCe(_intCDCount), strSqlCeDB(_intCDCount), strSDFFile(_intCDCount)
    End Sub

    ''' <summary>
    ''' Convert.ToInt32 turns a missing key (Nothing) into 0 and throws FormatException on text that
    ''' is not a number. A missing Year, CDCount or MaxDisplayCount therefore loads as 0 rather than
    ''' failing.
    ''' </summary>
    Private Sub InitializeConfigFileFields()
        _strVersion = "4.0"
        _strDatabase = ConfigurationManager.AppSettings("Database")
        _intProductYear = Convert.ToInt32(ConfigurationManager.AppSettings("Year"))
        _intCDCount = Convert.ToInt32(ConfigurationManager.AppSettings("CDCount"))
        _strDisplayWarning = ConfigurationManager.AppSettings("DisplayWarning")
        _intWarningCount = Convert.ToInt32(ConfigurationManager.AppSettings("Warning"))
        _intMaxDisplayCount = Convert.ToInt32(ConfigurationManager.AppSettings("MaxDisplayCount"))

        'Get the application directory and use that as the default path
        _strAppDir = GetApplicationDirectory()
        ' Both drive paths default to the application directory with a trailing backslash, and
        ' they stay that way unless the config file holds other values.
        _strCDDrive = _strAppDir & "\"
        _strCDDrive_Orig = _strAppDir & "\"
        ' Assigning through the properties rather than the fields writes these directory defaults
        ' into the .config file through WriteConfigSetting when no value is stored there yet.
        If String.IsNullOrEmpty(ConfigurationManager.AppSettings("AppDir")) Then strAppDir = _strAppDir
        If String.IsNullOrEmpty(ConfigurationManager.AppSettings("CDDrive")) Then strCDDrive = _strCDDrive
        If String.IsNullOrEmpty(ConfigurationManager.AppSettings("CDDrive_orig")) Then strCDDrive_Orig = _strCDDrive_Orig
        'if the drive location is stored in the configuration file, then use it  
        'as overriding the default path
        ' These three are read from the file, which the lines above may just have written: Mono's
        ' RefreshSection does not re-read it, and AppSettings would give what it held at the start.
        _strCDDrive = ReadConfigSetting("CDDrive")
        ' ReadConfigSetting throws when the key is absent. The writes above guarantee these three
        ' keys exist, but only when the file has an appSettings node for WriteConfigSetting to add
        ' them to.
        _strCDDrive_Orig = ReadConfigSetting("CDDrive_orig")
        ' Unlike its neighbours, DBLocation gets no default. If the key is missing, it stays
        ' Nothing.
        _strDBLocation = ConfigurationManager.AppSettings("DBLocation")
        _strAppDir = ReadConfigSetting("AppDir")
        'to ensure that if entry were deleted from the configuration file then
        'it will be populated with the application directory path
        If _strAppDir Is Nothing Or _strAppDir = "" Then
            strAppDir = GetApplicationDirectory()
        End If

        _strCheckCD = ConfigurationManager.AppSettings("CheckCD")
        _strAppName = ConfigurationManager.AppSettings("AppName")
        _strTips = ConfigurationManager.AppSettings("TIPS")
        _intTip = Convert.ToInt32(ConfigurationManager.AppSettings("TIP"))
        _strDisplayStartUpWarning = ConfigurationManager.AppSettings("DisplayStartUpWarning")
        ' The title is fixed here from the loaded values. Changing intProductYear or strAppName
        ' later does not rebuild it.
        _strAppTitle = _intProductYear.ToString & " " & _strAppName & " Raw Data"
        ' A configured value of, say, 75000 is reset to 50000 both in memory and in the file, and
        ' then startup is aborted with a message naming 75000. The next run reads 50000 and starts
        ' normally.
        If _intMaxDisplayCount > 50000 Then
            Dim intConfiguredCount As Integer = _intMaxDisplayCount
            _intMaxDisplayCount = 50000
            WriteConfigSetting("MaxDisplayCount", _intMaxDisplayCount.ToString)
            Throw New Exception("The system detected a configuration setting of " & intConfiguredCount & " for the number of loan application records to be displayed and is resetting the number to maximum 50000. Call support at (555) 010-0199 for more information!")
        End If
    End Sub

    ''' <summary>
    ''' The warning appears only when both dimensions are below the limit. For example, 640x480
    ''' warns, but 1024x500 does not because its width is large enough.
    ''' </summary>
    Private Sub CheckScreenResolution()
        Dim x As System.Drawing.Rectangle

        x = Screen.PrimaryScreen.Bounds
        If x.Width < 800 And x.Height < 600 Then
            MessageBox.Show("This application is best viewed with a screen resolution of 800 x 600.", "Screen Display Warning!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Counts running processes that share this process's name and whose main module path exactly
    ''' matches this assembly's location, with forward slashes changed to backslashes. The
    ''' comparison is case-sensitive, and this process is included in the count.
    ''' </summary>
    Private Function CountOfApplicationInstances(ByRef intHandle As Integer) As Integer


        Dim intCount As Integer
        Try
            Dim p As Process = Process.GetCurrentProcess
            Dim ProcessList() As Process = Process.GetProcessesByName(p.ProcessName)
            For Each i As Process In ProcessList
                Dim strproc As String
                Dim strapp As String
                strapp = Reflection.Assembly.GetExecutingAssembly.Location
                strproc = strapp.Replace("/", "\")

                ' Reading MainModule of another process can throw, for example for a process of
                ' another user. Any such exception abandons the whole count and moves to the
                ' Catch.
                If strproc = i.MainModule.FileName Then
                    intCount = intCount + 1
                End If
            Next
            Return intCount
        Catch ex As Exception
            If Not (classReferenceManager._classErrorService Is Nothing) Then
                classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, False)
            End If
            ' With the startup warning on, the user decides: OK returns 1 so Main carries on as if
            ' alone, and anything else returns FAILURE. With the warning off, the code assumes a
            ' single instance.
            If strDisplayStartUpWarning.ToUpper = "YES" Then
                Dim frmMessageWin As New frmMessage
                frmMessageWin.UpdateMessage(intProductYear.ToString & " " & strAppName.ToUpper & " RAW DATA", intProductYear.ToString & " Raw Data was unable to determine whether or not another instance of " & intProductYear & " Raw Data is running.  Please verify that there is not already another instance of " & intProductYear & " Raw Data open before continuing. Do you want to continue?")
                If frmMessageWin.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Return 1
                Else
                    Return FAILURE
                End If
            Else
                Return 1
            End If
        End Try
    End Function

    ''' <summary>
    ''' Counts rtdsk50 processes whose executable path is AppDir\rtdsk50.exe. Copies of rtdsk50
    ''' started from any other folder are not counted, and any error returns 0, so callers see the
    ''' same result as when nothing is running.
    ''' </summary>
    Public Function CountOfDatabaseInstances() As Integer
        Dim intCount As Integer
        Try
            'Check to see if an instance of RTDSK50 is running
            Dim ProcessList() As Process = Process.GetProcessesByName("rtdsk50")
            For Each i As Process In ProcessList
                Dim strproc As String
                Dim strapp As String
                ' The expected path comes from strAppDir. For example, AppDir C:\App gives
                ' C:\App\rtdsk50.exe, with forward slashes normalized to backslashes.
                strapp = strAppDir & "\rtdsk50.exe"
                strproc = strapp.Replace("/", "\")

                If strproc = i.MainModule.FileName Then
                    intCount = intCount + 1
                End If
            Next
            Return intCount
        Catch ex As Exception
            If Not (classReferenceManager._classErrorService Is Nothing) Then
                classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, False)
            End If
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Each call replaces the shared instances with new ones. Main calls it once, before any code
    ''' that needs the error service.
    ''' </summary>
    Private Sub InitializeClassReferences()
        'Create references to classXXX objects on a global level
        'so the application runs off of just one instance of the class

        classReferenceManager._classErrorService = New classErrorService
        classReferenceManager._classDisplayLAR = New classDisplayLAR
        classReferenceManager._classSnapshot = New classSnapShot
        classReferenceManager._classExport = New classExport
        classReferenceManager._classWindowsAPI = New classWindowsAPI
    End Sub

    ''' <summary>
    ''' Builds a borderless, topmost form hosting the splash control, then resizes both to 600x400
    ''' after showing it. The caller is blocked in a DoEvents loop until something hides or closes
    ''' the form, while window messages keep being processed.
    ''' </summary>
    Public Sub ShowSplash()
        Dim ucSplash As New ucSplashScreen
        Dim Splash As New Form
        Splash.Width = ucSplash.Width
        Splash.Height = ucSplash.Height
        Splash.WindowState = FormWindowState.Normal
        Splash.StartPosition = FormStartPosition.CenterScreen
        Splash.Anchor = AnchorStyles.None
        Splash.ControlBox = False
        Splash.FormBorderStyle = FormBorderStyle.None
        Splash.TopMost = True
        Splash.Controls.Add(ucSplash)
        Splash.Controls(0).Dock = DockStyle.Fill
        Splash.ShowInTaskbar = False
        Splash.Show()
        Splash.Width = 600
        Splash.Height = 400
        ucSplash.Width = 600
        ucSplash.Height = 400
        While Splash.Visible
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>The value of an appSettings key as the .config file on disk holds it now.</summary>
    Private Function ReadConfigSetting(ByVal strName As String) As String
        ' Loads the config file from disk on every call, so the result reflects writes made
        ' earlier in the same run.
        Dim objConfigDoc As New XmlDocument
        objConfigDoc.Load(System.Reflection.Assembly.GetExecutingAssembly.Location & ".config")
        ' The key is placed unescaped inside the XPath, so keys must not contain an apostrophe. A
        ' missing key throws NullReferenceException, and a missing value attribute returns an
        ' empty string.
        Return CType(objConfigDoc.SelectSingleNode("configuration/appSettings/add[@key='" & strName & "']"), XmlElement).GetAttribute("value")
    End Function

    ''' <summary>
    ''' Each call loads, edits and saves the whole config file, so every property assignment above
    ''' costs one full file rewrite. No caller in this module reads the returned value.
    ''' </summary>
    Private Function WriteConfigSetting(ByVal strName As String, _
    ByVal strValue As String) As Boolean
        Dim objConfigDoc As XmlDocument
        Dim strConfigFile As String
        Dim objNodeRoot As XmlElement
        Dim objNodeAdd As XmlElement

        ' Determine configuration file name from the executing assembly 
        strConfigFile = System.Reflection.Assembly.GetExecutingAssembly.Location & ".config"
        ' Load application configuration file 
        objConfigDoc = New XmlDocument
        objConfigDoc.Load(strConfigFile)

        ' Get/Create app settings
        objNodeRoot = objConfigDoc.SelectSingleNode("configuration/appSettings")
        ' This is critical
        If objNodeRoot Is Nothing Then
            ' Without an appSettings node nothing is written, and the new value lives only in the
            ' backing field for this run.
            Return False
        End If

        ' Look for existing setting
        objNodeAdd = objConfigDoc.SelectSingleNode("configuration/appSettings/add[@key='" & strName & "']")
        ' A missing key is appended as a new add element with an empty value attribute. The shared
        ' assignment below then sets the value for both new and existing entries.
        If objNodeAdd Is Nothing Then
            ' Insert a new setting 
            objNodeAdd = objConfigDoc.CreateElement("add")
            Dim objAttribKey As XmlAttribute = objConfigDoc.CreateAttribute("key")
            objAttribKey.Value = strName
            objNodeAdd.Attributes.SetNamedItem(objAttribKey)
            Dim objAttribValue As XmlAttribute = objConfigDoc.CreateAttribute("value")
            objNodeAdd.Attributes.SetNamedItem(objAttribValue)
            objNodeRoot.AppendChild(objNodeAdd)
        End If

        ' Update existing setting
        objNodeAdd.Attributes("value").Value = strValue

        ' Save application configuration file
        objConfigDoc.Save(strConfigFile)
    End Function

    ''' <summary>
    ''' Uses the process's current working directory, not the location of the executable, and drops
    ''' a trailing \bin. For example, C:\App\bin becomes C:\App.
    ''' </summary>
    Private Function GetApplicationDirectory() As String
        Try
            Dim strLocation As String = ""
            strLocation = Directory.GetCurrentDirectory

            ' A directory string shorter than four characters, such as C:\, makes Substring throw.
            ' The Catch then replaces that error with the configuration message.
            If strLocation.Substring(strLocation.Length - 4).Equals("\bin") Then
                strLocation = strLocation.Substring(0, strLocation.Length - 4)
            End If
            Return strLocation
        Catch ex As Exception
            Throw New Exception("The application directory is missing from the configuration file and the program is unable to retrieve the information.")
        End Try
    End Function

    ''' <summary>
    ''' Despite the parameter name, this matches main window titles, compared case-insensitively
    ''' across every process. It returns SUCCESS on the first match. Processes without a window have
    ''' an empty title, so an empty argument matches one of those.
    ''' </summary>
    Function FindWindow(ByVal strProcessName As String) As Integer
        Dim Processes() As Process
        Dim Process As Process
        Try
            ' Get all processes with any name
            Processes = System.Diagnostics.Process.GetProcesses

            ' Run through each process
            For Each Process In Processes
                If Process.MainWindowTitle.ToUpper = strProcessName.ToUpper Then Return SUCCESS
            Next Process

            Return FAILURE

        Catch ex As Exception
            If Not (classReferenceManager._classErrorService Is Nothing) Then
                classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, False)
            End If
            Return FAILURE
        End Try

    End Function

    ''' <summary>
    ''' With CheckCD exactly "YES", the user is prompted again and again until the file appears or
    ''' Cancel is pressed. With any other value, a single existence check is made and reported.
    ''' </summary>
    Function CheckCDRomDrive(ByVal _strCDBFile As String) As Integer
        Try
            If strCheckCD = "YES" Then
                Dim strDrive As String
                Dim intReply As DialogResult

                strDrive = Left(Right(_strCDBFile, 5), 1)
                Do While Not File.Exists(_strCDBFile)
                    Beep()
                    ' Left(strCDDrive, 2) shows only the drive part of the stored path. For
                    ' example, D:\ is shown as D:.
                    intReply = MessageBox.Show("Please insert " & strAppTitle & " disc into drive " & Left(strCDDrive, 2), strAppTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Application.DoEvents()
                    If intReply = Windows.Forms.DialogResult.Cancel Then
                        Return FAILURE
                    End If
                Loop
            Else
                If Not File.Exists(_strCDBFile) Then
                    MessageBox.Show("Database file '" & _strCDBFile & "' is missing. Please rerun the application setup or restore the missing file.", strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return FAILURE
                End If
            End If
            Return SUCCESS
        Catch ex As Exception
            ' Assumes InitializeClassReferences has already run. If the error service is still
            ' Nothing, this line throws out of the Catch.
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
            Return FAILURE
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Queries WMI Win32_LogicalDisk for the drive named by the first character of strDrive. For
    ''' example, D:\data becomes D:. Sizes come back in thousands of bytes through BytesToKB.
    ''' </summary>
    Public Sub GetDiskSpace(ByVal strDrive As String, ByRef lngTotalSpace As Long, ByRef lngTotalFreeSpace As Long)
        Try
            Dim strDrive_Letter As String = strDrive.Substring(0, 1) & ":"
            Dim disk As Management.ManagementObject = New Management.ManagementObject("win32_logicaldisk.deviceid=""" & strDrive_Letter & """")
            disk.Get()
            ' Size and FreeSpace can be Nothing, for example on a drive with no media, and
            ' ToString then throws. Any WMI failure moves to the Windows API fallback, and only a
            ' failure there reaches the caller.
            lngTotalSpace = BytesToKB(CLng(disk("Size").ToString))
            lngTotalFreeSpace = BytesToKB(CLng(disk("FreeSpace").ToString))
        Catch ex As Exception
            Try
                classReferenceManager._classWindowsAPI.GetDiskSpaceAPI(strDrive, lngTotalSpace, lngTotalFreeSpace)
            Catch Ex1 As Exception
                Throw
            End Try
        End Try
       

    End Sub
    ''' <summary>
    ''' Divides by 1000, not 1024. Math.Round rounds halves to the even number, so 1500 bytes gives
    ''' 2 and 2500 bytes also gives 2.
    ''' </summary>
    Public Function BytesToKB(ByVal Bytes As Long) As Long
        Dim dbl As Double
        dbl = Bytes / 1000
        Return CLng(Math.Round(dbl))
    End Function
    ''' <summary>
    ''' Returns a string of the given number of spaces. Zero or a negative count skips the loop and
    ''' returns an empty string.
    ''' </summary>
    Public Function FillStringWithSpaces(ByVal intNumberSpaces As Integer) As String
        Dim y As Integer
        Dim strZeroPad As String = ""
        For y = 1 To intNumberSpaces
            strZeroPad = strZeroPad & " "
        Next
        Return strZeroPad
    End Function
    ''' <summary>
    ''' Adds an Int32 row_number column to the view's underlying table and numbers rows 1, 2, 3 in
    ''' the view's sort and filter order. Rows hidden by the view keep DBNull, and a second call on
    ''' the same table throws because the column already exists.
    ''' </summary>
    Public Sub AddRowNumber(ByVal dv As DataView)

        'Declaration of the variables that are going to be used to manipulate the data
        Dim dr As DataRowView

        'Create the field that has to contain the row number
        dv.Table.Columns.Add("row_number", Type.GetType("System.Int32"))
        Dim intCount As Integer 'Additional counter variable

        'because a datagrid has no internal counters
        For Each dr In dv
            intCount = intCount + 1
            dr("row_number") = intCount
        Next
    End Sub
    ''' <summary>
    ''' Both forms must already exist. Main creates them just before Application.Run, so calling
    ''' this earlier throws NullReferenceException.
    ''' </summary>
    Public Sub SetCursorForMainLARScreenControls(ByVal CursorType As Cursor)
        classReferenceManager._frmFrame.Cursor = CursorType
        classReferenceManager._frmLarSearch.Cursor = CursorType
    End Sub
    ''' <summary>
    ''' Looks up a state's region in the cached region_code table, so SetCache(True) must have run
    ''' first.
    ''' </summary>
    Function GetRegionCode(ByVal intState As Integer) As Integer
        Dim dv As DataView
        Dim rowindex As Integer
        Dim strSearchText As String
        strSearchText = ""
        ' Sorting the view on state_code is what allows Find to search on that key. Find returns
        ' -1 when the state is absent, and the method then returns 0.
        dv = New DataView(dsCache.Tables("region_code"), strSearchText, _
                               "state_code", DataViewRowState.CurrentRows)
        rowindex = dv.Find(intState)
        If rowindex >= 0 Then
            Return Convert.ToInt32(dv(rowindex)("region_code"))
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Creates 18 base tables and gives each the code and description columns, then fills them for
    ''' the configured product. The race 2 to 5 tables are added later as copies, so they receive
    ''' their columns through Copy, not through the loop below.
    ''' </summary>
    Private Sub LARCodeSheet()
        dsLARCodeSheet.Tables.Add("Loan_Type")
        dsLARCodeSheet.Tables.Add("Property_Type")
        dsLARCodeSheet.Tables.Add("Purpose")
        dsLARCodeSheet.Tables.Add("Owner_Occupancy")
        dsLARCodeSheet.Tables.Add("Preapproval")
        dsLARCodeSheet.Tables.Add("Action_Type")
        dsLARCodeSheet.Tables.Add("App_Ethnicity")
        dsLARCodeSheet.Tables.Add("Coapp_Ethnicity")
        dsLARCodeSheet.Tables.Add("App_Race1")
        dsLARCodeSheet.Tables.Add("Coapp_Race1")
        dsLARCodeSheet.Tables.Add("App_Sex")
        dsLARCodeSheet.Tables.Add("Coapp_Sex")
        dsLARCodeSheet.Tables.Add("Purchaser_Type")
        dsLARCodeSheet.Tables.Add("Denial_Reason")
        dsLARCodeSheet.Tables.Add("HOEPA_Status")
        dsLARCodeSheet.Tables.Add("Lien_Status")
        dsLARCodeSheet.Tables.Add("Edit_Status")
        dsLARCodeSheet.Tables.Add("App_Date_Pre_2004")

        For Each dt As DataTable In dsLARCodeSheet.Tables
            dt.Columns.Add("code", Type.GetType("System.String"))
            dt.Columns.Add("description", Type.GetType("System.String"))
        Next

        ' The comparison is exact and case-sensitive: only HMDA selects the HMDA codes, and any
        ' other AppName, including an empty one, gets the PMIC set.
        If _strAppName = "HMDA" Then
            PopulateHMDACodes()
        Else
            PopulatePMICCodes()
        End If

    End Sub
    ''' <summary>
    ''' Rows are added in display order, and each description begins with its own code, so a list
    ''' shows, for example, "2 - FHA Insured" for code 2.
    ''' </summary>
    Private Sub PopulateHMDACodes()
        dsLARCodeSheet.Tables("Loan_Type").Rows.Add(BuildDataRow("Loan_Type", "1", "1 - Conventional Loans"))
        dsLARCodeSheet.Tables("Loan_Type").Rows.Add(BuildDataRow("Loan_Type", "2", "2 - FHA Insured"))
        dsLARCodeSheet.Tables("Loan_Type").Rows.Add(BuildDataRow("Loan_Type", "3", "3 - VA-guaranteed"))
        dsLARCodeSheet.Tables("Loan_Type").Rows.Add(BuildDataRow("Loan_Type", "4", "4 - FSA/RHS-guaranteed"))

        dsLARCodeSheet.Tables("Property_Type").Rows.Add(BuildDataRow("Property_Type", "1", "1 - One-to-four Family"))
        dsLARCodeSheet.Tables("Property_Type").Rows.Add(BuildDataRow("Property_Type", "2", "2 - Manufactured Housing"))
        dsLARCodeSheet.Tables("Property_Type").Rows.Add(BuildDataRow("Property_Type", "3", "3 - Multifamily Dwelling"))

        dsLARCodeSheet.Tables("Purpose").Rows.Add(BuildDataRow("Purpose", "1", "1 - Home Purchase"))
        dsLARCodeSheet.Tables("Purpose").Rows.Add(BuildDataRow("Purpose", "2", "2 - Home Improvement"))
        dsLARCodeSheet.Tables("Purpose").Rows.Add(BuildDataRow("Purpose", "3", "3 - Refinancing"))

        dsLARCodeSheet.Tables("Owner_Occupancy").Rows.Add(BuildDataRow("Owner_Occupancy", "1", "1 - Owner-occupied"))
        dsLARCodeSheet.Tables("Owner_Occupancy").Rows.Add(BuildDataRow("Owner_Occupancy", "2", "2 - Not Owner-occupied"))
        dsLARCodeSheet.Tables("Owner_Occupancy").Rows.Add(BuildDataRow("Owner_Occupancy", "3", "3 - Not Applicable"))

        dsLARCodeSheet.Tables("Preapproval").Rows.Add(BuildDataRow("Preapproval", "1", "1 - Preapproval requested"))
        dsLARCodeSheet.Tables("Preapproval").Rows.Add(BuildDataRow("Preapproval", "2", "2 - Preapproval not requested"))
        dsLARCodeSheet.Tables("Preapproval").Rows.Add(BuildDataRow("Preapproval", "3", "3 - Not applicable"))

        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "1", "1 - Loan Originated"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "2", "2 - Application Approved but not accepted"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "3", "3 - Application Denied by financial institution"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "4", "4 - Application Withdrawn by applicant"))

        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "5", "5 - File Closed for incompleteness"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "6", "6 - Loan Purchased by the institution"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "7", "7 - Preapproval Denied by financial institution"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "8", "8 - Preapproval approved but not accepted"))

        dsLARCodeSheet.Tables("App_Ethnicity").Rows.Add(BuildDataRow("App_Ethnicity", "1", "1 - Hispanic or Latino"))
        dsLARCodeSheet.Tables("App_Ethnicity").Rows.Add(BuildDataRow("App_Ethnicity", "2", "2 - Not Hispanic or Latino"))
        dsLARCodeSheet.Tables("App_Ethnicity").Rows.Add(BuildDataRow("App_Ethnicity", "3", "3 - Not provided"))
        dsLARCodeSheet.Tables("App_Ethnicity").Rows.Add(BuildDataRow("App_Ethnicity", "4", "4 - Not applicable"))

        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "1", "1 - Hispanic or Latino"))
        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "2", "2 - Not Hispanic or Latino"))
        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "3", "3 - Not provided"))
        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "4", "4 - Not applicable"))
        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "5", "5 - No co-applicant"))

        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "1", "1 - American Indian or Alaska Native"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "2", "2 - Asian"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "3", "3 - Black or African American"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "4", "4 - Native Hawaiian or Other Pacific Islander"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "5", "5 - White"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "6", "6 - Not provided"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "7", "7 - Not Applicable"))

        ' Copy duplicates both schema and rows, so it must come after the App_Race1 rows are
        ' added. Copying earlier would give empty tables, and later edits to App_Race1 do not
        ' reach the copies.
        Dim dt As DataTable
        dt = dsLARCodeSheet.Tables("App_Race1").Copy
        dt.TableName = "App_Race2"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("App_Race1").Copy
        dt.TableName = "App_Race3"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("App_Race1").Copy
        dt.TableName = "App_Race4"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("App_Race1").Copy
        dt.TableName = "App_Race5"
        dsLARCodeSheet.Tables.Add(dt)

        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "1", "1 - American Indian or Alaska Native"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "2", "2 - Asian"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "3", "3 - Black or African American"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "4", "4 - Native Hawaiian or Other Pacific Islander"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "5", "5 - White"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "6", "6 - Not provided"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "7", "7 - Not Applicable"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "8", "8 - No co-applicant"))
        

        ' The co-applicant copies include code 8, which the applicant race tables lack.
        dt = dsLARCodeSheet.Tables("Coapp_Race1").Copy
        dt.TableName = "Coapp_Race2"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("Coapp_Race1").Copy
        dt.TableName = "Coapp_Race3"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("Coapp_Race1").Copy
        dt.TableName = "Coapp_Race4"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("Coapp_Race1").Copy
        dt.TableName = "Coapp_Race5"
        dsLARCodeSheet.Tables.Add(dt)

        dsLARCodeSheet.Tables("App_Sex").Rows.Add(BuildDataRow("App_Sex", "1", "1 - Male"))
        dsLARCodeSheet.Tables("App_Sex").Rows.Add(BuildDataRow("App_Sex", "2", "2 - Female"))
        dsLARCodeSheet.Tables("App_Sex").Rows.Add(BuildDataRow("App_Sex", "3", "3 - Not provided"))
        dsLARCodeSheet.Tables("App_Sex").Rows.Add(BuildDataRow("App_Sex", "4", "4 - Not applicable"))

        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "1", "1 - Male"))
        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "2", "2 - Female"))
        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "3", "3 - Not provided"))
        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "4", "4 - Not applicable"))
        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "5", "5 - No co-applicant"))

        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "0", "0 - Loan was not originated or was not sold in the calendar year covered"))
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "1", "1 - FNMA"))
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "2", "2 - GNMA"))
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "3", "3 - FHLMC"))
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "4", "4 - FAMC"))
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "5", "5 - Private securitization"))
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "6", "6 - Commercial bank, savings bank, or savings association"))
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "7", "7 - Life Ins Co, Credit Union, Mort. Bank or Finance. Co."))
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "8", "8 - Affiliate Institution"))
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "9", "9 - Other type of purchaser"))

        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "1", "1 - Debt-to-income ratio"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "2", "2 - Employment history"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "3", "3 - Credit history"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "4", "4 - Collateral"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "5", "5 - Insufficient cash"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "6", "6 - Unverifiable information"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "7", "7 - Credit application incomplete"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "8", "8 - Mortgage insurance denied"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "9", "9 - Other"))

        dsLARCodeSheet.Tables("HOEPA_Status").Rows.Add(BuildDataRow("HOEPA_Status", "1", "1 - HOEPA loan"))
        dsLARCodeSheet.Tables("HOEPA_Status").Rows.Add(BuildDataRow("HOEPA_Status", "2", "2 - Not a HOEPA loan"))

        dsLARCodeSheet.Tables("Lien_Status").Rows.Add(BuildDataRow("Lien_Status", "1", "1 - First Lien"))
        dsLARCodeSheet.Tables("Lien_Status").Rows.Add(BuildDataRow("Lien_Status", "2", "2 - Subordinate Lien"))
        dsLARCodeSheet.Tables("Lien_Status").Rows.Add(BuildDataRow("Lien_Status", "3", "3 - No Lien"))
        dsLARCodeSheet.Tables("Lien_Status").Rows.Add(BuildDataRow("Lien_Status", "4", "4 - Not applicable"))

        dsLARCodeSheet.Tables("Edit_Status").Rows.Add(BuildDataRow("Edit_Status", "5", "5 - Validity edit failure only"))
        dsLARCodeSheet.Tables("Edit_Status").Rows.Add(BuildDataRow("Edit_Status", "6", "6 - Quality edit failure only"))
        dsLARCodeSheet.Tables("Edit_Status").Rows.Add(BuildDataRow("Edit_Status", "7", "7 - Validity and quality edit failures"))
        ' The no-failure entry uses a single space as its code, not an empty string, so matching
        ' needs a value of exactly one space.
        dsLARCodeSheet.Tables("Edit_Status").Rows.Add(BuildDataRow("Edit_Status", " ", "  - No edit failures"))

        dsLARCodeSheet.Tables("App_Date_Pre_2004").Rows.Add(BuildDataRow("App_Date_Pre_2004", "0", "0 - Application Date >= 01-01-2004"))
        dsLARCodeSheet.Tables("App_Date_Pre_2004").Rows.Add(BuildDataRow("App_Date_Pre_2004", "1", "1 - Application Date < 01-01-2004"))
        dsLARCodeSheet.Tables("App_Date_Pre_2004").Rows.Add(BuildDataRow("App_Date_Pre_2004", "2", "2 - NA (Not Available)"))

    End Sub
    ''' <summary>
    ''' A smaller code set for the non-HMDA product. Preapproval and HOEPA_Status get no rows in
    ''' this branch and stay empty, while their tables still exist.
    ''' </summary>
    Private Sub PopulatePMICCodes()
        dsLARCodeSheet.Tables("Loan_Type").Rows.Add(BuildDataRow("Loan_Type", "1", "1 - Insured Conventional (any loans other than FHA, VA, FSA/RHS loans)"))

        dsLARCodeSheet.Tables("Property_Type").Rows.Add(BuildDataRow("Property_Type", "1", "1 - One-to-four Family (other than manufactured housing)"))
        dsLARCodeSheet.Tables("Property_Type").Rows.Add(BuildDataRow("Property_Type", "2", "2 - Manufactured Housing"))

        dsLARCodeSheet.Tables("Purpose").Rows.Add(BuildDataRow("Purpose", "1", "1 - Home Purchase (one-to-four family)"))
        ' Purpose has codes 1 and 3 only. There is no code 2 in this set.
        dsLARCodeSheet.Tables("Purpose").Rows.Add(BuildDataRow("Purpose", "3", "3 - Refinancing (home purchase, one-to-four family)"))

        dsLARCodeSheet.Tables("Owner_Occupancy").Rows.Add(BuildDataRow("Owner_Occupancy", "1", "1 - Owner-occupied"))
        dsLARCodeSheet.Tables("Owner_Occupancy").Rows.Add(BuildDataRow("Owner_Occupancy", "2", "2 - Not Owner-occupied"))

        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "1", "1 - Loan insured"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "2", "2 - Application approved but not accepted"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "3", "3 - Application denied by mortgage insurer"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "4", "4 - Application withdrawn by applicant"))
        dsLARCodeSheet.Tables("Action_Type").Rows.Add(BuildDataRow("Action_Type", "5", "5 - File closed for incompleteness"))

        dsLARCodeSheet.Tables("App_Ethnicity").Rows.Add(BuildDataRow("App_Ethnicity", "1", "1 - Hispanic or Latino"))
        dsLARCodeSheet.Tables("App_Ethnicity").Rows.Add(BuildDataRow("App_Ethnicity", "2", "2 - Not Hispanic or Latino"))
        dsLARCodeSheet.Tables("App_Ethnicity").Rows.Add(BuildDataRow("App_Ethnicity", "3", "3 - Not provided"))
        dsLARCodeSheet.Tables("App_Ethnicity").Rows.Add(BuildDataRow("App_Ethnicity", "4", "4 - Not applicable"))

        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "1", "1 - Hispanic or Latino"))
        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "2", "2 - Not Hispanic or Latino"))
        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "3", "3 - Not provided"))
        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "4", "4 - Not applicable"))
        dsLARCodeSheet.Tables("Coapp_Ethnicity").Rows.Add(BuildDataRow("Coapp_Ethnicity", "5", "5 - No co-applicant"))

        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "1", "1 - American Indian or Alaska Native"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "2", "2 - Asian"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "3", "3 - Black or African American"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "4", "4 - Native Hawaiian or Other Pacific Islander"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "5", "5 - White"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "6", "6 - Not provided"))
        dsLARCodeSheet.Tables("App_Race1").Rows.Add(BuildDataRow("App_Race1", "7", "7 - Not Applicable"))

        Dim dt As DataTable
        dt = dsLARCodeSheet.Tables("App_Race1").Copy
        dt.TableName = "App_Race2"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("App_Race1").Copy
        dt.TableName = "App_Race3"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("App_Race1").Copy
        dt.TableName = "App_Race4"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("App_Race1").Copy
        dt.TableName = "App_Race5"
        dsLARCodeSheet.Tables.Add(dt)

        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "1", "1 - American Indian or Alaska Native"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "2", "2 - Asian"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "3", "3 - Black or African American"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "4", "4 - Native Hawaiian or Other Pacific Islander"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "5", "5 - White"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "6", "6 - Not provided"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "7", "7 - Not Applicable"))
        dsLARCodeSheet.Tables("Coapp_Race1").Rows.Add(BuildDataRow("Coapp_Race1", "8", "8 - No co-applicant"))

        dt = dsLARCodeSheet.Tables("Coapp_Race1").Copy
        dt.TableName = "Coapp_Race2"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("Coapp_Race1").Copy
        dt.TableName = "Coapp_Race3"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("Coapp_Race1").Copy
        dt.TableName = "Coapp_Race4"
        dsLARCodeSheet.Tables.Add(dt)
        dt = dsLARCodeSheet.Tables("Coapp_Race1").Copy
        dt.TableName = "Coapp_Race5"
        dsLARCodeSheet.Tables.Add(dt)

        dsLARCodeSheet.Tables("App_Sex").Rows.Add(BuildDataRow("App_Sex", "1", "1 - Male"))
        dsLARCodeSheet.Tables("App_Sex").Rows.Add(BuildDataRow("App_Sex", "2", "2 - Female"))
        dsLARCodeSheet.Tables("App_Sex").Rows.Add(BuildDataRow("App_Sex", "3", "3 - Not provided"))
        dsLARCodeSheet.Tables("App_Sex").Rows.Add(BuildDataRow("App_Sex", "4", "4 - Not applicable"))

        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "1", "1 - Male"))
        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "2", "2 - Female"))
        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "3", "3 - Not provided"))
        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "4", "4 - Not applicable"))
        dsLARCodeSheet.Tables("Coapp_Sex").Rows.Add(BuildDataRow("Coapp_Sex", "5", "5 - No co-applicant"))

        ' Purchaser_Type holds only code 0 in this set.
        dsLARCodeSheet.Tables("Purchaser_Type").Rows.Add(BuildDataRow("Purchaser_Type", "0", "0 - NA"))

        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "1", "1 - Debt-to-income ratio"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "2", "2 - Employment history"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "3", "3 - Credit history"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "4", "4 - Collateral"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "5", "5 - Insufficient cash"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "6", "6 - Unverifiable information"))
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "7", "7 - Credit application incomplete"))
        ' Code 8 is absent from the denial reasons here, unlike the HMDA list.
        dsLARCodeSheet.Tables("Denial_Reason").Rows.Add(BuildDataRow("Denial_Reason", "9", "9 - Other"))

        dsLARCodeSheet.Tables("Lien_Status").Rows.Add(BuildDataRow("Lien_Status", "1", "1 - First Lien"))
        dsLARCodeSheet.Tables("Lien_Status").Rows.Add(BuildDataRow("Lien_Status", "2", "2 - Subordinate Lien"))

        dsLARCodeSheet.Tables("Edit_Status").Rows.Add(BuildDataRow("Edit_Status", "5", "5 - Validity edit failure only"))
        dsLARCodeSheet.Tables("Edit_Status").Rows.Add(BuildDataRow("Edit_Status", "6", "6 - Quality edit failure only"))
        dsLARCodeSheet.Tables("Edit_Status").Rows.Add(BuildDataRow("Edit_Status", "7", "7 - Validity and quality edit failures"))
        dsLARCodeSheet.Tables("Edit_Status").Rows.Add(BuildDataRow("Edit_Status", " ", "  - No edit failures"))

        dsLARCodeSheet.Tables("App_Date_Pre_2004").Rows.Add(BuildDataRow("App_Date_Pre_2004", "0", "0 - Application Date >= 01-01-2004"))
        dsLARCodeSheet.Tables("App_Date_Pre_2004").Rows.Add(BuildDataRow("App_Date_Pre_2004", "1", "1 - Application Date < 01-01-2004"))
        dsLARCodeSheet.Tables("App_Date_Pre_2004").Rows.Add(BuildDataRow("App_Date_Pre_2004", "2", "2 - NA (Not Available)"))

    End Sub
    ''' <summary>
    ''' NewRow creates a detached row with the named table's schema, and the caller must add it to
    ''' Rows. Values are set by column position: 0 is the code and 1 is the description.
    ''' </summary>
    Private Function BuildDataRow(ByVal strTableName As String, ByVal strCode As String, ByVal strDescription As String) As DataRow
        Dim dr As DataRow
        dr = dsLARCodeSheet.Tables(strTableName).NewRow
        dr(0) = strCode
        dr(1) = strDescription
        Return dr
    End Function
    ''' <summary>
    ''' When snapshot.xml is absent, dsSnapshot1 stays empty. ReadXml adds the file's rows to
    ''' whatever the dataset already holds.
    ''' </summary>
    Private Sub ReadSnapShotXML()
        Dim strPath As String = _strAppDir & "\snapshot.xml"
        If File.Exists(strPath) Then
            Dim ostream As New FileStream(strPath, FileMode.Open)
            Dim reader As New XmlTextReader(ostream)
            dsSnapshot1.ReadXml(reader)
            reader.Close()
            ostream.Close()
        End If
    End Sub

    ''' <summary>
    ''' Replaces snapshot.xml with the current dataset. The existing file's attributes are reset
    ''' first so a read-only file can still be deleted, and FAILURE is returned if it remains
    ''' afterwards.
    ''' </summary>
    Public Function WriteSnapShotXML() As Integer

        Dim strPath As String = _strAppDir & "\snapshot.xml"
        'Checks for the file and if existing then delete and then create new XML file
        If File.Exists(strPath) Then
            File.SetAttributes(strPath, FileAttributes.Normal)
            File.Delete(strPath)

            If (File.Exists(strPath)) Then
                MessageBox.Show("Cannot delete previous snapshots file.", strAppTitle)
                Return FAILURE
            End If
        End If

        'If no records are available then exit this sub
        If dsSnapshot1.SnapShotHistory.Rows.Count = 0 Then
            Return SUCCESS
        End If

        Dim ostream As New FileStream(strPath, FileMode.Create)
        ' Encoding.Unicode writes the file as UTF-16, which ReadSnapShotXML reads back through
        ' XmlTextReader.
        Dim writer As New XmlTextWriter(ostream, System.Text.Encoding.Unicode)

        Try
            dsSnapshot1.WriteXml(writer)
        Finally
            writer.Close()
            ostream.Close()
        End Try

        Return SUCCESS
    End Function

    ''' <summary>
    ''' True appends copies of four tables in a fixed order: the institution list at index 0, msa,
    ''' state_for_ts and the region codes. Copying keeps the cache separate from the result objects.
    ''' True needs dsCache to be non-Nothing, and a repeat call adds tables whose names may clash.
    ''' False disposes the dataset and leaves Nothing.
    ''' </summary>
    Public Sub SetCache(ByVal blnSwitch As Boolean)
        If blnSwitch = False Then
            If Not dsCache Is Nothing Then
                dsCache.Dispose()
                dsCache = Nothing
            End If
        Else
            dsCache.Tables.Add(classDBManager.RetrieveInstitutionList.Tables(0).Copy)
            ' The institution table is numbered in its default row order right after being added,
            ' and before the other tables are appended.
            AddRowNumber(New DataView(dsCache.Tables(0)))
            dsCache.Tables.Add(classDBManager.RetrieveCombobox(Nothing, "msa").Tables(0).Copy)
            dsCache.Tables.Add(classDBManager.RetrieveCombobox(Nothing, "state_for_ts").Tables(0).Copy)
            ' GetRegionCode expects this copied table to be named region_code.
            dsCache.Tables.Add(classDBManager.RetrieveRegionCode.Copy)
        End If
    End Sub


End Module
