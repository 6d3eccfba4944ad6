''' <summary>
''' Progress of a long operation (retrieve, export, snapshot, MSA/MD office export). The operation
''' runs on the UI thread and calls Progress and EstimateTime; Cancel sets the blnProgressCancel of
''' the operation named by OperationType, which the operation's loop reads.
''' </summary>
Public Class frmProgress
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblMessage As Label
    Friend WithEvents lblDisk As Label
    Friend WithEvents lblTime As Label
    Friend WithEvents pbProgress As ProgressBar
    Friend WithEvents btnCancel As Button

    ''' <summary>
    ''' While this is empty or unmatched, Cancel sets no flag; it only disables the button and
    ''' changes the message.
    ''' </summary>
    Private _strOperationType As String = ""
    ''' <summary>
    ''' Defaults to the time the form was built. EstimateTime(0) restarts it.
    ''' </summary>
    Private _dtmStart As DateTime = Now

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblMessage = New Label
        Me.lblDisk = New Label
        Me.lblTime = New Label
        Me.pbProgress = New ProgressBar
        Me.btnCancel = New Button
        Me.SuspendLayout()
        Me.lblMessage.Location = New Point(12, 12)
        Me.lblMessage.Size = New Size(360, 20)
        Me.pbProgress.Location = New Point(12, 36)
        Me.pbProgress.Size = New Size(360, 20)
        Me.lblDisk.Location = New Point(12, 62)
        Me.lblDisk.Size = New Size(360, 20)
        Me.lblTime.Location = New Point(12, 86)
        Me.lblTime.Size = New Size(270, 20)
        Me.btnCancel.Location = New Point(297, 84)
        Me.btnCancel.Size = New Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        Me.ClientSize = New Size(384, 116)
        Me.Controls.AddRange(New Control() {Me.lblMessage, Me.pbProgress, Me.lblDisk, Me.lblTime, Me.btnCancel})
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>"RETRIEVE", "EXPORT", "SNAPSHOT" or "MSA_OFFICE": whose operation Cancel stops.</summary>
    Public Property OperationType() As String
        Get
            Return _strOperationType
        End Get
        Set(ByVal Value As String)
            _strOperationType = Value
        End Set
    End Property

    Public Sub SetMaximum(ByVal intMaximum As Integer)
        ' A floor of 1 keeps the range valid when the count is 0. EstimateTime also reads this
        ' Maximum, so callers must set it to the real total.
        pbProgress.Maximum = Math.Max(intMaximum, 1)
        pbProgress.Value = 0
    End Sub

    Public Sub Progress(ByVal intValue As Integer, ByVal strMessage As String)
        SetValue(intValue)
        lblMessage.Text = strMessage
        ' The operation runs on the UI thread, so the form is repainted explicitly here; without
        ' this the changes would not show until the work ends.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Progress over the disks: the bar follows the overall count; the disk line shows the current
    ''' disk's count against its total.
    ''' </summary>
    Public Sub Progress(ByVal intTotalDisks() As Integer, ByVal intDisk As Integer, ByVal intCurrentTotal As Integer, _
                        ByVal intCurrentDisks() As Integer, ByVal blnShowDisk As Boolean, ByVal intInterval As Integer)
        ' The overall total is the sum of the per-disk totals, e.g. {100, 250} gives "Record n of
        ' 350".
        Dim intTotal As Integer = 0
        For Each intCount As Integer In intTotalDisks
            intTotal += intCount
        Next
        SetValue(intCurrentTotal)
        lblMessage.Text = "Record " & intCurrentTotal.ToString & " of " & intTotal.ToString
        ' intDisk is 1-based. A value out of range, or blnShowDisk False, leaves the previous disk
        ' line in place. intInterval is not read.
        If blnShowDisk AndAlso intDisk > 0 AndAlso intDisk <= intTotalDisks.Length Then
            lblDisk.Text = "Disk " & intDisk.ToString & ": record " & intCurrentDisks(intDisk - 1).ToString & _
                           " of " & intTotalDisks(intDisk - 1).ToString
        End If
        EstimateTime(intCurrentTotal)
    End Sub

    ''' <summary>0 starts the clock; later calls show the time left at the rate so far.</summary>
    Public Sub EstimateTime(ByVal intProcessed As Integer)
        If intProcessed <= 0 Then
            _dtmStart = Now
            lblTime.Text = ""
        Else
            Dim dblSeconds As Double = Now.Subtract(_dtmStart).TotalSeconds
            ' At the rate so far: 200 records in 40 s with Maximum 1000 gives 40 / 200 × 800 = 160
            ' s, shown as 00:02:40. Past Maximum the remaining time is 0.
            Dim dblLeft As Double = dblSeconds / intProcessed * Math.Max(pbProgress.Maximum - intProcessed, 0)
            lblTime.Text = "Time remaining: " & TimeSpan.FromSeconds(Math.Round(dblLeft)).ToString
        End If
        Me.Refresh()
    End Sub

    Private Sub SetValue(ByVal intValue As Integer)
        ' Clamped because ProgressBar throws on values outside Minimum..Maximum, e.g. 1200 with
        ' Maximum 1000 shows 1000.
        pbProgress.Value = Math.Max(pbProgress.Minimum, Math.Min(intValue, pbProgress.Maximum))
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel only raises the owner's flag. The operation's loop must read it and stop, and
        ' this form does not close itself.
        Select Case _strOperationType
            Case "RETRIEVE"
                _classDisplayLAR.blnProgressCancel = True
            Case "EXPORT"
                _classExport.blnProgressCancel = True
            Case "SNAPSHOT"
                _classSnapshot.blnProgressCancel = True
            Case "MSA_OFFICE"
                ' The MSA office form may not exist, so it is checked for Nothing before its flag
                ' is set.
                If _frmMSAOffice IsNot Nothing Then _frmMSAOffice.blnProgressCancel = True
        End Select
        ' Disabled so the cancel request is made once.
        btnCancel.Enabled = False
        lblMessage.Text = "Cancelling . . ."
    End Sub
End Class
