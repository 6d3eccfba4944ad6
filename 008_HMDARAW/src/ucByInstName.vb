''' <summary>
''' Drives the institution search fields on the search form. Typing a name or respondent ID jumps
''' the form's grid to a matching row. Focusing a box or the agency list re-sorts the form's shared
''' view by that column and refreshes the institution detail. Under HMDA an agency list is built and
''' shown; otherwise a fixed label replaces it. Text the form flags is cleaned by removing quotes,
''' brackets and comment markers.
''' </summary>
Public Class ucByInstName

    Private Sub ucByInstName_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'We only allow users to search HMDA for the agency code.
        'PMIC presents a static agency code.
        If strAppName = "HMDA" Then
            lblAgency8.Visible = False
            cbxAgencyCode.Visible = True
            LoadAgencyValues()
        Else
            lblAgency8.Visible = True
            cbxAgencyCode.Visible = False
        End If

    End Sub

#Region " AGENCY SEARCH "

    ''' <summary>
    ''' Builds an in-memory table of agency codes and labels and binds it to the list, replacing any
    ''' earlier table on each load.
    ''' </summary>
    Private Sub LoadAgencyValues()

        Dim dt As New DataTable

        dt.Columns.Add("code", Type.GetType("System.String"))
        dt.Columns.Add("description", Type.GetType("System.String"))

        ' The "0" row is added first so it heads the list; the codes skip numbers, so selections
        ' must read the bound value rather than the list index.
        dt.Rows.Add(BuildNewRow(dt.NewRow, "0", "0 - ALL"))
        dt.Rows.Add(BuildNewRow(dt.NewRow, "1", "1 - OCC"))
        dt.Rows.Add(BuildNewRow(dt.NewRow, "2", "2 - FRS"))
        dt.Rows.Add(BuildNewRow(dt.NewRow, "3", "3 - FDIC"))
        dt.Rows.Add(BuildNewRow(dt.NewRow, "5", "5 - NCUA"))
        dt.Rows.Add(BuildNewRow(dt.NewRow, "7", "7 - HUD"))
        dt.Rows.Add(BuildNewRow(dt.NewRow, "9", "9 - CFPB"))

        cbxAgencyCode.ValueMember = "code"
        cbxAgencyCode.DisplayMember = "description"
        cbxAgencyCode.DataSource = dt

    End Sub

    ''' <summary>
    ''' Fills the first two columns of a row from the same table's NewRow without adding it, so
    ''' argument order must match the column order.
    ''' </summary>
    Private Function BuildNewRow(ByVal drowTemp As DataRow, ByVal strCode As String, _
                                  ByVal strDescription As String) As DataRow


        drowTemp.Item(0) = strCode
        drowTemp.Item(1) = strDescription

        Return drowTemp

    End Function

    'Refresh the grid when the control gets the focus.
    Private Sub cbxAgencyCode_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxAgencyCode.GotFocus
        ' Sorting happens before the refresh so the detail follows the new agency order.
        classReferenceManager._frmTSSearch.dvPanelTS1.Sort = "agycd ASC"
        classReferenceManager._frmTSSearch.RefreshInstDetail()
    End Sub

#End Region

#Region " INST NAME SEARCH "

    'KeyUp event is used to find records in the data grid.
    'As the user types in a character, the ts grid is being searched using 
    'ts_name as the search string.
    Private Sub txtInstName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtInstName.KeyUp

        ' When the form's check flags the text, the box is rewritten with the cleaned text and no
        ' grid search runs on that keystroke.
        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtInstName.Text, "Institution Name", True) = True Then
            txtInstName.Text = StripOutQuotes(txtInstName.Text)
            Exit Sub
        End If

        'Search the data grid using the institution name as the string.
        classReferenceManager._frmTSSearch.FindRowInDataGrid("ts_name", txtInstName.Text)

    End Sub

    Private Sub txtRID_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRID.KeyUp

        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtRID.Text, "Respondent ID", True) = True Then
            txtRID.Text = StripOutQuotes(txtRID.Text)
            Exit Sub
        End If

        'Search the data grid using the respondent ID as the string.
        classReferenceManager._frmTSSearch.FindRowInDataGrid("respid", txtRID.Text)
    End Sub

    Private Function StripOutQuotes(ByVal strValue As String) As String

        Dim index As Integer = strValue.IndexOf(Chr(34))
        While index >= 0
            strValue = strValue.Remove(index, 1)
            index = strValue.IndexOf(Chr(34))
        End While

        index = strValue.IndexOf(Chr(39))
        While index >= 0
            strValue = strValue.Remove(index, 1)
            index = strValue.IndexOf(Chr(39))
        End While

        index = strValue.IndexOf(Chr(91))
        While index >= 0
            strValue = strValue.Remove(index, 1)
            index = strValue.IndexOf(Chr(91))
        End While

        index = strValue.IndexOf(Chr(93))
        While index >= 0
            strValue = strValue.Remove(index, 1)
            index = strValue.IndexOf(Chr(93))
        End While

        index = strValue.IndexOf(Chr(47) + Chr(42))
        While index >= 0
            strValue = strValue.Remove(index, 2)
            index = strValue.IndexOf(Chr(47) + Chr(42))
        End While

        index = strValue.IndexOf(Chr(42) + Chr(47))
        While index >= 0
            strValue = strValue.Remove(index, 2)
            index = strValue.IndexOf(Chr(42) + Chr(47))
        End While

        Return strValue

    End Function

    Private Sub txtInstName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInstName.GotFocus

        ' Under PMIC focus does nothing, and flagged text skips the re-sort without being cleaned,
        ' unlike KeyUp.
        If strAppName = "PMIC" Then Exit Sub

        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtInstName.Text, "Institution Name", False) = True Then Exit Sub

        ' With an empty grid, the sort, search and refresh are skipped, so the previous order
        ' stays.
        If classReferenceManager._frmTSSearch.GetDataGridRecordCount > 0 Then
            'sort in name order
            classReferenceManager._frmTSSearch.dvPanelTS1.Sort = "ts_name ASC"
            classReferenceManager._frmTSSearch.FindRowInDataGrid("ts_name", txtInstName.Text)
            classReferenceManager._frmTSSearch.RefreshInstDetail()
        End If


    End Sub

    Private Sub txtRID_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRID.GotFocus

        If strAppName = "PMIC" Then Exit Sub

        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtRID.Text, "Respondent ID", False) = True Then Exit Sub

        If classReferenceManager._frmTSSearch.GetDataGridRecordCount > 0 Then
            'sort in respondent ID order
            classReferenceManager._frmTSSearch.dvPanelTS1.Sort = "respid ASC"
            classReferenceManager._frmTSSearch.FindRowInDataGrid("respid", txtRID.Text)
            classReferenceManager._frmTSSearch.RefreshInstDetail()
        End If

    End Sub
#End Region

End Class
