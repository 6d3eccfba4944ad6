''' <summary>Institution search (frmTSSearch), institution detail printing and the MSA/MD offices of an institution.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class InstitutionTests

    ''' <summary>Runs the program on the sample databases made in a new folder, dir.</summary>
    Public Shared Function RunJob(ByVal script As Type, Optional ByRef dir As String = Nothing) As String
        ' Written before the program starts, so the run sees tips off, the HMDA name and a CD
        ' count of 3.
        ProgramRunner.SetConfig("TIPS", "NO")
        ProgramRunner.SetConfig("AppName", "HMDA")
        ProgramRunner.SetConfig("CDCount", "3")
        ' Each call makes a new folder, so runs share no data; dir is ByRef so a test can read
        ' files the script wrote there, as InstitutionPrintAndOffices does.
        dir = ProgramRunner.MakeDatabases(ProgramRunner.SampleData)
        Return ProgramRunner.Run(dir, script)
    End Function

    ''' <summary>From the toolbar: a quote in the name, a name nothing matches, "BANK"; then the second row to the LAR search.</summary>
    Public Class SearchByName
        Inherits JobScript
        Protected Overrides Function Run(ByVal frame As HMDARAW.frmFrame, ByVal log As Text.StringBuilder) As Boolean
            ' Looked up afresh on each tick, so ts is Nothing before the search form opens and
            ' again after it closes; stage 5 relies on the latter.
            Dim ts As HMDARAW.frmTSSearch = CType(ProgramRunner.FindForm("frmTSSearch"), HMDARAW.frmTSSearch)
            Select Case Stage
                Case 0
                    ClickToolButton(frame, HMDARAW.eToolBarButtonsForTheProject.InstitutionSearch)
                ' Stage - 1 indexes the three names; the first two searches end in message boxes,
                ' which Tick answers before the next stage runs.
                Case 1, 2, 3
                    If ts Is Nothing Then Return False
                    ' Assumes the by-name criteria control is the first control of the search
                    ' panel; otherwise the cast throws.
                    CType(ts.pnlSearch.Controls(0), HMDARAW.ucByInstName).txtInstName.Text = New String() {"O'BRIEN", "ZZZ", "BANK"}(Stage - 1)
                    ClickLater(ts.btnSearch)
                Case 4
                    log.AppendLine(ts.lblTSCount.Text)
                    log.AppendLine("DETAIL " & ts.lblRIDValue.Text & " " & ts.lblTransmittalNameValue.Text)
                    ' Position 1 is the second result row; the detail labels read next must show
                    ' VALLEY SAVINGS BANK with its agency.
                    ts.cm.Position = 1
                    log.AppendLine("DETAIL " & ts.lblRIDValue.Text & " " & ts.lblTransmittalNameValue.Text & " " & ts.lblAgencyValue.Text)
                    ' The LAR search button closes the search form, so stage 5 waits for ts to be
                    ' Nothing.
                    ClickLater(ts.btnLarSearch)
                Case 5
                    If ts IsNot Nothing Then Return False
                    Dim search As HMDARAW.frmLarSearch = HMDARAW.classReferenceManager._frmLarSearch
                    ' The RID list's value joins RID and agency: RID 0000067890 with agency 3
                    ' reads 00000678903.
                    log.AppendLine("LAR " & CStr(search._ucSearch.cbxRID.SelectedValue) & " " & search._ucSearch.lblAgencyCode.Text)
                    Return Finish(frame)
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub SearchByNameFillsGridAndHandsInstitutionToLarSearch()
        Dim log As String = RunJob(GetType(SearchByName))
        StringAssert.Contains("You cannot enter single quotes", log)
        StringAssert.Contains("MESSAGE Invalid Search: Your search parameters did not return any institutions.", log)
        StringAssert.Contains("Number of Institutions Retrieved: 2", log)
        ' The line break right after the name shows that the first DETAIL line holds only RID and
        ' name.
        StringAssert.Contains("DETAIL 0000012345 FIRST NATIONAL BANK" & Environment.NewLine, log)
        StringAssert.Contains("DETAIL 0000067890 VALLEY SAVINGS BANK 3 - FDIC", log)
        StringAssert.Contains("LAR 00000678903 3", log)
        StringAssert.DoesNotContain("ERROR", log)
    End Sub

    ''' <summary>Runs the program's TS search for each mode's criteria and logs the respondents found.</summary>
    Public Class SearchModes
        Inherits JobScript
        Protected Overrides Function Run(ByVal frame As HMDARAW.frmFrame, ByVal log As Text.StringBuilder) As Boolean
            ' The form is never shown; the results are read back from ts.DsPanelTS1, so it is
            ' registered where RetrieveTSSearchResults reaches it.
            Dim ts As New HMDARAW.frmTSSearch
            HMDARAW.classReferenceManager._frmTSSearch = ts
            ' Each case sets only the fields of its search type and the rest keep their defaults,
            ' so the first case, a name search with no criteria, returns all four sample
            ' institutions.
            Dim cases As HMDARAW.classParamObjectTS() = { _
                New HMDARAW.classParamObjectTS With {.strSearchType = "InstitutionName"}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "InstitutionName", .strInstName = "SAVINGS"}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "InstitutionName", .strRID = "2468"}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "InstitutionName", .strInstName = "BANK", .strAgencyCode = "1"}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "HomeOfficeLocation", .strCity = "CHICA"}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "HomeOfficeLocation", .intState = 48, .strStateAbv = "TX"}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "ByLoanLocation", .intMSA = 31084}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "ByLoanLocation", .intMSA = 40060, .intState = 51}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "ByLoanLocation", .intState = 48}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "ByOtherDetails", .strTaxID = "94-76"}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "ByOtherDetails", .strAssetSymbol = ">=", .lngAsset = 1000000}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "ByOtherDetails", .intOtherLenderCode = 1}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "RssdTopHolder", .strRespRssd = "4802"}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "RssdTopHolder", .strThName = "LAKESIDE"}, _
                New HMDARAW.classParamObjectTS With {.strSearchType = "RssdTopHolder", .strThRssd = "1073757"}}
            ' Cleared before each search so rows from one case cannot carry into the next.
            For Each c As HMDARAW.classParamObjectTS In cases
                ts.DsPanelTS1.hmda_panel_ts.Clear()
                HMDARAW.classDBManager.RetrieveTSSearchResults(c)
                Dim ids As New List(Of String)
                For Each r As DataRow In ts.DsPanelTS1.hmda_panel_ts.Rows
                    ' Substring(5) drops the first five characters of the ten-character respid:
                    ' 0000012345 becomes 12345.
                    ids.Add(CStr(r("respid")).Substring(5))
                Next
                ' Sorted so the log does not depend on the order in which the query returns rows.
                ids.Sort()
                log.AppendLine(c.strSearchType & ": " & String.Join(" ", ids))
            Next
            ' All searches run within a single stage; since no form or message box opens, no
            ' waiting between cases is needed.
            Return Finish(frame)
        End Function
    End Class

    <Test>
    Public Sub TSSearchSqlFiltersEachModesCriteria()
        Dim log As String = RunJob(GetType(SearchModes))
        ' The final empty element makes the join end with a line break, matching the last
        ' AppendLine; the log must hold exactly these lines, with no MESSAGE line.
        Assert.AreEqual(String.Join(Environment.NewLine, New String() { _
            "InstitutionName: 12345 13579 24680 67890", _
            "InstitutionName: 67890", _
            "InstitutionName: 24680", _
            "InstitutionName: 12345", _
            "HomeOfficeLocation: 13579", _
            "HomeOfficeLocation: 24680", _
            "ByLoanLocation: 24680 67890", _
            "ByLoanLocation: 12345 13579", _
            "ByLoanLocation: 12345 24680", _
            "ByOtherDetails: 67890", _
            "ByOtherDetails: 12345 13579", _
            "ByOtherDetails: 24680", _
            "RssdTopHolder: 12345", _
            "RssdTopHolder: 13579", _
            "RssdTopHolder: 12345", ""}), log)
    End Sub

    ''' <summary>Prints the detail of the first institution, opens its MSA/MD offices, exports them in the three formats and prints them.</summary>
    Public Class PrintAndOffices
        Inherits JobScript
        Protected Overrides Function Run(ByVal frame As HMDARAW.frmFrame, ByVal log As Text.StringBuilder) As Boolean
            ' Both forms are looked up on each tick and stay Nothing until they open.
            Dim ts As HMDARAW.frmTSSearch = CType(ProgramRunner.FindForm("frmTSSearch"), HMDARAW.frmTSSearch)
            Dim offices As HMDARAW.frmMSAOffice = CType(ProgramRunner.FindForm("frmMSAOffice"), HMDARAW.frmMSAOffice)
            Select Case Stage
                Case 0
                    ' Opens the institution search from the LAR search screen's button rather than
                    ' from the toolbar.
                    ClickLater(HMDARAW.classReferenceManager._frmLarSearch.btnInstSearch)
                Case 1
                    If ts Is Nothing Then Return False
                    ' Searches with the default criteria; the current row afterwards is the
                    ' institution printed and whose offices are opened, 0000012345 in the exported
                    ' files.
                    ClickLater(ts.btnSearch)
                Case 2
                    ClickLater(ts.btnPrintInstDetail)
                Case 3
                    ' The print dialog: OK (it lists no printer).
                    If Not AnswerPrintDialog() Then Return False
                Case 4
                    ClickLater(ts.btnMSAOffices)
                Case 5
                    If offices Is Nothing Then Return False
                    log.AppendLine(offices.lblNumberOffices.Text)
                    ClickLater(offices.btnExport)
                Case 6, 8, 10
                    ' Stages 6, 8 and 10 answer the save dialog: (Stage - 6) \ 2 gives 0, 1 and 2,
                    ' choosing txt, csv and dat, while stages 7 and 9 click Export again in
                    ' between.
                    If Not AnswerFileDialog("offices." & New String() {"txt", "csv", "dat"}((Stage - 6) \ 2)) Then Return False
                Case 7, 9
                    ClickLater(offices.btnExport)
                Case 11
                    ClickLater(offices.btnPrint)
                Case 12
                    ' This is the second print dialog, for the offices list; its no-printer
                    ' message is the second one the test counts.
                    If Not AnswerPrintDialog() Then Return False
                Case 13
                    Return Finish(frame)
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub InstitutionPrintAndOfficesListExportPrint()
        Dim dir As String = Nothing
        Dim log As String = RunJob(GetType(PrintAndOffices), dir)
        StringAssert.Contains("Number of Offices: 2", log)
        ' Split returns one more part than there are occurrences, so Length - 1 counts the
        ' no-printer messages: one for the detail print and one for the offices print.
        Assert.AreEqual(2, Split(log, "No printers are installed.").Length - 1, log)
        Assert.AreEqual(3, Split(log, "Export of MSA/MD Office records completed!").Length - 1, log)
        ' The file dialog answers use the current folder, which is dir, so the exports are written
        ' there.
        Dim f As String = Path.Combine(dir, "offices.")
        ' The txt export is tab-separated, with one line per office and no other lines.
        Assert.AreEqual({"2012" & vbTab & "1" & vbTab & "0000012345" & vbTab & "12420" & vbTab & "AUSTIN-ROUND ROCK-SAN MARCOS, TX", _
                         "2012" & vbTab & "1" & vbTab & "0000012345" & vbTab & "40060" & vbTab & "RICHMOND, VA"}, File.ReadAllLines(f & "txt"))
        Assert.AreEqual("2012,1,0000012345,40060,""RICHMOND, VA""", File.ReadAllLines(f & "csv")(1))
        ' The dat line has no separators: year, agency, RID and MSA run together, and the name is
        ' padded to 50 characters.
        Assert.AreEqual("201210000012345" & "40060" & "RICHMOND, VA".PadRight(50), File.ReadAllLines(f & "dat")(1))
    End Sub
End Class

