''' <summary>
''' MSA/MD office record format: the fixed-width layout of the DAT export of MSA/MD offices.
''' </summary>
Public Class rptMSAOfficeFormat
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "MSA/MD Office Record Format"
        Me.AddText(RecordFormats.MSAOfficeFormat())
    End Sub
End Class
