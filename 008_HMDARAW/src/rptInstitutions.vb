''' <summary>
''' Institutions: the institution list.
''' </summary>
Public Class rptInstitutions
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "Institutions"
    End Sub
End Class
