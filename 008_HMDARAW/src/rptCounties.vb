''' <summary>
''' Counties: the county list, for all states or one.
''' </summary>
Public Class rptCounties
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "Counties"
    End Sub
End Class
