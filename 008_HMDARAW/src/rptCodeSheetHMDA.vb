''' <summary>
''' LAR code sheet (HMDA): the codes and descriptions of each LAR field, from the code sheet
''' that the program builds at start for its AppName.
''' </summary>
Public Class rptCodeSheetHMDA
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        MyBase.New()
        Me.Title = "LAR Code Sheet (HMDA)"
        For Each table As DataTable In HMDARawData.dsLARCodeSheet.Tables
            Me.AddText(table.TableName.Replace("_", " "))
            For Each row As DataRow In table.Rows
                Me.AddText("  " & CStr(row("description")))
            Next
            Me.AddText("")
        Next
    End Sub
End Class
