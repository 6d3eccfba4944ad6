''' <summary>
''' LAR record format (PMIC): the fixed-width layout of the DAT export; the HMDA-only fields are filler.
''' </summary>
Public Class rptLARRecordFormatPMIC
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "LAR Record Format"
        Me.AddText(RecordFormats.LARFormat(True))
    End Sub
End Class
