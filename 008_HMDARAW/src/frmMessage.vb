' Message dialog: UpdateMessage sets its title and text, Yes closes it with DialogResult OK and No
' with Cancel, and the checkbox writes the shared strDisplayStartUpWarning.
Partial Public Class frmMessage

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub UpdateMessage(ByVal strTitle As String, ByVal strMessage As String)

        Me.Text = strTitle
        Me.lblMessage.Text = strMessage
        ' Refresh repaints at once, so new text appears even while the caller keeps the UI thread
        ' busy.
        Me.Refresh()

    End Sub

    Private Sub chbxDoNotShowMessage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbxDoNotShowMessage.CheckedChanged
        ' Ticked stores "NO", unticked "YES"; the value changes on every toggle, even if the
        ' dialog is then closed with No.
        If chbxDoNotShowMessage.Checked = True Then
            strDisplayStartUpWarning = "NO"
        Else
            strDisplayStartUpWarning = "YES"
        End If
    End Sub

    Private Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
