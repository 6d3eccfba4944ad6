''' <summary>
''' Shows a title and two message lines, and can close itself after a delay. Setting intTimeInterval
''' before Load makes Load store a deadline and enable Timer1, whose ticks close the form once Now
''' reaches that deadline.
''' </summary>
Public Class frmDisplayMessage
    Dim startTime, stopTime As Date
    Dim _intTimeInterval As Integer


    Private Sub frmDisplayMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Me.BringToFront()

        If _intTimeInterval > 0 Then
            Timer1.Enabled = True
            startTime = Now
            stopTime = startTime.AddSeconds(_intTimeInterval)
        End If

    End Sub

    Public Sub UpdateDisplayForm(ByVal strTitle As String, ByVal strMessage1 As String, ByVal strMessage2 As String)

        Me.Text = strTitle
        Me.lblMessage1.Text = strMessage1
        Me.lblMessage2.Text = strMessage2
        Me.Refresh()

    End Sub

    Property intTimeInterval() As Integer
        Get
            Return _intTimeInterval
        End Get
        Set(ByVal Value As Integer)
            ' Zero or negative values are ignored, so the previous interval is kept (initially 0,
            ' which means no auto-close).
            If Value > 0 Then
                _intTimeInterval = Value
            End If
        End Set
    End Property

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        If Now >= stopTime Then
            Me.Close()
        End If

    End Sub

End Class
