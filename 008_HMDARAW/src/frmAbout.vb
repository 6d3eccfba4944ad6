''' <summary>Help > About: the program's title and version.</summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblTitle As Label
    Friend WithEvents lblVersion As Label
    Friend WithEvents btnOK As Button

    ''' <summary>
    ''' The labels are filled once in InitializeComponent, so the title and version do not change
    ''' while the form is open.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblTitle = New Label
        Me.lblVersion = New Label
        Me.btnOK = New Button
        Me.lblTitle.Location = New Point(12, 16)
        Me.lblTitle.Size = New Size(300, 20)
        Me.lblTitle.Font = New Font(Me.Font, FontStyle.Bold)
        Me.lblTitle.Text = HMDARawData.strAppTitle
        Me.lblVersion.Location = New Point(12, 40)
        Me.lblVersion.Size = New Size(300, 20)
        Me.lblVersion.Text = "Version " & HMDARawData.strVersionNumber
        Me.btnOK.Location = New Point(237, 70)
        Me.btnOK.Text = "OK"
        Me.btnOK.DialogResult = DialogResult.OK
        Me.ClientSize = New Size(324, 104)
        Me.Controls.AddRange(New Control() {Me.lblTitle, Me.lblVersion, Me.btnOK})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnOK
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "About " & HMDARawData.strAppTitle
    End Sub
End Class
