''' <summary>
''' Edits the census tract list of the advanced criteria ("Tract: List..."): tract numbers and NA.
''' OK writes the list, comma separated, into the advanced search panel's txtTractList.
''' </summary>
Public Class frmTractList
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblTract As Label
    Friend WithEvents txtTract As TextBox
    Friend WithEvents lbxTracts As ListBox
    Friend WithEvents btnAdd As Button
    Friend WithEvents btnAddTractEqualsNA As Button
    Friend WithEvents btnRemove As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblTract = New Label
        Me.txtTract = New TextBox
        Me.lbxTracts = New ListBox
        Me.btnAdd = New Button
        Me.btnAddTractEqualsNA = New Button
        Me.btnRemove = New Button
        Me.btnOK = New Button
        Me.btnCancel = New Button
        Me.lblTract.Location = New Point(12, 12)
        Me.lblTract.Size = New Size(150, 18)
        Me.lblTract.Text = "Tract (e.g. 0101.01):"
        Me.txtTract.Location = New Point(12, 32)
        Me.txtTract.Size = New Size(150, 20)
        Me.txtTract.MaxLength = 7
        Me.lbxTracts.Location = New Point(12, 60)
        Me.lbxTracts.Size = New Size(150, 160)
        Me.btnAdd.Location = New Point(172, 30)
        Me.btnAdd.Size = New Size(100, 23)
        Me.btnAdd.Text = "Add"
        Me.btnAddTractEqualsNA.Location = New Point(172, 60)
        Me.btnAddTractEqualsNA.Size = New Size(100, 23)
        Me.btnAddTractEqualsNA.Text = "Add Tract = NA"
        Me.btnRemove.Location = New Point(172, 90)
        Me.btnRemove.Size = New Size(100, 23)
        Me.btnRemove.Text = "Remove"
        Me.btnOK.Location = New Point(116, 230)
        Me.btnOK.Text = "OK"
        Me.btnCancel.Location = New Point(197, 230)
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.DialogResult = DialogResult.Cancel
        Me.ClientSize = New Size(284, 264)
        Me.Controls.AddRange(New Control() {Me.lblTract, Me.txtTract, Me.lbxTracts, Me.btnAdd, Me.btnAddTractEqualsNA, Me.btnRemove, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnAdd
        Me.CancelButton = Me.btnCancel
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Tract List"
    End Sub

    ''' <summary>Loads a comma separated list, as txtTractList holds it.</summary>
    Public Sub SplitExistingTractList(ByVal strTractList As String)
        ' Replaces whatever the list held before.
        lbxTracts.Items.Clear()
        ' Entries are trimmed and empty ones skipped, so ",101, ,NA" loads "101" and "NA". Loaded
        ' entries are neither validated nor de-duplicated.
        For Each strTract As String In strTractList.Split(","c)
            If strTract.Trim <> "" Then lbxTracts.Items.Add(strTract.Trim)
        Next
    End Sub

    ''' <summary>NA can be in the list once.</summary>
    Public Sub ModifyAddTractEqualsNAButtonEnabled()
        ' Contains compares whole items exactly, so only "NA" itself, not "na", disables the
        ' button. Callers need to run this after SplitExistingTractList.
        btnAddTractEqualsNA.Enabled = Not lbxTracts.Items.Contains("NA")
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim sngTract As Single
        Dim strTract As String = txtTract.Text.Trim
        ' Invariant culture, decimal point only: no sign, grouping or exponent. "-1" and "1,5"
        ' fail, "0101.01" passes as 101.01, and anything of 10000 or more fails.
        If Not Single.TryParse(strTract, Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, sngTract) OrElse sngTract >= 10000 Then
            MessageBox.Show("Please enter a census tract number from 0 to 9999.99.", HMDARawData.strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf Not lbxTracts.Items.Contains(strTract) Then
            lbxTracts.Items.Add(strTract)
        End If
        ' The box is cleared even after an error. Add is the AcceptButton, so Enter adds the next
        ' tract.
        txtTract.Text = ""
        txtTract.Focus()
    End Sub

    Private Sub btnAddTractEqualsNA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTractEqualsNA.Click
        ' The button is disabled straight after, so NA cannot be added twice this way.
        lbxTracts.Items.Add("NA")
        ModifyAddTractEqualsNAButtonEnabled()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' With nothing selected, nothing is removed. The NA button is re-enabled if NA was the
        ' entry removed.
        If lbxTracts.SelectedIndex >= 0 Then lbxTracts.Items.RemoveAt(lbxTracts.SelectedIndex)
        ModifyAddTractEqualsNAButtonEnabled()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strTracts As New List(Of String)
        ' List order is kept. The join uses "," with no spaces, e.g. "0101.01,NA", the form
        ' SplitExistingTractList reads back.
        For Each strTract As String In lbxTracts.Items
            strTracts.Add(strTract)
        Next
        ' Writes straight into the search panel's text box, so Cancel leaves that text untouched.
        _frmLarSearch._ucAdvancedSearch.txtTractList.Text = String.Join(",", strTracts.ToArray)
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
