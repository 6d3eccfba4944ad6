' Shows one respondent's MSA/MD office rows in a grid and lets the user print or export them. The
' constructor keeps the respondent and agency keys, and the Load handler passes them to
' classDBManager.RetrieveMSAOffice. After that, the shared dvMSAOffice view feeds the row count,
' the report and the export. Export checks the file type and disk space, then writes one formatted
' line per row, checking blnProgressCancel before each one. Controls stay disabled while it runs,
' and the Finally block re-enables them.
#Region "MSAOffice Imports"
Imports System.IO
Imports System.Data.SqlServerCe

#End Region
Public Class frmMSAOffice
    Inherits System.Windows.Forms.Form

    Private _strRID As String = ""
    Private _strAgencyCode As String = ""
    ''' <summary>
    ''' Set to False at the start of each export and checked before every row. It is public through
    ''' blnProgressCancel so code that runs during Application.DoEvents can stop the loop.
    ''' </summary>
    Private _blnProgressCancel As Boolean


    Public Sub New(ByVal strRID As String, ByVal strAgencyCode As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _strRID = strRID
        _strAgencyCode = strAgencyCode
        ' Widths are set by column name after InitializeComponent, so the grid model must already
        ' exist. These are the same field names that BuildMSAOfficeRow reads.
        dgMSAOffice.Model.ColWidths("year") = 50
        dgMSAOffice.Model.ColWidths("agycd") = 60
        dgMSAOffice.Model.ColWidths("respid") = 95
        dgMSAOffice.Model.ColWidths("msa_code") = 65
        dgMSAOffice.Model.ColWidths("msa_name") = 200

    End Sub

    Public Property blnProgressCancel() As Boolean
        Get
            Return _blnProgressCancel
        End Get
        Set(ByVal Value As Boolean)
            _blnProgressCancel = Value
        End Set
    End Property
    Private Sub frmMSAOffice_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load

        Try

            Me.Text = intProductYear.ToString & " " & strAppName & " RAW DATA -- MSA/MD OFFICES"

            ' Everything after this reads dvMSAOffice, so this call is expected to fill it. If it
            ' throws, the error is logged and the form closes.
            classDBManager.RetrieveMSAOffice(_strRID, _strAgencyCode)

            lblNumberOffices.Text = "Number of Offices: " & dvMSAOffice.Count.ToString

            ' With no rows, export and print are disabled, and btnExport_Click also checks the
            ' count itself.
            If dvMSAOffice.Count < 1 Then
                btnExport.Enabled = False
                btnPrint.Enabled = False
            End If

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
            MessageBox.Show("Error Opening the MSA/MD Office window.", strAppTitle, _
                             MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
        End Try

    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnPrint.Click
        Try
            PrintActiveReport()

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)

        End Try
    End Sub
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' Read once and used three times: for the empty check, the disk estimate and the progress
        ' total.
        Dim intTotalRowsToProcess As Integer = dvMSAOffice.Count
        Dim intRowProcessed As Integer
        Dim lngDiskSpaceRequired As Long
        Dim lngTotalSpace As Long
        Dim lngFreeSpace As Long
        Dim strDrive As String = ""
        Dim strFileName As String = ""
        Dim strFormat As String = ""
        Dim sw As IO.StreamWriter = Nothing

        Try
            If intTotalRowsToProcess < 1 Then
                MessageBox.Show("There are no records to export", strAppTitle, _
                                 MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else
                SetControls(False)
            End If

            ' A result of -1 ends the export here, after SetControls(False), and the Finally block
            ' turns the controls back on.
            If classExport.OpenExportFile(strFileName) = -1 Then
                Exit Sub
            End If

            ' The format is taken from the last three characters of the path, so "C:\out\msa.csv"
            ' gives "CSV". The matching Select Case in BuildMSAOfficeRow expects exactly these
            ' upper-case values.
            strFormat = strFileName.Substring(strFileName.Length - 3, 3).ToUpper
            If strFormat <> "TXT" And strFormat <> "CSV" And strFormat <> "DAT" Then
                MessageBox.Show("Invalid file type.", strAppTitle, _
                                 MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Determine the amount of space on the HDD where the temp file is going to be created
            strDrive = strFileName.Substring(0, 2)

            ' The size estimate is 63 bytes per row divided by 1,000 and rounded up, so 1,000 rows
            ' needs 63 KB and 10 rows needs 1 KB. If GetDiskSpace throws, the user chooses whether
            ' to continue, and No exits before any file is touched.
            Try
                'Assume 63 of bytes of disk space is required to write the record. 
                lngDiskSpaceRequired = Convert.ToInt64(Math.Ceiling(intTotalRowsToProcess * 63 / 1000))
                GetDiskSpace(strDrive, lngTotalSpace, lngFreeSpace)
                If lngDiskSpaceRequired > lngFreeSpace Then
                    MessageBox.Show("There is not enough free disk space on drive '" & strDrive & _
                                    "'" & vbCr & vbCr & vbLf & _
                                    "Total Disk Space: " & _
                                    Format(lngTotalSpace, "0,000").ToString & _
                                    " kb" & vbCr & vbCr & vbLf & _
                                    "Available Free Disk Space: " & _
                                    Format(lngFreeSpace, "0,000").ToString & " kb" & _
                                    vbCr & vbCr & vbLf & _
                                    "Required Disk Space: " & Format(lngDiskSpaceRequired, "0,000") & _
                                    " kb", "Insufficient Disk Space", MessageBoxButtons.OK, _
                                     MessageBoxIcon.Error)
                    Exit Sub
                End If

            Catch ex As Exception
                classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, False)
                If MessageBox.Show(intProductYear & " Raw Data was unable to determine the available disk space.  " & _
                "The current operation requires " & lngDiskSpaceRequired.ToString & _
                " KB of disk space on drive " & strDrive & ".  Please verify that you have the " & _
                "required disk space before continuing. Do you want to continue?", _
                strAppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End Try

            ' Cleared before the progress bar opens, so a cancel left over from an earlier export
            ' cannot stop this one at the first row.
            _blnProgressCancel = False
            classLARUtility.OpenProgressBar(intTotalRowsToProcess, "MSA_OFFICE", "Exporting MSA/MD Office Data")
            classReferenceManager._frmProgress.Progress(0, "Exporting record 0 of " & intTotalRowsToProcess.ToString)

            ' An existing file is removed first, and a -1 result ends the export. The Finally
            ' block still disposes the progress form that was just opened.
            If classExport.DeleteExportFile(strFileName) = -1 Then
                Exit Sub
            End If

            ' File.CreateText writes UTF-8 text and replaces any file at that path.
            sw = IO.File.CreateText(strFileName)
            classReferenceManager._frmProgress.EstimateTime(0)

            For Each drv As DataRowView In dvMSAOffice


                If _blnProgressCancel = True Then
                    Exit For
                End If

                sw.WriteLine(BuildMSAOfficeRow(strFormat, drv))

                intRowProcessed += 1

                ' Progress, the time estimate and DoEvents run only every 100 rows, so 250 rows
                ' update at 100 and 200. The cancel flag can only change during these DoEvents
                ' calls.
                If intRowProcessed Mod 100 = 0 Then
                    classReferenceManager._frmProgress.Progress(intRowProcessed, "Exporting record " & _
                    intRowProcessed.ToString & " of " & intTotalRowsToProcess.ToString)
                    classReferenceManager._frmProgress.EstimateTime(intRowProcessed)
                    Application.DoEvents()
                End If

            Next

            ' The writer is closed before the outcome is handled, so a cancelled file is no longer
            ' held open when DeleteExportFile removes it.
            sw.Close()
            classReferenceManager._frmProgress.Close()

            ' On cancel, the partial file is deleted so no incomplete export stays on disk.
            If Me.blnProgressCancel = False Then
                MessageBox.Show("Export of MSA/MD Office records completed!", strAppTitle)

            Else
                MessageBox.Show("Export of MSA/MD Office records cancelled!", strAppTitle, _
                                 MessageBoxButtons.OK, MessageBoxIcon.Error)
                classExport.DeleteExportFile(strFileName)

            End If

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)

        Finally
            ' This runs on every exit from the Try, including each Exit Sub above, so the controls
            ' are always re-enabled and the progress form released.
            If sw IsNot Nothing Then
                sw.Close()
            End If
            SetControls(True)
            If classReferenceManager._frmProgress IsNot Nothing Then
                classReferenceManager._frmProgress.Dispose()
                classReferenceManager._frmProgress = Nothing
            End If
            classReferenceManager._frmMSAOffice.Activate()
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Moves the current cell to column 0 whenever a cell activates, so the cursor always sits on
    ''' the first column.
    ''' </summary>
    Private Sub dgMSAOffice_CurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles dgMSAOffice.CurrentCellActivating
        e.ColIndex = 0
    End Sub

    ''' <summary>
    ''' Uses the same column 0 rule during cell moves, so keyboard navigation moves between rows
    ''' only.
    ''' </summary>
    Private Sub dgMSAOffice_CurrentCellMoving(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovingEventArgs) Handles dgMSAOffice.CurrentCellMoving
        e.ColIndex = 0
    End Sub

    ''' <summary>
    ''' Tab and Shift-Tab leave the grid for the next or previous control instead of stepping through cells.
    ''' </summary>
    Private Sub dgMSAOffice_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgMSAOffice.KeyDown
        ' Not e.Shift makes the move go forward without Shift and backward with it. Setting
        ' Handled stops the grid from also moving its own cell.
        If e.KeyCode = Keys.Tab Then
            Me.SelectNextControl(dgMSAOffice, Not e.Shift, True, True, True)
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' The grid and all three buttons are switched together. During an export this blocks a second
    ''' export, a print or a close while DoEvents is pumping messages.
    ''' </summary>
    Private Sub SetControls(ByVal blnSwitch As Boolean)
        dgMSAOffice.Enabled = blnSwitch
        btnPrint.Enabled = blnSwitch
        btnExport.Enabled = blnSwitch
        btnClose.Enabled = blnSwitch
    End Sub
    ''' <summary>
    ''' Binds the report to dvMSAOffice and calls Run to lay out the pages before printing to
    ''' DefaultPrinterName. Exceptions go back to btnPrint_Click, which logs them.
    ''' </summary>
    Private Sub PrintActiveReport()
        Try
            Dim rptDocument As New rptMSAOffice
            ' Bind the report to the table.
            rptDocument.DataSource = dvMSAOffice

            ' Run the report to parse through the data
            rptDocument.Run()

            ' Set the Printer
            rptDocument.Document.Name = "MSA/MD Offices"
            rptDocument.Document.Printer.Reinitialize()
            rptDocument.Document.Printer.PrinterName = DefaultPrinterName

            ' Print the report
            rptDocument.Document.Print(True, True)

        Catch ex As Exception
            Throw (ex)

        End Try
    End Sub

    ''' <summary>
    ''' Builds one output line in the chosen format. TXT joins the fields with tabs. CSV wraps only
    ''' the name in quotes, so a comma inside the name stays in one field. DAT is fixed width: each
    ''' value is followed by FillStringWithSpaces(width minus length), with widths 1, 10, 5 and 50.
    ''' For example, respid "12345" passes 10 - 5 = 5.
    ''' </summary>
    Private Function BuildMSAOfficeRow(ByVal strFileType As String, _
ByVal drv As DataRowView) As String
        Dim strRowValue As String = ""
        Dim intyear As Integer
        Dim stragency As String
        Dim strrespid As String
        Dim strmsa_code As String
        Dim strmsa_name As String
        Dim stryear As String

        ' The year is padded to four digits, so 5 becomes "0005". A null year makes
        ' Convert.ToInt32 throw, and the export's Catch logs it. Convert.ToString turns a DBNull
        ' text field into an empty string.
        intyear = Convert.ToInt32(drv("year"))
        stryear = intyear.ToString("0000")
        stragency = Convert.ToString(drv("agycd"))
        strrespid = Convert.ToString(drv("respid"))
        strmsa_code = Convert.ToString(drv("msa_code"))
        strmsa_name = Convert.ToString(drv("msa_name"))

        Select Case strFileType
            Case Is = "TXT"
                strRowValue = stryear & vbTab & stragency & vbTab & strrespid & vbTab & strmsa_code & vbTab & strmsa_name
            Case Is = "CSV"
                strRowValue = stryear & "," & stragency & "," & strrespid & "," & strmsa_code & ",""" & strmsa_name & """"
            Case Is = "DAT"
                strRowValue = stryear & stragency & FillStringWithSpaces(1 - stragency.Length) & _
               strrespid & FillStringWithSpaces(10 - strrespid.Length) & _
                                strmsa_code & FillStringWithSpaces(5 - strmsa_code.Length) & _
                                strmsa_name & FillStringWithSpaces(50 - strmsa_name.Length)

        End Select

        ' Every field is upper-cased, the name included. Any type other than the three above
        ' returns an empty string.
        Return strRowValue.ToUpper

    End Function
End Class
