''' <summary>
''' States: the state list with region (disk) and record count.
''' </summary>
Public Class rptStates
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "States"
    End Sub
End Class
