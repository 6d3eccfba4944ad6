''' <summary>
''' Institution record format (PMIC): the fixed-width layout of the DAT export; the parent block is filler.
''' </summary>
Public Class rptInstitutionRecordFormatPMIC
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "Institution Record Format"
        Me.AddText(RecordFormats.InstitutionFormat(True))
    End Sub
End Class
