' Shows a rotating tip-of-the-day dialog whose tips come from a fixed text array filled on load.
' When the application name is HMDA, an extra leading tip about 2011 agency changes is added and
' the cycle length becomes eight instead of seven. Load shows the first tip by calling the
' next-tip handler directly, and each later click advances through the tips and wraps back to the
' first. The do-not-show checkbox mirrors the shared strTips setting: it is read on load and
' written back on closing.
Option Explicit On

Public Class frmTips
    Dim intMaxTip As Integer
    ''' <summary>
    ''' One-based position of the next tip to show; the array index is one less.
    ''' </summary>
    Dim intCurrentTip As Integer = 1
    ''' <summary>
    ''' Ten slots (0 to 9), of which at most eight are filled.
    ''' </summary>
    Dim strTipText(9) As String

    Private Sub frmTips_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intCntr As Integer = 0
        intTip = 1
        Try
            ' Any value other than YES in any case, including blank, checks the box.
            If strTips.ToUpper = "YES" Then
                chkDoNotShowTips.Checked = False
            Else
                chkDoNotShowTips.Checked = True
            End If
            ' For HMDA the agency tip takes index 0, so the seven general tips shift to indexes 1
            ' to 7 instead of 0 to 6.
            If strAppName.ToUpper = "HMDA" Then
                strTipText(intCntr) = "Effective for 2011 the Consumer Financial Protection Bureau (CFPB) has been added as a new agency and the Office of Thrift Supervision (OTS) has ceased operations. See the HELP file for details."
                intCntr += 1
                intMaxTip = 8
            Else
                intMaxTip = 7
            End If
            strTipText(intCntr) = "You can export data without displaying LAR records? Simply click on the 'Export' button rather than the 'Display LAR' button."
            intCntr += 1
            strTipText(intCntr) = "You must select at least one primary search criteria in order to do an Advanced search?"
            intCntr += 1
            strTipText(intCntr) = "An Advanced search feature exists to allow you to further define your search criteria?"
            intCntr += 1
            strTipText(intCntr) = "You can view the MSA/MDs where the institution has a home office or branch from the Institution Search screen?"
            intCntr += 1
            strTipText(intCntr) = "The Loan Application Detail tab displays the selected LAR record in a friendlier format?"
            intCntr += 1
            strTipText(intCntr) = "You can export data in three different file formats: tab delimited, comma delimited, or fixed width?"
            intCntr += 1
            strTipText(intCntr) = "There is a snapshot feature which allows you to save data you  retrieve, so subsequent searches on the data can be done faster?"
            ' The handler ignores sender and e, so Nothing is accepted; this shows tip 1 and
            ' leaves intCurrentTip at 2.
            Call btnNextTip_Click(Nothing, Nothing)

        Catch exError As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", exError, True)
        End Try
    End Sub

    Private Sub frmTips_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' The setting is stored inverted: a checked box saves NO.
            If chkDoNotShowTips.Checked Then
                strTips = "NO"
            Else
                strTips = "YES"
            End If
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnNextTip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextTip.Click
        Try
            ' Reset to the defaults on every click so the link and heading set for the HMDA first
            ' tip do not carry over to later tips.
            lnklblHelp.Enabled = False
            lnklblHelp.Visible = False
            Me.Text = "Tip of the Day"
            Label1.Visible = True
            If intCurrentTip = 1 And strAppName.ToUpper = "HMDA" Then
                lnklblHelp.Enabled = True
                lnklblHelp.Visible = True
                Me.Text = "Changes Effective in 2011"
                Label1.Visible = False
            End If
            lblTipText.Text = strTipText(intCurrentTip - 1)
            intCurrentTip += 1
            ' With HMDA and a max of 8, showing tip 8 raises the counter to 9, which resets it to
            ' 1, so the agency tip shows again next.
            If intCurrentTip > intMaxTip Then
                intCurrentTip = 1
            End If
        Catch exError As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", exError, True)
        End Try
    End Sub

    Private Sub lnklblHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblHelp.LinkClicked
        Try
            Dim strFileName As String
            If strAppDir = "" Then
                strFileName = strAppName + "raw.chm"
            Else
                ' A backslash is added only when strAppDir lacks one, so with app name HMDA,
                ' D:\App becomes D:\App\HMDAraw.chm.
                If strAppDir.Substring(strAppDir.Length - 1, 1) = "\" Then
                    strFileName = strAppDir + strAppName + "raw.chm"
                Else
                    strFileName = strAppDir + "\" + strAppName + "raw.chm"
                End If
            End If
            Help.ShowHelp(Me, strFileName, HelpNavigator.Topic, "New_Changes_Effective_in_2011.htm")
        Catch exError As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", exError, True)
        End Try
    End Sub
End Class
