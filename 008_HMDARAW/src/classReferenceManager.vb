''' <summary>
''' Keeps one shared instance of each main form and helper class for the whole application, so any
''' code that reads a property gets the same object. Each getter except _frmMSAOffice builds its
''' instance on the first read and returns that instance afterwards. Each setter replaces the stored
''' instance, and assigning Nothing makes the next read build a new one. _frmMSAOffice is never
''' created here, so it stays Nothing until some caller assigns it.
''' </summary>
Public Class classReferenceManager

    ''' <summary>
    ''' Shared backing fields, one per type, all starting as Nothing.
    ''' </summary>
    Private Shared f_frmFrame As frmFrame
    Private Shared f_frmLarSearch As frmLarSearch
    Private Shared f_frmProgress As frmProgress
    Private Shared f_frmTSSearch As frmTSSearch
    Private Shared f_frmMSAOffice As frmMSAOffice
    Private Shared f_frmInformation As frmInformation
    Private Shared f_frmDisplayMessage As frmDisplayMessage

    Private Shared f_classDisplayLAR As classDisplayLAR
    Private Shared f_classSnapshot As classSnapShot
    Private Shared f_classExport As classExport
    Private Shared f_classWindowsAPI As classWindowsAPI
    Private Shared f_classErrorService As classErrorService

    Public Shared Property _frmFrame As frmFrame
        Get
            ' Lazy creation: the first read constructs the form and later reads return that same
            ' object, so any state on it carries over between uses.
            If f_frmFrame Is Nothing Then
                f_frmFrame = New frmFrame
            End If
            Return f_frmFrame
        End Get
        Set(value As frmFrame)
            ' Assigning a new form replaces the shared one for all callers; assigning Nothing
            ' makes the next read construct a fresh form.
            f_frmFrame = value
        End Set
    End Property

    Public Shared Property _frmLarSearch As frmLarSearch
        Get
            If f_frmLarSearch Is Nothing Then
                f_frmLarSearch = New frmLarSearch
            End If
            Return f_frmLarSearch
        End Get
        Set(value As frmLarSearch)
            f_frmLarSearch = value
        End Set
    End Property

    Public Shared Property _frmProgress As frmProgress
        Get
            If f_frmProgress Is Nothing Then
                f_frmProgress = New frmProgress
            End If
            Return f_frmProgress
        End Get
        Set(value As frmProgress)
            f_frmProgress = value
        End Set
    End Property

    Public Shared Property _frmTSSearch As frmTSSearch
        Get
            If f_frmTSSearch Is Nothing Then
                f_frmTSSearch = New frmTSSearch
            End If
            Return f_frmTSSearch
        End Get
        Set(value As frmTSSearch)
            f_frmTSSearch = value
        End Set
    End Property

    ''' <summary>
    ''' No lazy creation here: this returns Nothing until a caller assigns a form, so readers must
    ''' assign it first or check for Nothing.
    ''' </summary>
    Public Shared Property _frmMSAOffice As frmMSAOffice
        Get
            Return f_frmMSAOffice
        End Get
        Set(value As frmMSAOffice)
            f_frmMSAOffice = value
        End Set
    End Property

    Public Shared Property _frmInformation As frmInformation
        Get
            If f_frmInformation Is Nothing Then
                f_frmInformation = New frmInformation
            End If
            Return f_frmInformation
        End Get
        Set(value As frmInformation)
            f_frmInformation = value
        End Set
    End Property

    Public Shared Property _frmDisplayMessage As frmDisplayMessage
        Get
            ' Same first-read creation as the other getters; a form cleared by assigning Nothing
            ' is rebuilt on the next read.
            If f_frmDisplayMessage Is Nothing Then
                f_frmDisplayMessage = New frmDisplayMessage
            End If
            Return f_frmDisplayMessage
        End Get
        Set(value As frmDisplayMessage)
            f_frmDisplayMessage = value
        End Set
    End Property

    Public Shared Property _classDisplayLAR As classDisplayLAR
        Get
            ' Helper classes follow the same pattern as the forms: each is built on the first read
            ' and can be replaced or cleared through its setter.
            If f_classDisplayLAR Is Nothing Then
                f_classDisplayLAR = New classDisplayLAR
            End If
            Return f_classDisplayLAR
        End Get
        Set(value As classDisplayLAR)
            f_classDisplayLAR = value
        End Set
    End Property

    Public Shared Property _classSnapshot As classSnapShot
        Get
            If f_classSnapshot Is Nothing Then
                f_classSnapshot = New classSnapShot
            End If
            Return f_classSnapshot
        End Get
        Set(value As classSnapShot)
            f_classSnapshot = value
        End Set
    End Property

    Public Shared Property _classExport As classExport
        Get
            If f_classExport Is Nothing Then
                f_classExport = New classExport
            End If
            Return f_classExport
        End Get
        Set(value As classExport)
            f_classExport = value
        End Set
    End Property

    Public Shared Property _classWindowsAPI As classWindowsAPI
        Get
            If f_classWindowsAPI Is Nothing Then
                f_classWindowsAPI = New classWindowsAPI
            End If
            Return f_classWindowsAPI
        End Get
        Set(value As classWindowsAPI)
            f_classWindowsAPI = value
        End Set
    End Property

    Public Shared Property _classErrorService As classErrorService
        Get
            ' Every caller that reads this property shares one error service object until it is
            ' replaced.
            If f_classErrorService Is Nothing Then
                f_classErrorService = New classErrorService
            End If
            Return f_classErrorService
        End Get
        Set(value As classErrorService)
            f_classErrorService = value
        End Set
    End Property

End Class
