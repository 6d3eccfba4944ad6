''' <summary>
''' LAR record format (HMDA): the fixed-width layout of the DAT export of LAR records.
''' </summary>
Public Class rptLARRecordFormatHMDA
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "LAR Record Format"
        Me.AddText(RecordFormats.LARFormat(False))
    End Sub
End Class
