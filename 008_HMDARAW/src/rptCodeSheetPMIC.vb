''' <summary>
''' LAR code sheet (PMIC): the same layout as the HMDA code sheet, over the PMIC code set that the
''' program builds at start when AppName is PMIC.
''' </summary>
Public Class rptCodeSheetPMIC
    Inherits rptCodeSheetHMDA

    Public Sub New()
        MyBase.New()
        Me.Title = "LAR Code Sheet (PMIC)"
    End Sub
End Class
