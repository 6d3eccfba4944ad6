''' <summary>
''' Asks for the title of a new snapshot. OK puts the title in _classSnapshot.strSnapShotTitle,
''' which classSnapShot.SaveSnapShot reads when the dialog returns.
''' </summary>
Public Class frmNewSnapShot
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblTitle As Label
    Friend WithEvents txtTitle As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblTitle = New Label
        Me.txtTitle = New TextBox
        Me.btnOK = New Button
        Me.btnCancel = New Button
        Me.lblTitle.Location = New Point(12, 12)
        Me.lblTitle.Size = New Size(300, 18)
        Me.lblTitle.Text = "Snapshot title:"
        Me.txtTitle.Location = New Point(12, 32)
        Me.txtTitle.Size = New Size(300, 20)
        Me.txtTitle.MaxLength = 100
        Me.btnOK.Location = New Point(156, 62)
        Me.btnOK.Text = "OK"
        Me.btnCancel.Location = New Point(237, 62)
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.DialogResult = DialogResult.Cancel
        Me.ClientSize = New Size(324, 96)
        Me.Controls.AddRange(New Control() {Me.lblTitle, Me.txtTitle, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Save Snapshot"
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A blank or whitespace-only title is refused, and the dialog stays open because
        ' DialogResult is not set.
        If txtTitle.Text.Trim = "" Then
            MessageBox.Show("Please enter a title for the snapshot.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtTitle.Focus()
            Return
        End If
        ' The title is stored before DialogResult is set, so it is already in _classSnapshot when
        ' ShowDialog returns OK.
        _classSnapshot.strSnapShotTitle = txtTitle.Text.Trim
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
