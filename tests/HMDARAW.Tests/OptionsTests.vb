''' <summary>Utils > Display Warnings and Database Options, Help > Tip of the Day, Contents and About.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class OptionsTests

    ''' <summary>
    ''' Walks the Utils and Help menus in order, one dialog per stage. Each stage waits for the
    ''' previous dialog to open or close before acting.
    ''' </summary>
    Public Class Options
        Inherits JobScript
        Protected Overrides Function Run(ByVal frame As HMDARAW.frmFrame, ByVal log As Text.StringBuilder) As Boolean
            Select Case Stage
                Case 0
                    ' The menu is toggled twice. The first click unchecks it and stores Warning 0;
                    ' the second checks it again and stores 5000, so the setting ends as it began.
                    frame.MenuItemDisplayWarnings.PerformClick()
                    log.AppendLine("WARNINGS " & frame.MenuItemDisplayWarnings.Checked & " " & ProgramRunner.GetConfig("Warning"))
                    frame.MenuItemDisplayWarnings.PerformClick()
                    log.AppendLine("WARNINGS " & frame.MenuItemDisplayWarnings.Checked & " " & ProgramRunner.GetConfig("Warning"))
                    ClickMenu(frame, frame.MenuItemDataBaseOptions)
                Case 1
                    Dim options As HMDARAW.frmDBOptions = CType(ProgramRunner.FindForm("frmDBOptions"), HMDARAW.frmDBOptions)
                    If options Is Nothing Then Return False
                    ' A folder that does not exist makes OK raise the "does not exist" message and
                    ' leaves the dialog open for stage 2.
                    options.txtLocation.Text = "/no/such/folder"
                    ClickLater(options.btnOK)
                Case 2
                    ' Waits for that message before reusing the dialog, which is still open.
                    If LastMessage = "" Then Return False
                    Dim options As HMDARAW.frmDBOptions = CType(ProgramRunner.FindForm("frmDBOptions"), HMDARAW.frmDBOptions)
                    options.txtLocation.Text = Directory.GetCurrentDirectory
                    ' With the current folder and the CD check on, CDDrive becomes that folder
                    ' plus a trailing backslash, and CheckCD becomes YES.
                    options.chkCheckCD.Checked = True
                    ClickLater(options.btnOK)
                Case 3
                    If ProgramRunner.FindForm("frmDBOptions") IsNot Nothing Then Return False
                    log.AppendLine("OPTIONS " & ProgramRunner.GetConfig("CDDrive") & " " & ProgramRunner.GetConfig("CheckCD"))
                    ClickMenu(frame, frame.MenuItemTip)
                Case 4
                    Dim tips As HMDARAW.frmTips = CType(ProgramRunner.FindForm("frmTips"), HMDARAW.frmTips)
                    If tips Is Nothing Then Return False
                    log.AppendLine("TIP " & tips.Text & ": " & tips.lblTipText.Text)
                    ' The first tip shown is the 2011 changes notice under its own caption. Next
                    ' Tip then moves on to an ordinary Tip of the Day.
                    tips.btnNextTip.PerformClick()
                    log.AppendLine("TIP " & tips.Text & ": " & tips.lblTipText.Text)
                    ClickLater(tips.btnClose)
                Case 5
                    If ProgramRunner.FindForm("frmTips") IsNot Nothing Then Return False
                    ' Help contents: the program hands its .chm to Help.ShowHelp, which has no viewer here.
                    ClickMenu(frame, frame.MenuItemHelpContents)
                    ClickMenu(frame, frame.MenuItemAbout)
                Case 6
                    Dim about As HMDARAW.frmAbout = CType(ProgramRunner.FindForm("frmAbout"), HMDARAW.frmAbout)
                    If about Is Nothing Then Return False
                    log.AppendLine("ABOUT " & about.lblTitle.Text & " " & about.lblVersion.Text)
                    ClickLater(about.btnOK)
                Case 7
                    If ProgramRunner.FindForm("frmAbout") IsNot Nothing Then Return False
                    Return Finish(frame)
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub WarningsOptionsTipsHelpAndAboutRunFromTheirMenus()
        Dim dir As String = Nothing
        Dim log As String
        Try
            log = InstitutionTests.RunJob(GetType(Options), dir)
        Finally
            ' The other tests run without the disc check.
            ProgramRunner.SetConfig("CheckCD", "NO")
        End Try
        StringAssert.Contains("WARNINGS False 0" & Environment.NewLine & "WARNINGS True 5000", log)
        StringAssert.Contains("The database location /no/such/folder does not exist.", log)
        StringAssert.Contains("OPTIONS " & dir & "\ YES", log)
        StringAssert.Contains("TIP Changes Effective in 2011: Effective for 2011 the Consumer Financial Protection Bureau", log)
        StringAssert.Contains("TIP Tip of the Day: You can export data without displaying LAR records?", log)
        StringAssert.Contains("ABOUT 2012 HMDA Raw Data Version 4.0", log)
        ' The one expected database-location message is cut out first. Any other message under the
        ' program's caption then fails the test.
        StringAssert.DoesNotContain("MESSAGE 2012 HMDA Raw Data: ", log.Replace("MESSAGE 2012 HMDA Raw Data: The database location", ""))
        StringAssert.DoesNotContain("ERROR", log)
    End Sub
End Class
