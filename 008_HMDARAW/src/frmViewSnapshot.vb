''' <summary>
''' Lists saved snapshots by title, shows the main and advanced criteria of the one selected, and
''' lets the user load or delete it.
''' </summary>
Public Class frmViewSnapshot
    'represent user controls
    Private _ucSnapShotMainCriteria As New ucSnapShotMainCriteria
    Private _ucSnapShotAdvancedCriteria As New ucSnapShotAdvancedCriteria

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The user controls fill the designer panels from their top-left corner. They are created
        ' with the form, so they exist before Load binds the list.
        _ucSnapShotMainCriteria.Location = New Point(0, 0)
        Me.pnlMainSearchCriteria.Controls.Add(_ucSnapShotMainCriteria)
        _ucSnapShotAdvancedCriteria.Location = New Point(0, 0)
        Me.pnlAdvancedSearchCriteria.Controls.Add(_ucSnapShotAdvancedCriteria)

    End Sub

#End Region

    Private Sub frmViewSnapshot_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'fill listbox with snapshot titles for user display
        Dim v As DataView
        Me.Text = HMDARawData.intProductYear.ToString + " " + HMDARawData.strAppName.ToUpper + " RAW DATA -- SNAPSHOTS"
        v = New DataView(HMDARawData.dsSnapshot1.SnapShotHistory)
        ' report_desc is also the sort key the other handlers use with Find, so each title acts as
        ' the lookup key for its row. If two snapshots share a title, Find returns only one of
        ' them.
        v.Sort = "report_desc"
        Me.lbxSnapshots.DisplayMember = "report_desc"
        Me.lbxSnapshots.ValueMember = "report_desc"
        ' DataSource is set after DisplayMember and ValueMember. Binding can raise
        ' SelectedIndexChanged right away, and that handler needs SelectedValue to already be the
        ' report_desc string.
        Me.lbxSnapshots.DataSource = v

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        'determine user selection
        If Me.lbxSnapshots.SelectedIndex < 0 Then
            MessageBox.Show("Please select a snapshot to load.", HMDARawData.strAppTitle)
            Exit Sub
        End If

        'retrieve snapshot requested to load  and place in classsnapshot
        classReferenceManager._classSnapshot.strSnapShotTitle = Convert.ToString(Me.lbxSnapshots.SelectedValue)

        'return the users selection to caller
        '(note: snapshot information extraction occurs in the parent lar source selection form)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        'tell caller that user opted to cancel
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        'Purpose : remove selected snapshot from list after user verification

        'ensure user has selected a snapshot to delete
        If Me.lbxSnapshots.SelectedIndex < 0 Then
            MessageBox.Show("Please select a snapshot to delete.", HMDARawData.strAppTitle)
            Exit Sub
        End If

        'get user verification to delete
        Dim strTitle As String = Convert.ToString(Me.lbxSnapshots.SelectedValue)
        If MessageBox.Show("Do you really want to delete the " + strTitle + "?", _
            HMDARawData.strAppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button1) = DialogResult.No Then Exit Sub

        '(***assert: user wants to delete snapshot from list of snapshots***)

        'retrieve reference to snapshot history data view
        Dim v As DataView
        v = New DataView(HMDARawData.dsSnapshot1.SnapShotHistory)
        ' Find only works on a sorted view and searches by the sort column, so this sort must
        ' match the key that is passed in.
        v.Sort = "report_desc"

        'find in reference if snapshot exists via title
        Dim intRowIndex As Integer = v.Find(strTitle)

        'if title is not found... would indicate serious error with dataset
        If intRowIndex < 0 Then
            MessageBox.Show("Error: Snapshot title : " + strTitle + " not found in snapshot history", _
            HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        'get associated operands needed to delete snapshot
        Dim strFileName, strFilePath As String
        ' Read the file name and path before v.Delete, because the row is gone after that call.
        strFileName = Convert.ToString(v(intRowIndex).Item("file_name"))
        strFilePath = Convert.ToString(v(intRowIndex).Item("file_path"))

        'delete desired snapshot
        classSnapShot.DeleteSnapShot(strFileName, strFilePath)

        'delete row of present index
        v.Delete(intRowIndex)

        'Update snapshot history xml
        HMDARawData.WriteSnapShotXML()

        'refresh list of snapshots and clear out fields
        If v.Count <= 0 Then
            'reset snapsot variables in lar source select form
            classReferenceManager._frmLarSearch.ClearAllSnapShotVariables()

            'no more snapshots to view -- terminate (inform caller of choice)
            Me.DialogResult = DialogResult.Cancel
            ' Cancel tells the caller there is nothing to load, because the last snapshot is gone.
            Me.Close()
        Else
            'refresh the search criteria for the snapshot now selected
            lbxSnapshots_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub lbxSnapshots_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxSnapshots.DoubleClick

        ' A double-click on an empty part of the list leaves no selection, so nothing is loaded.
        If Me.lbxSnapshots.SelectedIndex < 0 Then Exit Sub 'no item artificially clicked/dbl-clicked
        Me.btnOK_Click(Nothing, Nothing)

    End Sub

    Private Sub lbxSnapshots_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxSnapshots.SelectedIndexChanged

        'Purpose : Fills name field and searche criteria for selected report

        Dim strSelectedReportTitle As String = ""
        Dim strMainSelection As String = ""
        Dim strExtSelection As String = ""
        Dim v As DataView
        Dim intIndex As Int32

        ' Errors here are logged and shown rather than thrown, because this handler also runs
        ' during data binding.
        Try
            '''''''''''DATA-VIEW HAS NO SELECTION (default)
            If Me.lbxSnapshots.SelectedIndex < 0 Or Me.lbxSnapshots.Items.Count < 1 Then

                'clear all selection criteria
                '(i.e. no list view selection is present implies no data view selection)
                _ucSnapShotMainCriteria.ResetMainSearchCriteria()
                _ucSnapShotAdvancedCriteria.ResetAdvancedSearchCriteria()

                ' Nothing is selected, for example after binding an empty list, so the panels stay
                ' blank.
                Exit Sub
            End If

            '''''''''''SELECTION IS PRESENT
            'clear present selection criteria components
            _ucSnapShotMainCriteria.ResetMainSearchCriteria()
            _ucSnapShotAdvancedCriteria.ResetAdvancedSearchCriteria()

            ' Scroll the advanced panel back to the top so the criteria of the new snapshot start
            ' in view.
            Me.pnlAdvancedSearchCriteria.AutoScrollPosition = New Point(0, 0)

            'fill name and search criteria
            strSelectedReportTitle = Convert.ToString(Me.lbxSnapshots.SelectedValue)
            Me.lblTitle.Text = strSelectedReportTitle     'return selected report name to report name box

            'create pointer to snapshot history data view and sort it by report_name
            v = New DataView(HMDARawData.dsSnapshot1.SnapShotHistory)
            v.Sort = "report_desc"

            'find selected title
            intIndex = v.Find(strSelectedReportTitle)

            'if title exists...populate criteeria controls with information
            If intIndex > -1 Then

                'extract main search information used by ucSnapshotMainCriteria to populate main criteria controls
                strMainSelection = Convert.ToString(v(intIndex).Item("main_selection"))
                _ucSnapShotMainCriteria.ExtractMainCriteria(strMainSelection)

                'extract main search information used by ucSnapshotAdvancedCriteria to populate advanced main criteria controls
                strExtSelection = Convert.ToString(v(intIndex).Item("ext_selection"))
                _ucSnapShotAdvancedCriteria.ExtractAdvancedCriteria(strExtSelection)
            Else
                'error -- title selected is not present in dataset...notify user
                MessageBox.Show("Error retrieving snapshot title not found in dataset", "Snapshot Retreival Failed", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub

End Class
