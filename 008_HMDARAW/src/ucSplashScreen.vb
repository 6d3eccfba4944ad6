Public Class ucSplashScreen
    Private startTime As DateTime
    Private stopTime As DateTime
    Private intCounter As Integer

    Private Sub ucSplashScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' initialize the start and stop time and the counter - the counter is incremented to change images
        startTime = Now
        stopTime = startTime.AddSeconds(10)
        intCounter = 1
        Me.BackgroundImage = RetrieveImageFromResourceManager(strAppName.ToLower & "01")
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' increment my counter and change my timer interval
        If intCounter > 0 Then intCounter += 1
        ' Resource names are the lowercased app name plus "01" to "05". Image 02 shows once, then
        ' 03, 04 and 05 repeat, because the counter wraps from 5 back to 2.
        Me.BackgroundImage = RetrieveImageFromResourceManager(strAppName.ToLower & "0" & intCounter.ToString)
        ' The first change happens after one second, then the images change every half second.
        If intCounter = 2 Then Timer1.Interval = 500
        If intCounter = 5 Then intCounter = 2

        ' have we reached our ending time
        If Now >= stopTime Then
            ' Put the screen away
            Me.ParentForm.Close()
        End If
    End Sub
    Private Sub ucSplashScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Clicks in the first second are ignored, so the splash cannot be dismissed right away.
        If DateDiff(DateInterval.Second, startTime, Now) >= 1 Then
            ' Put the screen away
            Me.ParentForm.Close()
        End If
    End Sub
    Private Function RetrieveImageFromResourceManager(ByVal strImageName As String) As System.Drawing.Image
        Dim resourceManager As System.Resources.ResourceManager
        resourceManager = New System.Resources.ResourceManager("HMDARAW.splashimages", Me.GetType.Assembly)
        Return DirectCast(resourceManager.GetObject(strImageName), System.Drawing.Image)
    End Function
End Class
