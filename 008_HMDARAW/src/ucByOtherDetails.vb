''' <summary>
''' Sets up the control's filter inputs according to strAppName. For "HMDA", LoadOLCValues fills the
''' OLC combo with rows built by BuildNewRow, and the first entry is selected. Otherwise the combo
''' is hidden, the description label is shown, and the assets operator and amount are disabled and
''' greyed. Both paths preset the operator to "&gt;=".
''' </summary>
Public Class ucByOtherDetails

#Region "Load Events"

    Private Sub ucByOtherDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If strAppName = "HMDA" Then
            cbxOLC.Visible = True
            lblOLCDescription.Visible = False
            LoadOLCValues()
            cbxAssetsOperator.SelectedItem = ">="
            ' Index 0 is the blank-code "ALL" row, which exists only once LoadOLCValues has bound
            ' the table.
            cbxOLC.SelectedIndex = 0
        Else
            cbxAssetsOperator.SelectedItem = ">="
            cbxOLC.Visible = False
            lblOLCDescription.Visible = True
            cbxAssetsOperator.Enabled = False
            cbxAssetsOperator.BackColor = Color.Silver
            txtAssets.Enabled = False
            txtAssets.BackGroundColor = Color.Silver
            txtAssets.BorderStyle = BorderStyle.FixedSingle
            txtAssets.BorderColor = Color.LightGray
        End If

    End Sub

#End Region

#Region "Private Procedures"

    Private Sub LoadOLCValues()

        'Loads the OLC Values for the combo
        Dim dtbTemp As New DataTable

        dtbTemp.Columns.Add("code", Type.GetType("System.String"))
        dtbTemp.Columns.Add("description", Type.GetType("System.String"))
        dtbTemp.Rows.Add(BuildNewRow(dtbTemp.NewRow(), " ", "   - ALL"))
        dtbTemp.Rows.Add(BuildNewRow(dtbTemp.NewRow(), "0", "0 - Depository Institution"))
        dtbTemp.Rows.Add(BuildNewRow(dtbTemp.NewRow(), "1", "1 - Mortgage Subsidiary of Dep. Inst."))
        dtbTemp.Rows.Add(BuildNewRow(dtbTemp.NewRow(), "2", "2 - Mortgage Subsidiary of Holding Co."))
        dtbTemp.Rows.Add(BuildNewRow(dtbTemp.NewRow(), "3", "3 - Independent Mortgage Co."))
        dtbTemp.Rows.Add(BuildNewRow(dtbTemp.NewRow(), "5", "5 - Affiliated with other Reporting Inst."))

        ' The members are set before DataSource, so SelectedValue returns the code column from the
        ' moment of binding.
        cbxOLC.ValueMember = "code"
        cbxOLC.DisplayMember = "description"
        cbxOLC.DataSource = dtbTemp

    End Sub

    Private Function BuildNewRow(ByVal drowTemp As DataRow, ByVal strCode As String, ByVal strDescription As String) As DataRow

        'Builds a row 
        drowTemp(0) = strCode
        ' Values are written by column position, so code must stay the first column added in
        ' LoadOLCValues.
        drowTemp(1) = strDescription
        Return drowTemp

    End Function

#End Region

End Class
