''' <summary>
''' Institution Detail: the transmittal sheet and panel fields of the institutions in the data source (hmda_panel_ts rows).
''' </summary>
Public Class rptInstDetails
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "Institution Detail"
        Me.Layout = DataDynamics.ActiveReports.RowLayout.Record
    End Sub
End Class
