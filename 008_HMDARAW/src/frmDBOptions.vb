''' <summary>
''' Database options: the folder that holds the disk databases (CDDrive) and whether the program
''' asks for the disc when a database is missing (CheckCD). OK writes both to the .config.
''' </summary>
Public Class frmDBOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblLocation As Label
    Friend WithEvents txtLocation As TextBox
    Friend WithEvents btnBrowse As Button
    Friend WithEvents chkCheckCD As CheckBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        txtLocation.Text = HMDARawData.strCDDrive
        ' Only "YES", in any letter case, checks the box. Nothing or any other value leaves it
        ' unchecked.
        chkCheckCD.Checked = (HMDARawData.strCheckCD IsNot Nothing AndAlso HMDARawData.strCheckCD.ToUpper = "YES")
    End Sub

    Private Sub InitializeComponent()
        Me.lblLocation = New Label
        Me.txtLocation = New TextBox
        Me.btnBrowse = New Button
        Me.chkCheckCD = New CheckBox
        Me.btnOK = New Button
        Me.btnCancel = New Button
        Me.lblLocation.Location = New Point(12, 12)
        Me.lblLocation.Size = New Size(360, 18)
        Me.lblLocation.Text = "Location of the LAR databases (disc drive or folder):"
        Me.txtLocation.Location = New Point(12, 32)
        Me.txtLocation.Size = New Size(280, 20)
        Me.btnBrowse.Location = New Point(297, 30)
        Me.btnBrowse.Text = "Browse..."
        Me.chkCheckCD.Location = New Point(12, 60)
        Me.chkCheckCD.Size = New Size(360, 20)
        Me.chkCheckCD.Text = "Ask for the disc when a database is not found"
        Me.btnOK.Location = New Point(216, 92)
        Me.btnOK.Text = "OK"
        Me.btnCancel.Location = New Point(297, 92)
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.DialogResult = DialogResult.Cancel
        Me.ClientSize = New Size(384, 126)
        Me.Controls.AddRange(New Control() {Me.lblLocation, Me.txtLocation, Me.btnBrowse, Me.chkCheckCD, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Database Options"
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim dlgFolder As New FolderBrowserDialog
        dlgFolder.SelectedPath = txtLocation.Text
        ' The dialog starts at the typed path. Cancel leaves the text unchanged.
        If dlgFolder.ShowDialog(Me) = DialogResult.OK Then txtLocation.Text = dlgFolder.SelectedPath
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strLocation As String = txtLocation.Text.Trim
        ' An empty or missing folder is rejected. DialogResult is not set, so the dialog stays
        ' open for correction.
        If strLocation = "" OrElse Not IO.Directory.Exists(strLocation) Then
            MessageBox.Show("The database location " & strLocation & " does not exist.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Adds a trailing separator, e.g. "D:\data" becomes "D:\data\", so the stored value always
        ' ends in one.
        If Not strLocation.EndsWith("\") AndAlso Not strLocation.EndsWith("/") Then strLocation = strLocation & "\"
        HMDARawData.strCDDrive = strLocation
        HMDARawData.strCheckCD = IIf(chkCheckCD.Checked, "YES", "NO")
        ' btnOK has no preset DialogResult, so the form closes only here, after the checks pass.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
