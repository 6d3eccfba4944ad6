''' <summary>
''' Holds a flat set of search values with no logic of its own. Text values start as empty strings
''' and numbers start at 0, except intOtherLenderCode, which starts at -1. intMSA behaves like the
''' others despite its explicit backing field.
''' </summary>
Public Class classParamObjectTS

    Private _intMSA As Integer

    Public Property strSearchType() As String = ""
    Public Property intMSA() As Integer
        Get
            Return _intMSA
        End Get
        Set(value As Integer)
            _intMSA = value
        End Set
    End Property
    Public Property intState() As Integer
    Public Property strCity() As String = ""
    Public Property strStateAbv() As String = ""
    Public Property strRID() As String = ""
    Public Property strAgencyCode() As String = ""
    Public Property strInstName() As String = ""
    Public Property strTaxID() As String = ""
    Public Property strAssetSymbol() As String = ""
    Public Property lngAsset() As Long
    Public Property intOtherLenderCode() As Integer = -1
    Public Property strRespRssd() As String = ""
    Public Property strThName() As String = ""
    Public Property strThRssd() As String = ""

End Class
