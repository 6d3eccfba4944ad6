''' <summary>
''' The MSA/MD offices of one institution (raw_data_msa_office rows).
''' </summary>
Public Class rptMSAOffice
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "MSA/MD Offices"
    End Sub
End Class
