''' <summary>The start job: Sub Main up to the frame with the LAR search screen.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class StartTests

    ''' <summary>Logs the frame and its LAR search child once Load has ended, then closes the frame.</summary>
    Public Class WatchFrame
        Implements IScript
        ''' <summary>
        ''' Set once the tip of the day has been closed and never cleared, so every later tick may
        ''' look for the frame; without it the frame would be logged before its Load had finished.
        ''' </summary>
        Private _blnTipsClosed As Boolean
        ''' <summary>
        ''' Each tick handles at most one thing and then returns, in a fixed order: an open dialog
        ''' first, then the tips form, then the frame.
        ''' </summary>
        Public Sub Tick(ByVal tick As Integer, ByVal log As Text.StringBuilder) Implements IScript.Tick
            Dim caption As String = Nothing
            Dim text As String = ProgramRunner.AnswerOpenDialog(caption)
            ' In Visual Basic Nothing = "" is True, so the IsNot Nothing test is what tells an
            ' empty dialog text, logged as the splash, apart from no dialog at all.
            If text = "" AndAlso text IsNot Nothing Then log.AppendLine("SPLASH") : Return
            If text IsNot Nothing Then log.AppendLine("MESSAGE " & caption & ": " & text) : Return
            Dim tips As Form = ProgramRunner.FindForm("frmTips")
            If tips IsNot Nothing Then
                log.AppendLine("TIPS")
                tips.Close()
                _blnTipsClosed = True
                Return
            End If
            Dim frame As Form = ProgramRunner.FindForm("frmFrame")
            ' The frame's Load ends with the tip of the day (TIPS=YES in these starts).
            If frame IsNot Nothing AndAlso _blnTipsClosed Then
                Dim search As HMDARAW.frmLarSearch = HMDARAW.classReferenceManager._frmLarSearch
                log.AppendLine("FRAME " & frame.Text)
                ' Logs True only when the search form is both an MDI child of this frame and
                ' visible.
                log.AppendLine("CHILD " & (search.MdiParent Is frame AndAlso search.Visible).ToString)
                log.AppendLine("COUNT " & search.lblTotalCount.Text)
                log.AppendLine("ROWS " & search.LarRowCollection.Count)
                ' The frame is closed only after all four lines have been logged.
                ProgramRunner.CloseFrame(frame)
            End If
        End Sub
    End Class

    <Test>
    Public Sub MainShowsFrameWithLarSearch()
        Dim dir As String = ProgramRunner.MakeDatabases()
        ProgramRunner.SetConfig("TIPS", "YES")
        ' 50000 is accepted as it stands, while the last test shows that 60000 is reported and
        ' reset to 50000.
        ProgramRunner.SetConfig("MaxDisplayCount", "50000")
        Dim log As String = ProgramRunner.Run(dir, GetType(WatchFrame))
        StringAssert.Contains("SPLASH", log)
        StringAssert.Contains("TIPS", log)
        StringAssert.Contains("FRAME 2012 HMDA RAW DATA", log)
        StringAssert.Contains("CHILD True", log)
        StringAssert.Contains("ROWS 0", log)
        ' Any message box during the start fails this test, even one the script answered.
        StringAssert.DoesNotContain("MESSAGE", log)
        ' A start with no folders stored writes the application folder into the .config.
        Assert.AreEqual(dir, ProgramRunner.GetConfig("AppDir"))
    End Sub

    <Test>
    Public Sub FoldersStoredInTheConfigAreKept()
        Dim dir As String = ProgramRunner.MakeDatabases(ProgramRunner.SampleData)
        ' A new empty folder under the temp path, named by a GUID in the 32-digit "N" format, so
        ' the run folder differs from the one holding the databases.
        Dim elsewhere As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName
        ProgramRunner.SetConfig("TIPS", "YES")
        ' The assertions below require that the folders stored for dir survive a run started from
        ' elsewhere, with CDDrive keeping a trailing backslash.
        Dim log As String = ProgramRunner.Run(elsewhere, GetType(WatchFrame), dir)
        StringAssert.Contains("FRAME 2012 HMDA RAW DATA", log)
        StringAssert.DoesNotContain("MESSAGE", log)
        Assert.AreEqual(dir, ProgramRunner.GetConfig("AppDir"))
        Assert.AreEqual(dir & "\", ProgramRunner.GetConfig("CDDrive"))
    End Sub

    <Test>
    Public Sub MaxDisplayCountOverLimitIsReportedAndReset()
        Dim dir As String = ProgramRunner.MakeDatabases()
        ProgramRunner.SetConfig("MaxDisplayCount", "60000")
        Dim log As String = ProgramRunner.Run(dir, GetType(WatchFrame))
        StringAssert.Contains("resetting the number to maximum 50000", log)
        StringAssert.DoesNotContain("FRAME", log)
        Assert.AreEqual("50000", ProgramRunner.GetConfig("MaxDisplayCount"))
    End Sub
End Class
