Imports System.Text.RegularExpressions

''' <summary>
''' The jobs of the LAR search screen (frmLarSearch) run from the program's start on the sample
''' databases: FIRST NATIONAL BANK (0000012345, agency 1) has 10 rows, 6 in VA and 4 in TX (disk 3);
''' HOMETOWN MORTGAGE CO (0000024680, agency 7) has 7, 3 in CA (disk 1) and 4 in TX (disk 3).
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class LarSearchTests

    ''' <summary>
    ''' Steps through the basic search criteria of institution 0000012345 one stage at a time. After
    ''' each pick it logs the record-count label, so the test can follow how each narrower criterion
    ''' changes the count.
    ''' </summary>
    Public Class CountScript
        Inherits LarScript
        Protected Overrides Function Run(ByVal log As Text.StringBuilder) As Boolean
            Dim uc As HMDARAW.ucSearch = Search._ucSearch
            Select Case Stage
                Case 0
                    ' The key is the ten-digit respondent ID followed by the agency code:
                    ' 0000012345 & 1 gives 00000123451. With only the institution chosen, the
                    ' count covers all 10 of its rows.
                    PickInstitution("00000123451")
                Case 1
                    ' Choosing state 51 narrows the count from 10 to 6. The state list is logged
                    ' first, so the test can check that it holds only the institution's two
                    ' states.
                    Pick(uc.cbxState, 51)
                    log.AppendLine("STATES " & uc.cbxState.Items.Count)
                Case 2
                    ' This MSA leaves the count at 6. The test checks that by requiring two "COUNT
                    ' Record Count: 6" lines in a row.
                    Pick(uc.cbxMSA, 40060)
                Case 3
                    ' The county pick cuts the count from 6 to 3.
                    Pick(uc.cbxCounty, 760)
                Case Else
                    Return Finish()
            End Select
            ' Only stages 0 to 3 reach this line, because Case Else returns before it. So there
            ' are exactly four COUNT lines, in the order 10, 6, 6, 3.
            log.AppendLine("COUNT " & Search.lblTotalCount.Text)
            Return True
        End Function
    End Class

    <Test>
    Public Sub CriteriaUpdateRecordCount()
        Dim dir As String = Nothing
        Dim log As String = LarScript.RunOnSample(GetType(CountScript), dir)
        StringAssert.Contains("COUNT Record Count: 10", log)
        ' Only the institution's states are offered once it is chosen.
        StringAssert.Contains("STATES 2", log)
        ' Dropping carriage returns lets the vbLf between the two expected lines match whether
        ' AppendLine ended each line with CRLF or with LF alone.
        StringAssert.Contains("COUNT Record Count: 6" & vbLf & "COUNT Record Count: 6", log.Replace(vbCr, ""))
        StringAssert.Contains("COUNT Record Count: 3", log)
    End Sub

    ''' <summary>
    ''' Drives the advanced criteria with a tract list: one rejected tract, one accepted tract plus
    ''' NA, then a display. It then repeats the display with the tract operator switched to "= NA".
    ''' </summary>
    Public Class AdvancedScript
        Inherits LarScript
        Protected Overrides Function Run(ByVal log As Text.StringBuilder) As Boolean
            Dim adv As HMDARAW.ucAdvancedSearch = Search._ucAdvancedSearch
            ' The form is looked up afresh on every call, so it is Nothing before the dialog opens
            ' and again after it closes. Stages 1 and 3 test exactly that.
            Dim tracts As HMDARAW.frmTractList = CType(ProgramRunner.FindForm("frmTractList"), HMDARAW.frmTractList)
            Select Case Stage
                Case 0
                    PickInstitution("00000123451")
                    Search.btnAdvanced.PerformClick()
                    ' Loan type 2 and amount 100 stay in force for both displays below. Combined
                    ' with tract 45.12 or NA, they leave only loans 0000001 and 0000005.
                    adv.cbxLoanType.SelectedValue = "2"
                    adv.txtLoanAmount.Text = "100"
                    ' "List..." opens the tract list dialog.
                    Return Later(Sub() adv.cbxTractOperator.SelectedItem = "List...")
                Case 1
                    ' Returns False until the tract list dialog has appeared, without touching its
                    ' controls.
                    If tracts Is Nothing Then Return False
                    ' 99999 lies outside 0 to 9999.99, so adding it brings up the range message
                    ' the test looks for. This click goes through Later, whereas the valid tract
                    ' in stage 2 is added directly.
                    tracts.txtTract.Text = "99999"
                    Return Later(AddressOf tracts.btnAdd.PerformClick)
                Case 2
                    ' A four-digit tract with two decimals is accepted, and NA is added by its own
                    ' button. The list therefore reads "0045.12,NA" when stage 3 logs it.
                    tracts.txtTract.Text = "0045.12"
                    tracts.btnAdd.PerformClick()
                    tracts.btnAddTractEqualsNA.PerformClick()
                    tracts.btnOK.PerformClick()
                Case 3
                    ' Returns False while the dialog is still open. Once OK has closed it, the
                    ' tract list box holds the chosen tracts.
                    If tracts IsNot Nothing Then Return False
                    log.AppendLine("TRACTS " & adv.txtTractList.Text)
                    Return Later(AddressOf Search.btnDisplayLAR.PerformClick)
                Case 4
                    ' Returns False until Displayed() reports the display done, then logs the
                    ' grid's sequences.
                    If Not Displayed() Then Return False
                    log.AppendLine("ROWS " & Sequences())
                    ' Switching the operator to "= NA" keeps loan type 2 and amount 100. The
                    ' institution's only NA-tract loan is type 1, so the next display finds
                    ' nothing.
                    Return Later(Sub() adv.cbxTractOperator.SelectedItem = "= NA")
                Case 5
                    Return Later(AddressOf Search.btnDisplayLAR.PerformClick)
                Case 6
                    ' No rows are expected, so this stage waits for the no-match message in the
                    ' log rather than for a finished display.
                    If Not log.ToString.Contains("did not find any matching records") Then Return False
                    ' The grid count after the empty search is logged, and the test asserts it is
                    ' 0.
                    log.AppendLine("NA ROWS " & Search.GetDataGridRecordCount)
                    Return Finish()
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub AdvancedCriteriaWithTractListAndNA()
        Dim dir As String = Nothing
        Dim log As String = LarScript.RunOnSample(GetType(AdvancedScript), dir)
        StringAssert.Contains("MESSAGE Please enter a census tract number from 0 to 9999.99.", log)
        StringAssert.Contains("TRACTS 0045.12,NA", log)
        ' Loan type 2, amount >= 100, tract 45.12 or NA.
        StringAssert.Contains("ROWS 0000001 0000005", log)
        ' The bank's only NA tract row is a loan of type 1.
        StringAssert.Contains("MESSAGE Your selection criteria did not find any matching records!", log)
        StringAssert.Contains("NA ROWS 0", log)
    End Sub

    ''' <summary>
    ''' Displays institution 0000024680 under the lowered limits the test passes. It then logs the
    ''' grid count together with the total and displayed labels.
    ''' </summary>
    Public Class WarningScript
        Inherits LarScript
        Protected Overrides Function Run(ByVal log As Text.StringBuilder) As Boolean
            Select Case Stage
                Case 0
                    ' 0000024680 followed by agency 7 gives the key 00000246807.
                    PickInstitution("00000246807")
                    Return Later(AddressOf Search.btnDisplayLAR.PerformClick)
                Case 1
                    If Not Displayed() Then Return False
                    ' The grid count and the displayed label both come out as 5 while the total
                    ' stays 7. That shows the display stops at the cap rather than the criteria
                    ' shrinking the rows.
                    log.AppendLine("ROWS " & Search.GetDataGridRecordCount & " | " & Search.lblTotalCount.Text & " | " & Search.lblRetrieved.Text)
                    Return Finish()
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub DisplayWarnsAndStopsAtMaxDisplayCount()
        Dim dir As String = Nothing
        Dim log As String
        Try
            ' The extra arguments 3 and 5 match the Warning and MaxDisplayCount settings that the
            ' Finally block puts back. With 7 rows the warning fires because 7 > 3, and the
            ' display stops after 5 rows.
            log = LarScript.RunOnSample(GetType(WarningScript), dir, "3", "5")
        Finally
            ' SetConfig writes HMDARAW.exe.config itself, and every later run reads that file. So
            ' the values are restored here even when the run throws.
            ProgramRunner.SetConfig("Warning", "5000")
            ProgramRunner.SetConfig("MaxDisplayCount", "50000")
        End Try
        StringAssert.Contains("MESSAGE You are about to display more than 3 LAR records.", log)
        StringAssert.Contains("ROWS 5 | Total Record Count: 7 | Records displayed: 5", log)
    End Sub

    ''' <summary>
    ''' Starts a display of institution 0000024680 and presses Cancel on the progress form as soon
    ''' as rows reach the grid. It then logs which rows were kept and the status.
    ''' </summary>
    Public Class CancelScript
        Inherits LarScript
        ''' <summary>
        ''' Set once Cancel has been pressed. The Invalidated handler stays attached for the rest of
        ''' the run, and this flag stops it from logging or clicking again on later repaints.
        ''' </summary>
        Private _cancelled As Boolean
        Protected Overrides Function Run(ByVal log As Text.StringBuilder) As Boolean
            Select Case Stage
                Case 0
                    PickInstitution("00000246807")
                    ' The user presses Cancel once the first disk's rows are in the grid.
                    AddHandler Search.dgLAR.Invalidated, Sub()
                                                             Dim progress As HMDARAW.frmProgress = CType(ProgramRunner.FindForm("frmProgress"), HMDARAW.frmProgress)
                                                             ' Skips repaints that come before the progress form
                                                             ' opens or before any row is in the grid. This way
                                                             ' Cancel lands after the first disk's rows arrive.
                                                             If _cancelled OrElse progress Is Nothing OrElse Search.GetDataGridRecordCount = 0 Then Return
                                                             _cancelled = True
                                                             log.AppendLine("PROGRESS " & progress.Text & ": " & progress.lblMessage.Text)
                                                             progress.btnCancel.PerformClick()
                                                         End Sub
                    Return Later(AddressOf Search.btnDisplayLAR.PerformClick)
                Case 1
                    If Not Displayed() Then Return False
                    ' Expected result: the three rows 0000021 to 0000023 from disk 1, and an
                    ' incomplete status.
                    log.AppendLine("ROWS " & Sequences() & " | " & Search.lblStatus.Text)
                    Return Finish()
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub DisplayShowsProgressAndStopsOnCancel()
        Dim dir As String = Nothing
        Dim log As String = LarScript.RunOnSample(GetType(CancelScript), dir)
        StringAssert.Contains("PROGRESS Retrieving LAR Data", log)
        ' Disk 1 (CA) is read first; the TX rows of disk 3 are not.
        StringAssert.Contains("ROWS 0000021 0000022 0000023 | Status: Processing Incomplete", log)
    End Sub

    ''' <summary>
    ''' Checks that the Loan Application Detail report follows the grid's current row: first for the
    ''' first row, then after the grid moves to the second row.
    ''' </summary>
    Public Class DetailScript
        Inherits LarScript
        Protected Overrides Function Run(ByVal log As Text.StringBuilder) As Boolean
            Select Case Stage
                Case 0
                    PickInstitution("00000123451")
                    Return Later(AddressOf Search.btnDisplayLAR.PerformClick)
                Case 1
                    If Not Displayed() Then Return False
                    ' Index 1 is the detail tab. With it shown, the report's sequence is compared
                    ' to the sequence of the first row.
                    Search.TabControlAdvLAR.SelectedIndex = 1
                    log.AppendLine("FIRST " & Search.LarRowCollection(0).sequence & " " & Detail())
                    ' The grid enters row 2 (the user moves down a row) while the detail tab shows.
                    Search.dgLAR_RowEnter(Search.dgLAR, New Syncfusion.Windows.Forms.Grid.GridRowEventArgs(2))
                    log.AppendLine("SECOND " & Search.LarRowCollection(1).sequence & " " & Detail())
                    ' True only when the viewer shows the very document object of the detail
                    ' report; Is compares references.
                    log.AppendLine("VIEWER " & (Search.rptViewer.Document Is Search._rptLoanDetail.Document).ToString)
                    Return Finish()
            End Select
            Return True
        End Function

        ''' <summary>The sequence shown by the Loan Application Detail report.</summary>
        Private Function Detail() As String
            ' Only the first page is searched, and the first line starting with "sequence:" wins.
            For Each line As String In Search._rptLoanDetail.Document.Pages(0).Lines
                ' "sequence:" is 9 characters long, so Substring(9) keeps what follows it. For
                ' example, "sequence: 0000003" gives "0000003" after Trim.
                If line.StartsWith("sequence:") Then Return line.Substring(9).Trim
            Next
            ' With no such line the result is empty, and an empty result can never match the seven
            ' digits the test's regex requires.
            Return ""
        End Function
    End Class

    <Test>
    Public Sub DetailTabShowsCurrentRow()
        Dim dir As String = Nothing
        Dim log As String = LarScript.RunOnSample(GetType(DetailScript), dir)
        ' The backreference \1 forces the report's sequence to equal the logged row sequence.
        StringAssert.IsMatch("FIRST (\d{7}) \1", log)
        StringAssert.IsMatch("SECOND (\d{7}) \1", log)
        StringAssert.Contains("VIEWER True", log)
    End Sub

    ''' <summary>
    ''' Exports institution 0000024680 twice. The first export runs with nothing displayed, so its
    ''' rows come from the disks; the second runs after a display, so its rows come from the grid.
    ''' </summary>
    Public Class ExportScript
        Inherits LarScript
        Protected Overrides Function Run(ByVal log As Text.StringBuilder) As Boolean
            Select Case Stage
                Case 0
                    PickInstitution("00000246807")
                    ' No rows on screen: the export reads the disks.
                    Return Later(AddressOf Search.btnExport.PerformClick)
                Case 1
                    ' GetCurrentDirectory returns the work folder that RunMain switched to, so the
                    ' file lands in the folder the test reads from.
                    Return JobScript.AnswerFileDialog(Path.Combine(Directory.GetCurrentDirectory, "disk.csv"))
                Case 2
                    ' The second argument is the number of exports completed so far: 1 here and 2
                    ' at stage 5. This matches the two completion messages the test counts.
                    If Not Exported(log, 1) Then Return False
                    Return Later(AddressOf Search.btnDisplayLAR.PerformClick)
                Case 3
                    If Not Displayed() Then Return False
                    Return Later(AddressOf Search.btnExport.PerformClick)
                Case 4
                    Return JobScript.AnswerFileDialog(Path.Combine(Directory.GetCurrentDirectory, "grid.txt"))
                Case 5
                    If Not Exported(log, 2) Then Return False
                    Return Finish()
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub ExportWritesCsvFromDisksAndTabsFromGrid()
        Dim dir As String = Nothing
        Dim log As String = LarScript.RunOnSample(GetType(ExportScript), dir)
        Dim csv As String() = File.ReadAllLines(Path.Combine(dir, "disk.csv"))
        Dim txt As String() = File.ReadAllLines(Path.Combine(dir, "grid.txt"))
        Assert.AreEqual(7, csv.Length)
        Assert.AreEqual(7, txt.Length)
        ' Each of the 7 lines must have 45 fields and start with year 2012, the respondent ID and
        ' agency 7.
        Assert.IsTrue(csv.All(Function(l) l.Split(","c).Length = 45 AndAlso l.StartsWith("2012,0000024680,7,")), csv(0))
        Assert.IsTrue(txt.All(Function(l) l.Split(CChar(vbTab)).Length = 45 AndAlso l.StartsWith("2012" & vbTab & "0000024680" & vbTab & "7" & vbTab)), txt(0))
        ' Both hold the same loans (the sequence is field 38).
        CollectionAssert.AreEquivalent(csv.Select(Function(l) l.Split(","c)(37)).ToArray, txt.Select(Function(l) l.Split(CChar(vbTab))(37)).ToArray)
        ' The NUMERIC(5,2) percentages keep their two decimals: loan 22 holds 12.5 and 95.4 (fields 40 and 42).
        Dim loan22 As String() = txt.Select(Function(l) l.Split(CChar(vbTab))).Single(Function(f) f(37) = "0000022")
        ' Indexes 39 and 41 are fields 40 and 42. The values 12.5 and 95.4 come out zero-padded as
        ' 012.50 and 095.40.
        CollectionAssert.AreEqual({"012.50", "095.40"}, {loan22(39), loan22(41)})
        StringAssert.Contains(",012.50,", csv.Single(Function(l) l.Split(","c)(37) = "0000022"))
        ' The free disk space is read, so nothing asks whether to go on without it.
        StringAssert.DoesNotContain("unable to determine the available disk space", log)
        ' Exactly two completion messages are expected: one for the disk export and one for the
        ' grid export.
        Assert.AreEqual(2, Regex.Matches(log, "MESSAGE Export of LAR records completed!").Count)
    End Sub

    ''' <summary>
    ''' Saves institution 0000024680 as a snapshot, resets the search and loads the snapshot back.
    ''' It then exports the snapshot under a loan-type filter that empties the grid, and finally
    ''' deletes it from the snapshot list.
    ''' </summary>
    Public Class SnapshotScript
        Inherits LarScript
        Protected Overrides Function Run(ByVal log As Text.StringBuilder) As Boolean
            ' Both forms are looked up afresh on each call, so each is Nothing while its form is
            ' not open. Stages 1, 4, 9 and 10 wait on that.
            Dim title As HMDARAW.frmNewSnapShot = CType(ProgramRunner.FindForm("frmNewSnapShot"), HMDARAW.frmNewSnapShot)
            Dim view As HMDARAW.frmViewSnapshot = CType(ProgramRunner.FindForm("frmViewSnapshot"), HMDARAW.frmViewSnapshot)
            Select Case Stage
                Case 0
                    PickInstitution("00000246807")
                    Return Later(AddressOf Search.btnSaveSnapshot.PerformClick)
                Case 1
                    If title Is Nothing Then Return False
                    title.txtTitle.Text = "Hometown loans"
                    title.btnOK.PerformClick()
                Case 2
                    Return JobScript.AnswerFileDialog(Path.Combine(Directory.GetCurrentDirectory, "hometown.sdf"))
                Case 3
                    ' Returns False until the snapshot label becomes visible, then logs the count
                    ' that was saved.
                    If Not Search.lblSnapShot.Visible Then Return False
                    log.AppendLine("SAVED " & Search.lblTotalCount.Text)
                    ' Resetting before the load means the institution and rows logged at stage 5
                    ' are those the snapshot brings back.
                    Search.btnReset.PerformClick()
                    Return Later(AddressOf Search.btnLoadSnapshot.PerformClick)
                Case 4
                    If view Is Nothing Then Return False
                    view.btnOK.PerformClick()
                Case 5
                    If Not Displayed() Then Return False
                    ' The snapshot should bring back all 7 sequences, 0000017 to 0000023, along
                    ' with the institution's ID and agency.
                    log.AppendLine("LOADED " & Search._ucSearch.cbxRID.Text & " " & Search._ucSearch.lblAgencyCode.Text & " | " & Sequences())
                    ' With loan type 2 the rows on screen go, so Export reads the snapshot.
                    Search.btnAdvanced.PerformClick()
                    Return Later(Sub() Search._ucAdvancedSearch.cbxLoanType.SelectedValue = "2")
                Case 6
                    ' Waits until the filter has emptied the grid, so the export that follows
                    ' cannot take its rows from the screen.
                    If Search.GetDataGridRecordCount > 0 Then Return False
                    Return Later(AddressOf Search.btnExport.PerformClick)
                Case 7
                    Return JobScript.AnswerFileDialog(Path.Combine(Directory.GetCurrentDirectory, "snapshot.dat"))
                Case 8
                    ' 5 of the 7 loans are type 2. The file therefore gets 5 lines of 125
                    ' characters each, with "2" at index 15.
                    If Not Exported(log, 1) Then Return False
                    Return Later(AddressOf Search.btnLoadSnapshot.PerformClick)
                Case 9
                    If view Is Nothing Then Return False
                    log.AppendLine("LISTED " & view.lbxSnapshots.Text)
                    ' The delete asks for confirmation, which is logged as a MESSAGE. Stage 10
                    ' then waits for the list form to close.
                    Return Later(AddressOf view.btnDelete.PerformClick)
                Case 10
                    If view IsNot Nothing Then Return False
                    Return Finish()
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub SnapshotSavedLoadedExportedAndDeleted()
        Dim dir As String = Nothing
        Dim log As String = LarScript.RunOnSample(GetType(SnapshotScript), dir)
        StringAssert.Contains("MESSAGE Snapshot completed!", log)
        StringAssert.Contains("SAVED Total Record Count: 7", log)
        StringAssert.Contains("LOADED 0000024680 7 | 0000017 0000018 0000019 0000020 0000021 0000022 0000023", log)
        Dim dat As String() = File.ReadAllLines(Path.Combine(dir, "snapshot.dat"))
        ' The five loans of type 2 (column 16), 125 characters each.
        Assert.AreEqual(5, dat.Length)
        ' Substring(15, 1) is the 16th character, which is column 16, the loan type.
        Assert.IsTrue(dat.All(Function(l) l.Length = 125 AndAlso l.Substring(15, 1) = "2"), dat(0))
        StringAssert.Contains("LISTED Hometown loans", log)
        StringAssert.Contains("MESSAGE Do you really want to delete the Hometown loans?", log)
        ' After the delete, neither the .sdf file named at save time nor snapshot.xml may remain.
        Assert.IsFalse(File.Exists(Path.Combine(dir, "hometown.sdf")))
        Assert.IsFalse(File.Exists(Path.Combine(dir, "snapshot.xml")))
    End Sub
End Class
