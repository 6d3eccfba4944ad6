''' <summary>The Utils menu: exports of institutions, LAR databases, MSA/MD offices and descriptions, LAR by agency.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class UtilsTests

    ''' <summary>Clicks each menu item of Items in turn, saves to the file of Files, and waits for its closing message.</summary>
    Public MustInherit Class Exports
        Inherits JobScript
        ''' <summary>
        ''' Items and Files are paired by position, so both must return arrays of the same length in
        ''' the same order.
        ''' </summary>
        Protected MustOverride Function Items(ByVal frame As HMDARAW.frmFrame) As MenuItem()
        Protected MustOverride Function Files() As String()
        ''' <summary>
        ''' Stage encodes both the item and its step: i = Stage \ 3 and the step is Stage Mod 3; for
        ''' example Stage 7 gives i = 2 and step 1, which answers the save dialog with Files(2),
        ''' lar3.dat in AllExports; how Stage moves on is left to JobScript.
        ''' </summary>
        Protected Overrides Function Run(ByVal frame As HMDARAW.frmFrame, ByVal log As Text.StringBuilder) As Boolean
            Dim i As Integer = Stage \ 3
            ' Once Stage reaches three times the item count, 18 for six items, the job finishes.
            If i = Items(frame).Length Then Return Finish(frame)
            Select Case Stage Mod 3
                Case 0
                    ' Cleared before each click so the "completed!" check cannot match the message
                    ' left by the previous export.
                    LastMessage = ""
                    ClickMenu(frame, Items(frame)(i))
                Case 1
                    Return AnswerFileDialog(Files(i))
                Case 2
                    Return LastMessage.Contains("completed!")
            End Select
            ' Reached only from step 0, so the click itself always returns True.
            Return True
        End Function
    End Class

    Public Class AllExports
        Inherits Exports
        Protected Overrides Function Items(ByVal frame As HMDARAW.frmFrame) As MenuItem()
            ' Paired by position with Files below, for example MenuItemCD3 with lar3.dat and
            ' MenuItemAgency7 with agency7.txt.
            Return {frame.MenuItemExportAllInstRecords, frame.MenuItemCD1, frame.MenuItemCD3, frame.MenuItemExportAllMSAOffices, frame.MenuItemExportAllMSADescr, frame.MenuItemAgency7}
        End Function
        Protected Overrides Function Files() As String()
            Return {"inst.txt", "lar1.csv", "lar3.dat", "offices.dat", "msas.csv", "agency7.txt"}
        End Function
    End Class

    <Test>
    Public Sub EachUtilsExportWritesItsFile()
        Dim dir As String = Nothing
        ' dir starts as Nothing and is read afterwards, so the test relies on RunJob filling it
        ' with the folder the exports went to.
        Dim log As String = InstitutionTests.RunJob(GetType(AllExports), dir)
        StringAssert.Contains("You are about to export 4 TS records.", log)
        Dim inst As String() = File.ReadAllLines(Path.Combine(dir, "inst.txt"))
        Assert.AreEqual(4, inst.Length)
        StringAssert.StartsWith("2012" & vbTab & "0000012345" & vbTab & "1" & vbTab & "54-1234567" & vbTab & "FIRST NATIONAL BANK", inst(0))
        ' Database 1 holds California (9 rows) and Illinois (3), database 3 Texas (8) and Virginia (9).
        Assert.AreEqual(12, File.ReadAllLines(Path.Combine(dir, "lar1.csv")).Length)
        Dim lar3 As String() = File.ReadAllLines(Path.Combine(dir, "lar3.dat"))
        Assert.AreEqual(17, lar3.Length)
        ' Every line of the DAT export has the same length, so exactly one distinct length is
        ' expected.
        Assert.AreEqual(1, lar3.Select(Function(l) l.Length).Distinct.Count)
        ' Exactly one office line mentions 16974, and it is fixed width: year, "2", a
        ' ten-character number, the five-digit code and the name padded to 50.
        Assert.AreEqual({"2012" & "2" & "0000013579" & "16974" & "CHICAGO-JOLIET-NAPERVILLE, IL".PadRight(50)}, File.ReadAllLines(Path.Combine(dir, "offices.dat")).Where(Function(l) l.Contains("16974")).ToArray)
        Assert.AreEqual(4, File.ReadAllLines(Path.Combine(dir, "offices.dat")).Length)
        Assert.AreEqual(5, File.ReadAllLines(Path.Combine(dir, "msas.csv")).Length)
        ' The name holds a comma, so the CSV must quote it.
        StringAssert.Contains("""FRESNO, CA""", File.ReadAllText(Path.Combine(dir, "msas.csv")))
        Assert.AreEqual(7, File.ReadAllLines(Path.Combine(dir, "agency7.txt")).Length)
        StringAssert.DoesNotContain("ERROR", log)
    End Sub

    ''' <summary>LAR by agency for each HMDA agency, in the three formats.</summary>
    Public Class AgencyExports
        Inherits Exports
        Protected Overrides Function Items(ByVal frame As HMDARAW.frmFrame) As MenuItem()
            Dim all As New List(Of MenuItem)
            For Each m As MenuItem In {frame.MenuItemAgency1, frame.MenuItemAgency2, frame.MenuItemAgency3, frame.MenuItemAgency5, frame.MenuItemAgency7, frame.MenuItemAgency9}
                ' Each item is clicked three times in a row; the item is the same each time, so
                ' only the file name answered in the dialog differs between the three.
                all.AddRange({m, m, m})
            Next
            Return all.ToArray
        End Function
        Protected Overrides Function Files() As String()
            ' The agency is the outer loop and the extension the inner one, giving agency1.txt,
            ' agency1.csv, agency1.dat, agency2.txt and so on, which matches the triples in Items.
            Return (From a In {1, 2, 3, 5, 7, 9} From t In {"txt", "csv", "dat"} Select "agency" & a & "." & t).ToArray
        End Function
    End Class

    <Test>
    Public Sub AgencyExportsHoldOnlyThatAgencyInEachLayout()
        Dim dir As String = Nothing
        Dim log As String = InstitutionTests.RunJob(GetType(AgencyExports), dir)
        ' The counts add up to 29, the 9 + 3 + 8 + 9 rows of the two databases; agencies 5 and 9
        ' must still get three empty files, since ReadAllLines throws when a file is missing.
        Dim counts As New Dictionary(Of Integer, Integer) From {{1, 10}, {2, 6}, {3, 6}, {5, 0}, {7, 7}, {9, 0}}
        For Each a As Integer In counts.Keys
            Dim txt As String() = File.ReadAllLines(Path.Combine(dir, "agency" & a & ".txt"))
            Dim csv As String() = File.ReadAllLines(Path.Combine(dir, "agency" & a & ".csv"))
            Dim dat As String() = File.ReadAllLines(Path.Combine(dir, "agency" & a & ".dat"))
            ' The three counts are compared as one array so that a failure names the agency.
            Assert.AreEqual({counts(a), counts(a), counts(a)}, {txt.Length, csv.Length, dat.Length}, "agency " & a)
            ' The agency is the third field of TXT and CSV and the 15th character of DAT.
            Assert.IsTrue(txt.All(Function(l) l.Split(ControlChars.Tab).Length = 45 AndAlso l.Split(ControlChars.Tab)(2) = CStr(a)), "agency " & a)
            Assert.IsTrue(csv.All(Function(l) l.Split(","c)(2).Trim(""""c) = CStr(a)), "agency " & a)
            ' For an empty file All returns True without running the lambda, so dat(0) is never
            ' read.
            Assert.IsTrue(dat.All(Function(l) l.Length = dat(0).Length AndAlso l.Substring(14, 1) = CStr(a)), "agency " & a)
        Next
        StringAssert.DoesNotContain("ERROR", log)
    End Sub
End Class
