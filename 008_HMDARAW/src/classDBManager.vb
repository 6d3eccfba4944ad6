''' <summary>
''' Every member is Shared, so forms call it without an instance. Each call builds a new
''' classDBOperations and opens the connection itself. Under PMIC each call first checks that the
''' disc holding strSDFFile(0) is present. Under HMDA the calls that work per disk connect with
''' ConnectDisk and close that disk in Finally.
''' </summary>
Public Class classDBManager

    'This class serves as the intermediary between the classes that contain the database functions
    'and the forms.  Nothing else but the forms and this class interact.

    Public Shared Function InitializeSqlCeDB(ByVal _frmDisplayMessage As frmDisplayMessage) As Integer
        'this method will initialize a SqlCeDB class

        'this method performs the following actions:
        '   0.  initializes a DB handle
        '   1.  sets the connection strings and values
        '   2.  attempts to open a connection to the DB 
        '   3.  records the outcome of the DB connection

        'classDBInit object initializes the values needed to connect to database
        Dim objDBInit As New classDBInit

        'classDBOperations object contains the database functions
        Dim objDBOperations As New classDBOperations

        Try

            '0.  initialize the variables
            Call objDBInit.InitializeSqlCeVariables()
            ' The value 1 from CheckDatabaseRunning is the only one that triggers a stop; any
            ' other value continues straight to loading.
            Dim intDBState As Integer = objDBInit.CheckDatabaseRunning()


            If intDBState = 1 Then

                ' The status form is updated before and after StopDatabase so the user sees the
                ' stop step. The second update puts the normal loading text back.
                Call _frmDisplayMessage.UpdateDisplayForm("", "Stopping Database, please wait...", "")
                objDBInit.StopDatabase()
                Call _frmDisplayMessage.UpdateDisplayForm("", "Loading, please wait...", "")

            End If

            'make sure that the cdrom drive is not empty;
            '   a message box will be displayed if the drive is empty; abort db loading if it is

            'bypass this for HMDA version
            If strAppName = "PMIC" Then
                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    ' Returning FAILURE rather than throwing lets the form treat a missing disc as a
                    ' quiet abort; nothing has been opened yet at this point.
                    Return FAILURE
                End If

            End If

            '2.  attempt to establish a connection with the db
            objDBInit.InitializeSqlCeConnectionObjectHardDrive()
            ' The CD connection object is set up before OpenDatabaseConnection. Under HMDA it is
            ' set up again once the region count matches intCDCount.
            objDBInit.InitializeSqlCeConnectionObjectCD()
            classDBOperations.OpenDatabaseConnection()

            ' Under HMDA the highest region code in the database must equal the stored intCDCount
            ' before loading can finish.
            If strAppName = "HMDA" Then
                'check whether the disk count has changed from previous version
                '   if it has then reset the count and stop loading
                Dim regcount As Integer = Convert.ToInt32(objDBOperations.MaxRegionCode())
                ' A result of zero or less is treated as an unusable state table and loading
                ' stops.
                If regcount <= 0 Then
                    MessageBox.Show("Error: Database state table is invalid.")
                    Return FAILURE
                ElseIf regcount > 0 And regcount <> intCDCount Then
                    ' The new count is stored before returning FAILURE, so the next start compares
                    ' against it and passes. For example, a stored count of 3 and a region code of
                    ' 4 sets intCDCount to 4, and the next start loads normally.
                    intCDCount = regcount
                    MessageBox.Show("Resetting the CD Count and closing the application.  Please restart the application!", strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return FAILURE
                Else
                    ' This branch is reached only when the region count equals intCDCount.
                    objDBInit.InitializeSqlCeConnectionObjectCD()
                End If
            End If

            'if everything works out right then return SUCCESS to the form
            Return SUCCESS

        Catch ex As Exception

            '4.  send error back to parent form
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the number of records that match the main search parameters. Under PMIC this throws
    ''' if the disc is missing instead of returning a sentinel.
    ''' </summary>
    Public Shared Function RetrieveRecordCount(ByVal _classLARSearchParameters As classLARSearchParameters) As Integer
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim intRecordCount As Integer

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then
                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    ' The message joins the product year with the upper-cased application name, so
                    ' it reads the same whatever case strAppName has.
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            Call classDBOperations.OpenDatabaseConnection()

            intRecordCount = objDBOperations.RetrieveRecordCount(_classLARSearchParameters)

            Return intRecordCount

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the region codes as a DataTable, using the same disc check and connection as the
    ''' other lookups.
    ''' </summary>
    Public Shared Function RetrieveRegionCode() As DataTable

        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim regionCodes As DataTable

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'make sure that the cdrom drive is not empty;
                '   abort if it is

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            Call classDBOperations.OpenDatabaseConnection()

            regionCodes = objDBOperations.RetrieveRegionCode()

            Return regionCodes

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Same as RetrieveRecordCount, but limited to the state given by intState.
    ''' </summary>
    Public Shared Function RetrieveRecordCountByState(ByVal _classLARSearchParameters As classLARSearchParameters, ByVal intState As Integer) As Integer

        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim intRecordCount As Integer

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then
                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            Call classDBOperations.OpenDatabaseConnection()

            intRecordCount = objDBOperations.RetrieveRecordCountByState(_classLARSearchParameters, intState)

            Return intRecordCount

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns -1 when the disc is missing under PMIC or when ConnectDisk fails under HMDA. Callers
    ''' must check for -1 before using the value as a count.
    ''' </summary>
    Public Shared Function RetrieveCountForAdvancedCriteria(ByVal parameters As classParamObject) As Integer

        'obtain an instance of the classDBOperations object in this method
        Dim objDBOperations As New classDBOperations

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Return -1
                End If
            End If

            If strAppName = "HMDA" Then
                ' ConnectDisk signals success only with 1; any other value is reported as -1.
                If objDBOperations.ConnectDisk(parameters.intDisk) = 1 Then
                    Return objDBOperations.RetrieveCountForAdvancedCriteria(parameters)
                Else
                    Return -1
                End If
            Else
                '2.  attempt to establish a connection with the db
                Call classDBOperations.OpenDatabaseConnection()

                Return objDBOperations.RetrieveCountForAdvancedCriteria(parameters)
            End If

        Catch ex As Exception
            Throw ex

        Finally
            ' Finally runs after the Return value has been worked out, so the count is read before
            ' the disk is closed. The disk is also closed when ConnectDisk failed.
            If strAppName = "HMDA" Then
                classDBOperations.CloseDatabaseConnection(parameters.intDisk)
            End If
        End Try


    End Function

    ''' <summary>
    ''' Works on conSnapShot directly instead of going through OpenSnapshotDatabaseConnection. The
    ''' connection is closed in Finally whether or not the count succeeds.
    ''' </summary>
    Public Shared Function RetrieveCountForAdvancedCriteriaFromSnapShot(ByVal MainCriteria As classLARSearchParameters, ByVal AdvCriteria As classAdvancedLARSearchParameters) As Integer
        '
        ' Purpose: Retrieves count of advanced search criteria
        '
        Try
            'Declare a DBOperations object to retrieve data from snapshot database
            Dim DBOperations As New classDBOperations

            'Open connection to snapshot db
            conSnapShot.Open()

            'If the connection could not be made to the snapshot database then an exception is thrown
            If conSnapShot.State <> ConnectionState.Open Then
                ' This stops the count query from running against a snapshot connection that did
                ' not open.
                Throw New Exception("Unable to open connection to snapshot database.")
            End If

            'Retrieve the count for Advanced Criteria from SnapShot
            Return DBOperations.RetrieveCountForAdvancedCriteriaFromSnapShot(MainCriteria, AdvCriteria)

        Catch ex As Exception
            Throw ex
        Finally
            ' This also runs when Open itself threw, so the snapshot connection is never left open
            ' after this call.
            conSnapShot.Close()
        End Try
    End Function

    ''' <summary>
    ''' The name is matched after ToLower, so case does not matter. A name that is not listed
    ''' returns Nothing, not an empty DataSet. A Nothing name throws from ToLower and is rethrown.
    ''' </summary>
    Public Shared Function RetrieveCombobox(ByVal _classLARSearchParameters As classLARSearchParameters, ByVal strComboBoxName As String) As DataSet

        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Try

            'Check to see if the LAR.SDF*.SDF cdrom volume is still in drive x:\
            '
            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            'determine which combobox to retrieve data for
            Select Case strComboBoxName.ToLower

                ' "rid" and "instname" fill their combo boxes from the same institution query.
                Case "rid", "instname"

                    Dim dsComboBox As DataSet
                    dsComboBox = objDBOperations.RetrieveRIDCombobox(_classLARSearchParameters)

                    Return dsComboBox

                Case "state"

                    Dim dsState As DataSet
                    dsState = objDBOperations.RetrieveStateCombobox(_classLARSearchParameters)

                    Return dsState

                Case "msa"

                    Dim dsMSA As DataSet
                    dsMSA = objDBOperations.RetrieveMSACombobox(_classLARSearchParameters)

                    Return dsMSA

                Case "county"

                    Dim dsCounty As DataSet
                    dsCounty = objDBOperations.RetrieveCountyCombobox(_classLARSearchParameters)

                    Return dsCounty

                ' This is the only case that ignores the search parameters.
                Case "state_for_ts"

                    Dim dsStateForTSCombobox As DataSet
                    dsStateForTSCombobox = objDBOperations.RetrieveStateListForTSCombobox()

                    Return dsStateForTSCombobox

            End Select

        Catch ex As Exception
            Throw ex

        End Try

        ' Reached only when strComboBoxName matches no Case, because every Case returns.
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the state list filtered by the search parameters. The parameterless
    ''' RetrieveStateList returns the full list as a DataTable.
    ''' </summary>
    Public Shared Function RetrieveStateList(ByVal _classLARSearchParameters As classLARSearchParameters) As DataSet

        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim dtState As DataSet

        Try

            'Check to see if the LAR.SDF*.SDF cdrom volume is still in drive x:\
            '
            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            dtState = objDBOperations.RetrieveStateList(_classLARSearchParameters)

            Return dtState

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns 1 on success and -1 when the disc is missing or ConnectDisk fails. This differs from
    ''' ExportLARCD and ExportLARByAgency, which return 0 on success.
    ''' </summary>
    Public Shared Function RetrieveLAR(ByVal parameters As classParamObject) As Integer

        'obtain an instance of the classDBOperations object in this method
        Dim objDBOperations As New classDBOperations

        Try

            'Check to see if the LAR.SDF*.SDF cdrom volume is still in drive x:\
            '
            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Return -1
                End If
            End If

            '2.  attempt to establish a connection with the db
            If parameters.strOperationType.ToUpper = "SNAPSHOT" Then
                ' When the operation type is "SNAPSHOT", the snapshot connection is opened before
                ' the data source. The retrieve can then use both, and it is closed in Finally.
                classDBOperations.OpenSnapshotDatabaseConnection()
            End If

            If strAppName = "HMDA" Then
                ' Under HMDA only the requested disk is connected, not the database opened by
                ' OpenDatabaseConnection.
                If objDBOperations.ConnectDisk(parameters.intDisk) = 1 Then
                    objDBOperations.RetrieveLAR(parameters)
                Else
                    Return -1
                End If
            ElseIf strAppName = "PMIC" Then
                Call classDBOperations.OpenDatabaseConnection()
                objDBOperations.RetrieveLAR(parameters)
            End If

            Return 1

        Catch ex As Exception
            Throw ex

        Finally
            ' The disk is closed first, then the snapshot. Both checks run even after an early
            ' Return -1. strOperationType must not be Nothing, because it is read again here.
            If strAppName = "HMDA" Then
                classDBOperations.CloseDatabaseConnection(parameters.intDisk)
            End If
            If parameters.strOperationType.ToUpper = "SNAPSHOT" Then
                classDBOperations.CloseSnapshotDatabaseConnection()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads records back from the snapshot database only. No disc check is done and no data
    ''' connection is opened. The snapshot connection is closed even on failure.
    ''' </summary>
    Public Shared Sub RetrieveLARFromSnapShot(ByVal parameters As classParamObject)

        'obtain an instance of the classDBOperations object in this method
        Dim objDBOperations As New classDBOperations

        Try

            classDBOperations.OpenSnapshotDatabaseConnection()
            objDBOperations.RetrieveLARFromSnapShot(parameters)

        Catch ex As Exception
            Throw ex

        Finally
            classDBOperations.CloseSnapshotDatabaseConnection()
        End Try

    End Sub

    ''' <summary>
    ''' Only strFilePath reaches the connection setup. This does the same work as
    ''' InitializeSqlCeConnectionObjectSnapShot.
    ''' </summary>
    Public Shared Sub SetupSnapshotDatabaseConnection(ByVal strFileName As String, ByVal strFilePath As String)
        'this method will set up a connection string for the snapshot database

        'classDBInit object initializes the values needed to connect to database
        Dim objDBInit As New classDBInit


        Try
            '2.  set up the connection object for the db
            objDBInit.InitializeSqlCeConnectionObjectSnapShot(strFilePath)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' This only builds the snapshot connection object. Opening it is left to
    ''' OpenSnapshotDatabaseConnection or to conSnapShot.Open.
    ''' </summary>
    Public Shared Sub InitializeSqlCeConnectionObjectSnapShot(ByVal strFilePath As String)
        'this method will set up a connection string for the snapshot database

        'classDBInit object initializes the values needed to connect to database
        Dim objDBInit As New classDBInit


        Try
            '2.  set up the connection object for the db
            objDBInit.InitializeSqlCeConnectionObjectSnapShot(strFilePath)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Lets forms close the snapshot connection without calling classDBOperations directly, keeping
    ''' forms talking only to this class.
    ''' </summary>
    Public Shared Sub CloseSnapshotDatabaseConnection()

        Try

            'close the db connection
            classDBOperations.CloseSnapshotDatabaseConnection()

        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Runs the TS search on the data connection. Results go wherever classDBOperations puts them,
    ''' because this returns nothing.
    ''' </summary>
    Public Shared Sub RetrieveTSSearchResults(ByVal parameters As classParamObjectTS)

        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Try

            'Check to see if the LAR.SDF*.SDF cdrom volume is still in drive x:\
            '
            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            objDBOperations.RetrieveTSSearchResults(parameters)


        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Runs the MSA office lookup for one RID and agency code. There is no return value, so results
    ''' stay inside classDBOperations.
    ''' </summary>
    Public Shared Sub RetrieveMSAOffice(ByVal strRID As String, ByVal strAgencyCode As String)
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Try
            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            objDBOperations.RetrieveMSAOffice(strRID, strAgencyCode)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Returns the state, MSA and county names for the three codes as a String array built by
    ''' classDBOperations.
    ''' </summary>
    Public Shared Function RetrieveStateMSACountyNames(ByVal intState As Integer, ByVal intMSA As Integer, ByVal intCounty As Integer) As String()
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim strStateMSACountyNames As String()

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            strStateMSACountyNames = objDBOperations.RetrieveStateMSACountyNames(intState, intMSA, intCounty)

            Return strStateMSACountyNames

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Returns the states used when choosing a disk, through the shared data connection.
    ''' </summary>
    Public Shared Function RetrieveStateListForDisk() As Data.DataTable
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim dtStateListForDisk As Data.DataTable

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            dtStateListForDisk = objDBOperations.RetrieveStateListForDisk()

            Return dtStateListForDisk

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Public Shared Function RetrieveInstitutionList() As DataSet
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim dsInstitutionList As Data.DataSet

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            dsInstitutionList = objDBOperations.RetrieveInstitutionList()

            Return dsInstitutionList

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' strQueryType and intState pass straight through; this layer does not check them.
    ''' </summary>
    Public Shared Function RetrieveMSAList(ByVal strQueryType As String, ByVal intState As Integer) As Data.DataTable
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim dtMSAList As Data.DataTable

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            dtMSAList = objDBOperations.RetrieveMSAList(strQueryType, intState)

            Return dtMSAList

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Public Shared Function RetrieveStateList() As Data.DataTable
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim dtState As Data.DataTable

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            dtState = objDBOperations.RetrieveStateList()

            Return dtState

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as RetrieveMSAList, but for counties.
    ''' </summary>
    Public Shared Function RetrieveCountyList(ByVal strQueryType As String, ByVal intState As Integer) As Data.DataTable
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim dtCounty As Data.DataTable

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            dtCounty = objDBOperations.RetrieveCountyList(strQueryType, intState)

            Return dtCounty

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns every institution as a typed hmda_panel_ts table from dsPanelTS.
    ''' </summary>
    Public Shared Function ExportAllInstitutions() As dsPanelTS.hmda_panel_tsDataTable
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim tblInstitution As dsPanelTS.hmda_panel_tsDataTable

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            tblInstitution = objDBOperations.ExportAllInstitutions()

            Return tblInstitution

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the record count for one CD number. It is read through the shared connection, not
    ''' through ConnectDisk, even under HMDA.
    ''' </summary>
    Public Shared Function RetrieveCountForLARCDExport(ByVal intCDNumber As Integer) As Integer
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim intLARCount As Integer

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            intLARCount = objDBOperations.RetrieveCountForLARCDExport(intCDNumber)

            Return intLARCount

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the states held on one CD number, again through the shared connection and not a
    ''' per-disk one.
    ''' </summary>
    Public Shared Function RetrieveStateListForLARCDExport(ByVal intCDNumber As Integer) As Data.DataTable
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim dtStateListForDisk As Data.DataTable

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            dtStateListForDisk = objDBOperations.RetrieveStateListForLARCDExport(intCDNumber)

            Return dtStateListForDisk

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns 0 on success and -1 only when ConnectDisk fails under HMDA. A missing disc under
    ''' PMIC throws instead.
    ''' </summary>
    Public Shared Function ExportLARCD(ByVal parameters As classParamObject) As Integer
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then
                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            ' HMDA exports from the single disk named in parameters.intDisk. Any other application
            ' name uses the shared connection.
            If strAppName = "HMDA" Then
                '1.  Connect to the Disk
                If objDBOperations.ConnectDisk(parameters.intDisk) = 1 Then
                    '2.  Export the LARCD from INSTITUTION
                    objDBOperations.ExportLARCD(parameters)
                Else
                    Return -1
                End If
            Else
                'for pmic
                '1.  Connect to the Database
                classDBOperations.OpenDatabaseConnection()

                '2.  Export the LARCD from INSTITUTION
                objDBOperations.ExportLARCD(parameters)

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If strAppName = "HMDA" Then
                ' The disk is closed on success, on failure, and after the -1 return.
                classDBOperations.CloseDatabaseConnection(parameters.intDisk)
            End If
        End Try

        ' This is reached only when the export finished without an exception.
        Return 0

    End Function

    ''' <summary>
    ''' Returns the total count for the MSA office export from the shared connection.
    ''' </summary>
    Public Shared Function RetrieveCountForMSAOffice() As Integer
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim intLARCount As Integer

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            intLARCount = objDBOperations.RetrieveCountForMSAOffice()

            Return intLARCount

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' The MSA office export always uses the shared connection, with no per-disk handling under
    ''' HMDA.
    ''' </summary>
    Public Shared Sub ExportMSAOffice(ByVal parameters As classParamObject)
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            objDBOperations.ExportMSAOffice(parameters)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Returns the MSA descriptions as a DataTable for export.
    ''' </summary>
    Public Shared Function ExportMSADescription() As DataTable
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim dtMSADescription As DataTable

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            dtMSADescription = objDBOperations.ExportMSADescription()

            Return dtMSADescription

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the total record count for one agency code across the whole database.
    ''' </summary>
    Public Shared Function RetrieveTotalCountForAgencyExport(ByVal intAgencyCode As Integer) As Integer
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim intLARCount As Integer

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            intLARCount = objDBOperations.RetrieveTotalCountForAgencyExport(intAgencyCode)

            Return intLARCount

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns one count per CD for the agency code, in the order classDBOperations builds the
    ''' array.
    ''' </summary>
    Public Shared Function RetrieveCountForAgencyExportByCD(ByVal intAgencyCode As Integer) As Integer()
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Dim intArray As Integer()

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then

                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            '2.  attempt to establish a connection with the db
            classDBOperations.OpenDatabaseConnection()

            intArray = objDBOperations.RetrieveCountForAgencyExportByCD(intAgencyCode)

            Return intArray

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns 0 on success and -1 when ConnectDisk fails. It follows the same connect and close
    ''' rules as ExportLARCD.
    ''' </summary>
    Public Shared Function ExportLARByAgency(ByVal parameters As classParamObject) As Integer
        'obtain an instance of the classDBOperations object
        Dim objDBOperations As New classDBOperations

        Try

            'bypass this for HMDA version
            If strAppName = "PMIC" Then
                'check to see what drive letter the cdrom is on
                If CheckCDRomDrive(strSDFFile(0)) = -1 Then
                    Throw New Exception("Operation Aborted.  The " & intProductYear.ToString & " " & strAppName.ToUpper & " database is not available.")
                End If
            End If

            If strAppName = "HMDA" Then
                '1.  Connect to the Disk
                If objDBOperations.ConnectDisk(parameters.intDisk) = 1 Then
                    '2.  Export the LARCD from INSTITUTION
                    objDBOperations.ExportLARByAgency(parameters)
                Else
                    Return -1
                End If
            Else
                'for pmic

                '1.  Connect to the Database
                classDBOperations.OpenDatabaseConnection()

                '2.  Export the LARCD from INSTITUTION
                objDBOperations.ExportLARByAgency(parameters)

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If strAppName = "HMDA" Then
                ' Closing here by disk number keeps the next per-disk call from finding this disk
                ' still connected.
                classDBOperations.CloseDatabaseConnection(parameters.intDisk)
            End If
        End Try

        Return 0

    End Function


End Class
