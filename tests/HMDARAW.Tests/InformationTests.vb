''' <summary>The Information screen (9 report tabs), printing the current screen and print setup.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class InformationTests

    ''' <summary>The first page of a viewer's document, as text.</summary>
    Public Shared Function PageText(ByVal viewer As DataDynamics.ActiveReports.Viewer.Viewer) As String
        ' Only page 0 is read, so a viewer whose document has no pages yet would throw here;
        ' EachTab selects each viewer's tab before calling this.
        Dim page As DataDynamics.ActiveReports.Document.Page = viewer.Document.Pages(0)
        ' Trimmed lines joined with " | " keep a whole page on one log line, so the test can split
        ' RunJob's log on line breaks and get one entry per PageText call.
        Return page.Title & ": " & String.Join(" | ", page.Lines.Select(Function(l) l.Trim))
    End Function

    ''' <summary>Opens Information from the toolbar, shows each tab, then picks a state in the MSA/MD and county tabs.</summary>
    Public Class EachTab
        Inherits JobScript
        Protected Overrides Function Run(ByVal frame As HMDARAW.frmFrame, ByVal log As Text.StringBuilder) As Boolean
            Dim info As HMDARAW.frmInformation = HMDARAW.classReferenceManager._frmInformation
            ' Stage 0 only posts the toolbar click; stage 1 returns False until the Information
            ' form exists and is visible, so it is retried on later ticks.
            Select Case Stage
                Case 0
                    ClickToolButton(frame, HMDARAW.eToolBarButtonsForTheProject.Information)
                Case 1
                    If info Is Nothing OrElse Not info.Visible Then Return False
                    ' The array follows the tab order, so index i both selects tab i and names the
                    ' viewer logged for it; the test's log(0) to log(8) rely on this order.
                    Dim viewers As DataDynamics.ActiveReports.Viewer.Viewer() = {info.rptViewerInstitutionFormat, info.rptViewerLARFormat, info.rptViewerMSAOffice, _
                        info.rptViewerCodeSheet, info.rptViewerDisks, info.rptViewerInstitutions, info.rptViewerMSAs, info.rptViewerStates, info.rptViewerCounties}
                    For i As Integer = 0 To 8
                        info.TabControlInformation.SelectedIndex = i
                        log.AppendLine(PageText(viewers(i)))
                    Next
                    ' FindString gives the index of the first item starting with "51" (Virginia,
                    ' per the test), and setting SelectedIndex is what refreshes the counties
                    ' report; with no match it returns -1 and clears the selection.
                    info.cbxStateForCounty.SelectedIndex = info.cbxStateForCounty.FindString("51")
                    log.AppendLine(PageText(info.rptViewerCounties))
                    ' Index 6 is the MSA/MD tab in the array's order; it is brought back to front
                    ' before its state list is changed.
                    info.TabControlInformation.SelectedIndex = 6
                    info.cbxStateForMSA.SelectedIndex = info.cbxStateForMSA.FindString("06")
                    log.AppendLine(PageText(info.rptViewerMSAs))
                    ' Finish returns False while other forms are still open, which keeps this
                    ' stage repeating until the frame itself is closed.
                    Return Finish(frame)
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub EachTabShowsItsReportAndStatesRefreshTheirs()
        ' RemoveEmptyEntries drops the empty entry after the last line break, so the count is
        ' exactly the logged pages: nine tabs plus the county and MSA/MD refreshes make 11, with
        ' no MESSAGE lines expected.
        Dim log As String() = InstitutionTests.RunJob(GetType(EachTab)).Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.AreEqual(11, log.Length, String.Join(Environment.NewLine, log))
        StringAssert.StartsWith("Institution Record Format: ", log(0))
        StringAssert.Contains("Record length: 320", log(0))
        StringAssert.StartsWith("LAR Record Format: ", log(1))
        ' Entry 2 comes from rptViewerMSAOffice, the third viewer in the array.
        StringAssert.Contains("Record length: 70", log(2))
        StringAssert.Contains("1 - Conventional Loans", log(3))
        StringAssert.Contains("CA-CALIFORNIA", log(4))
        StringAssert.Contains("VALLEY SAVINGS BANK", log(5))
        StringAssert.Contains("RICHMOND, VA", log(6))
        StringAssert.Contains("VIRGINIA", log(7))
        StringAssert.Contains("COOK COUNTY", log(8))
        ' Virginia's counties, then California's MSA/MDs only.
        StringAssert.Contains("HENRICO COUNTY", log(9))
        ' The negative check shows the state choice replaces the list rather than adding to it.
        StringAssert.DoesNotContain("COOK COUNTY", log(9))
        StringAssert.Contains("FRESNO, CA", log(10))
        StringAssert.DoesNotContain("RICHMOND, VA", log(10))
    End Sub

    ''' <summary>File > Print on the Information screen (a print dialog with no printer), then File > Print Setup and OK.</summary>
    Public Class PrintAndSetup
        Inherits JobScript
        Protected Overrides Function Run(ByVal frame As HMDARAW.frmFrame, ByVal log As Text.StringBuilder) As Boolean
            Select Case Stage
                Case 0
                    ' Print is expected to be enabled only once the Information screen is up, so
                    ' stage 1 waits on menuitemPrint.Enabled.
                    ClickMenu(frame, frame.MenuItemInformation)
                Case 1
                    If Not frame.menuitemPrint.Enabled Then Return False
                    ' Records toolbar button 3's visibility next to the enabled menu item; the
                    ' test expects True.
                    log.AppendLine("PRINT ENABLED " & frame.ToolBarRawData.Buttons(3).Visible)
                    ClickMenu(frame, frame.menuitemPrint)
                Case 2
                    ' Retried until the print dialog is open, then answered OK; the no-printer
                    ' message that follows is answered by Tick, which stores it in LastMessage.
                    Return AnswerPrintDialog()
                Case 3
                    ' LastMessage starts empty and is set only when a message box is answered, so
                    ' this waits for the no-printer message before opening Print Setup.
                    If LastMessage = "" Then Return False
                    ClickMenu(frame, frame.MenuItemPrintSetup)
                Case 4
                    ' The window is looked up by the name "Form" and confirmed by its caption,
                    ' since another form could have the same name.
                    Dim setup As Form = ProgramRunner.FindForm("Form")
                    If setup Is Nothing OrElse setup.Text <> "Printer Setup" Then Return False
                    ' Controls(0) must be the printer list control; if it is not, the cast throws
                    ' and Tick's catch logs ERROR and ends the run.
                    Dim printers As HMDARAW.ucPrinters = CType(setup.Controls(0), HMDARAW.ucPrinters)
                    log.AppendLine("PRINTERS " & printers.lsbPrinters.Items.Count)
                    ClickLater(printers.btnOK)
                Case 5
                    ' Waits until no form named "Form" remains, meaning the setup window has
                    ' closed after OK and its message box was answered.
                    If ProgramRunner.FindForm("Form") IsNot Nothing Then Return False
                    Return Finish(frame)
            End Select
            Return True
        End Function
    End Class

    <Test>
    Public Sub PrintShowsNoPrinterMessageAndSetupClosesWithItsMessage()
        Dim log As String = InstitutionTests.RunJob(GetType(PrintAndSetup))
        StringAssert.Contains("PRINT ENABLED True", log)
        StringAssert.Contains("No printers are installed.", log)
        StringAssert.Contains("PRINTERS 0", log)
        ' With no printer listed, OK reports the empty selection in the control's own message box.
        StringAssert.Contains("Index of out range", log)
        ' Tick logs any exception from Run with ERROR, so this catches failures even when the run
        ' still ends normally.
        StringAssert.DoesNotContain("ERROR", log)
    End Sub
End Class
