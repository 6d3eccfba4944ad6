''' <summary>
''' Institution record format (HMDA): the fixed-width layout of the DAT export of institutions.
''' </summary>
Public Class rptInstitutionRecordFormatHMDA
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "Institution Record Format"
        Me.AddText(RecordFormats.InstitutionFormat(False))
    End Sub
End Class
