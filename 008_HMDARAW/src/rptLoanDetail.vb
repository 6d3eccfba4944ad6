''' <summary>
''' Loan Application Detail: the fields of the current LAR row (a one-row dsLarData.lar_data).
''' </summary>
Public Class rptLoanDetail
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>Set while frmLarSearch refreshes the grid, so the detail tab is not redrawn for each row.</summary>
    Public blnSuppressLoanDetailReport As Boolean = False

    Public Sub New()
        MyBase.New()
        Me.Title = "Loan Application Detail"
        Me.Layout = DataDynamics.ActiveReports.RowLayout.Record
    End Sub
End Class
