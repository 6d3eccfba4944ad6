' Three text boxes (respondent RSSD, top holder name and top holder RSSD) drive searches in the
' shared _frmTSSearch form, which is reached through classReferenceManager. On each key release,
' the box's text is checked with CheckInvalidCharacters. If the check returns -1, the text is run
' through StripOutQuotes and no search happens. Otherwise FindRowInDataGrid looks for a row in the
' column that matches the box. On focus, unless the app name is "PMIC", the check is repeated with
' a False flag, and a grid with rows is sorted on that column, searched, and its detail refreshed.
Imports System.Windows.Forms

Public Class ucByRssdTopHolder

    Private Sub ucByRssdTopHolder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub txtRespRssd_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRespRssd.KeyUp

        ' A result of -1 replaces the box's text with its stripped form and ends this keystroke
        ' without searching; any other result falls through to the search on respondent_rssdid.
        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtRespRssd.Text, "Respondent RSSD", True) = -1 Then
            txtRespRssd.Text = StripOutQuotes(txtRespRssd.Text)

            Exit Sub
        End If
        'do alphabetic search as they are typing
        classReferenceManager._frmTSSearch.FindRowInDataGrid("respondent_rssdid", txtRespRssd.Text)

    End Sub

    Private Sub txtThName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtThName.KeyUp

        ' Same check-then-search as the respondent RSSD box, against the topholder_name column.
        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtThName.Text, "Top Holder Name", True) = -1 Then
            txtThName.Text = StripOutQuotes(txtThName.Text)

            Exit Sub
        End If
        'do alphabetic search as they are typing
        classReferenceManager._frmTSSearch.FindRowInDataGrid("topholder_name", txtThName.Text)

    End Sub

    Private Sub txtThRssd_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtThRssd.KeyUp

        ' Same check-then-search as the respondent RSSD box, against the topholder_rssdid column.
        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtThRssd.Text, "Top Holder RSSD", True) = -1 Then
            txtThRssd.Text = StripOutQuotes(txtThRssd.Text)

            Exit Sub
        End If
        'do alphabetic search as they are typing
        classReferenceManager._frmTSSearch.FindRowInDataGrid("topholder_rssdid", txtThRssd.Text)

    End Sub

    Private Function StripOutQuotes(ByVal strValue As String) As String
        Dim intPosition As Integer
        intPosition = strValue.IndexOf("""")

        While intPosition >= 0
            strValue = strValue.Remove(intPosition, 1)
            intPosition = strValue.IndexOf("""")

        End While
        intPosition = strValue.IndexOf("'")

        While intPosition >= 0
            'Single quotes (') are a delimiter for a literal string therefore, any single quote needs to be doubled (''). or removed
            strValue = strValue.Remove(intPosition, 1)
            intPosition = strValue.IndexOf("'")
        End While
        intPosition = strValue.IndexOf("[")

        While intPosition >= 0
            strValue = strValue.Remove(intPosition, 1)
            intPosition = strValue.IndexOf("[")
        End While
        intPosition = strValue.IndexOf("]")

        While intPosition >= 0
            strValue = strValue.Remove(intPosition, 1)
            intPosition = strValue.IndexOf("]")
        End While
        intPosition = strValue.IndexOf("/*")

        While intPosition >= 0
            strValue = strValue.Remove(intPosition, 2)
            intPosition = strValue.IndexOf("/*")
        End While
        intPosition = strValue.IndexOf("*/")

        While intPosition >= 0
            strValue = strValue.Remove(intPosition, 2)
            intPosition = strValue.IndexOf("*/")
        End While

        Return strValue

    End Function

    Private Sub txtRespRssd_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRespRssd.GotFocus
        ' Under the PMIC app name, focusing the box does nothing at all: no check, sort or search.
        If HMDARawData.strAppName = "PMIC" Then
            Exit Sub
        End If
        ' This check passes False where the key-up handler passes True; a -1 result ends the
        ' handler before the grid is touched.
        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtRespRssd.Text, "Respondent RSSD", False) = -1 Then
            Exit Sub
        End If
        ' Only a grid with rows is sorted. The view's Sort is set before the row is located, and
        ' RefreshInstDetail runs after FindRowInDataGrid.
        If classReferenceManager._frmTSSearch.GetDataGridRecordCount > 0 Then
            'sort agrid by this field
            classReferenceManager._frmTSSearch.dvPanelTS1.Sort = "respondent_rssdid ASC"
            'locate a record in data grid matching the search string
            classReferenceManager._frmTSSearch.FindRowInDataGrid("respondent_rssdid", txtRespRssd.Text)
            classReferenceManager._frmTSSearch.RefreshInstDetail()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the respondent RSSD focus handler, sorting and searching on topholder_name.
    ''' </summary>
    Private Sub txtThName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtThName.GotFocus
        If HMDARawData.strAppName = "PMIC" Then
            Exit Sub
        End If
        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtThName.Text, "Top Holder Name", False) = -1 Then
            Exit Sub
        End If
        If classReferenceManager._frmTSSearch.GetDataGridRecordCount > 0 Then
            'sort agrid by this field
            classReferenceManager._frmTSSearch.dvPanelTS1.Sort = "topholder_name ASC"
            'locate a record in data grid matching the search string
            classReferenceManager._frmTSSearch.FindRowInDataGrid("topholder_name", txtThName.Text)
            classReferenceManager._frmTSSearch.RefreshInstDetail()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the respondent RSSD focus handler, sorting and searching on topholder_rssdid.
    ''' </summary>
    Private Sub txtThRssd_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtThRssd.GotFocus
        If HMDARawData.strAppName = "PMIC" Then
            Exit Sub
        End If
        If classReferenceManager._frmTSSearch.CheckInvalidCharacters(txtThRssd.Text, "Top Holder RSSD", False) = -1 Then
            Exit Sub
        End If
        If classReferenceManager._frmTSSearch.GetDataGridRecordCount > 0 Then
            'sort agrid by this field
            classReferenceManager._frmTSSearch.dvPanelTS1.Sort = "topholder_rssdid ASC"
            'locate a record in data grid matching the search string
            classReferenceManager._frmTSSearch.FindRowInDataGrid("topholder_rssdid", txtThRssd.Text)
            classReferenceManager._frmTSSearch.RefreshInstDetail()
        End If
    End Sub

End Class
