''' <summary>
''' MSA/MDs: the MSA/MD list, for all states or one.
''' </summary>
Public Class rptMSAs
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "MSA/MDs"
    End Sub
End Class
