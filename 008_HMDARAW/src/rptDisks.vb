''' <summary>
''' Databases: the states held by each disk database.
''' </summary>
Public Class rptDisks
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "Databases"
    End Sub
End Class
