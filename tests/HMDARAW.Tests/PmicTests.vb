''' <summary>The PMIC variant (AppName = PMIC): one database, agency 8, the PMIC code sheet.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class PmicTests

    ''' <summary>
    ''' Runs the PMIC build from its frame. It checks the title and menus, the institution search,
    ''' the code sheet, a one-database export and a display of state 51.
    ''' </summary>
    Public Class PmicRun
        Inherits JobScript
        Protected Overrides Function Run(ByVal frame As HMDARAW.frmFrame, ByVal log As Text.StringBuilder) As Boolean
            Dim search As HMDARAW.frmLarSearch = HMDARAW.classReferenceManager._frmLarSearch
            Select Case Stage
                Case 0
                    log.AppendLine("TITLE " & frame.Text)
                    ' The values appear in the order ExportLARCDs, ExportLARCD, Agency1, Agency7,
                    ' Agency8, Agency9. Only the single-database export and agency 8 are expected
                    ' visible, giving "False True False False True False".
                    log.AppendLine("MENUS " & String.Join(" ", From m In {frame.MenuItemExportLARCDs, frame.MenuItemExportLARCD, frame.MenuItemAgency1, frame.MenuItemAgency7, frame.MenuItemAgency8, frame.MenuItemAgency9} Select m.Visible))
                    ClickToolButton(frame, HMDARAW.eToolBarButtonsForTheProject.InstitutionSearch)
                Case 1
                    Dim ts As HMDARAW.frmTSSearch = CType(ProgramRunner.FindForm("frmTSSearch"), HMDARAW.frmTSSearch)
                    If ts Is Nothing Then Return False
                    ' In PMIC, the RSSD top-holder option must not be among the group box's
                    ' controls.
                    log.AppendLine("RSSD OPTION " & ts.GroupBox1.Controls.Contains(ts.rbtnByRssdTopHolder))
                    ClickLater(ts.btnCancel)
                Case 2
                    If ProgramRunner.FindForm("frmTSSearch") IsNot Nothing Then Return False
                    ClickMenu(frame, frame.MenuItemInformation)
                Case 3
                    Dim info As HMDARAW.frmInformation = HMDARAW.classReferenceManager._frmInformation
                    If info Is Nothing OrElse Not info.Visible Then Return False
                    ' Tab 3 is the code sheet, whose page text is expected to begin with the PMIC
                    ' loan type codes.
                    info.TabControlInformation.SelectedIndex = 3
                    log.AppendLine(InformationTests.PageText(info.rptViewerCodeSheet))
                    ' Cleared so that the completion check in stage 5 sees only the export's
                    ' message.
                    LastMessage = ""
                    ClickMenu(frame, frame.MenuItemExportLARCD)
                Case 4
                    ' A bare file name resolves against the current folder, which RunMain set to
                    ' the database folder the test reads.
                    Return AnswerFileDialog("pmic.txt")
                Case 5
                    If Not LastMessage.Contains("completed!") Then Return False
                    ' Display LAR of Virginia; choosing it counts its rows, which may end in a message.
                    search.BeginInvoke(New MethodInvoker(Sub()
                                                             search._ucSearch.cbxState.Focus()
                                                             search._ucSearch.cbxState.SelectedValue = 51
                                                         End Sub))
                Case 6
                    LastMessage = ""
                    search.BeginInvoke(New MethodInvoker(AddressOf search.btnDisplayLAR.PerformClick))
                Case 7
                    ' Ended: its status is set, or a message stopped it.
                    If (search.lblStatus.Text = "" AndAlso LastMessage = "") OrElse ProgramRunner.FindForm("frmProgress") IsNot Nothing Then Return False
                    ' The test expects 9 rows and a complete status.
                    log.AppendLine("DISPLAYED " & search.GetDataGridRecordCount & " | " & search.lblStatus.Text)
                Case 8
                    Return Finish(frame)
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub PmicSwitchesMenusSearchCodeSheetAndExportsItsOneDatabase()
        Dim dir As String
        Dim log As String
        ' These settings persist in HMDARAW.exe.config, so AppName and CDCount are restored in
        ' Finally; TIPS is left at NO.
        ProgramRunner.SetConfig("TIPS", "NO")
        ProgramRunner.SetConfig("AppName", "PMIC")
        ProgramRunner.SetConfig("CDCount", "1")
        ' The variable is set alongside AppName and cleared again in Finally.
        Environment.SetEnvironmentVariable("APPNAME", "PMIC")
        Try
            dir = ProgramRunner.MakeDatabases(ProgramRunner.SampleData)
            log = ProgramRunner.Run(dir, GetType(PmicRun))
        Finally
            Environment.SetEnvironmentVariable("APPNAME", Nothing)
            ProgramRunner.SetConfig("AppName", "HMDA")
            ProgramRunner.SetConfig("CDCount", "3")
        End Try
        StringAssert.Contains("TITLE 2012 PMIC RAW DATA", log)
        StringAssert.Contains("MENUS False True False False True False", log)
        StringAssert.Contains("RSSD OPTION False", log)
        StringAssert.Contains("LAR Code Sheet (PMIC): Loan Type | 1 - Insured Conventional", log)
        StringAssert.Contains("Export of LAR Database completed!", log)
        StringAssert.Contains("DISPLAYED 9 | Status: Processing Complete", log)
        ' Every state's rows, without the preapproval field (the 9th).
        Dim lines As String() = File.ReadAllLines(Path.Combine(dir, "pmic.txt"))
        ' The export holds 29 rows across every state. Each one has an empty 9th field, at index
        ' 8.
        Assert.AreEqual(29, lines.Length)
        Assert.IsTrue(lines.All(Function(l) l.Split(ControlChars.Tab)(8) = ""))
        StringAssert.DoesNotContain("ERROR", log)
    End Sub
End Class
