''' <summary>
''' Shows a saved search's main criteria as read-only labels, turning stored codes into readable
''' names where possible. On load it builds sorted lookup views of states (from the database) and
''' MSAs (from the cached "msa_list" table). ExtractMainCriteria then splits a tab-delimited
''' criteria string and resolves the state, MSA and county codes through these lookups, falling back
''' to the raw code when no match is found. Load must run before ExtractMainCriteria, because the
''' state and MSA views are only created there.
''' </summary>
Public Class ucSnapShotMainCriteria
    Dim dvState As DataView
    Dim dvMSA As DataView

    Private Sub ucSnapShotMainCriteria_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' retrieve states
            dvState = New DataView(classDBManager.RetrieveCombobox(New classLARSearchParameters, "state").Tables(0))
            ' DataView.Find searches on the sort column, so this sort must be set before any
            ' lookup.
            dvState.Sort = "state_code"

            dvMSA = New DataView(dsCache.Tables("msa_list"))
            dvMSA.Sort = "msa_code"
        Catch ex As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try

    End Sub
    Public Sub ResetMainSearchCriteria()
        lblRID.Text = ""
        lblAgencyCode.Text = ""
        lblInstName.Text = ""
        lblState.Text = ""
        lblMSA.Text = ""
        lblCounty.Text = ""
    End Sub
    Public Sub ExtractMainCriteria(ByVal strMainCriteria As String)
        ' Expects six tab-separated fields in order: RID, agency code, institution name, state
        ' code, MSA code and county code; fewer fields cause an index error, which is rethrown.
        Dim strCriteriaArray() As String = strMainCriteria.Split(vbTab)
        Dim intPosition As Integer
        Try
            ' text boxes
            lblRID.Text = strCriteriaArray(0)
            lblAgencyCode.Text = strCriteriaArray(1)
            lblInstName.Text = strCriteriaArray(2)

            ' combo boxes
            ' state
            If strCriteriaArray(3) = "" Or strCriteriaArray(3) Is Nothing Then
                lblState.Text = ""
            Else
                ' The code is converted to an integer to match the state_code key, so "06" finds
                ' 6; non-numeric text throws.
                intPosition = dvState.Find(Convert.ToInt32(strCriteriaArray(3)))
                If intPosition >= 0 Then
                    lblState.Text = Convert.ToString(dvState(intPosition)("formatted_state_name"))
                Else
                    lblState.Text = strCriteriaArray(3)
                End If
            End If

            ' MSA
            If strCriteriaArray(4) = "" Or strCriteriaArray(4) Is Nothing Then
                lblMSA.Text = ""
            Else
                ' The MSA code is matched as the raw string, with no numeric conversion.
                intPosition = dvMSA.Find(strCriteriaArray(4))
                If intPosition >= 0 Then
                    lblMSA.Text = Convert.ToString(dvMSA(intPosition)("formatted_msa_name"))
                Else
                    lblMSA.Text = strCriteriaArray(4)
                End If
            End If

            ' county
            If strCriteriaArray(5) = "" Or strCriteriaArray(5) Is Nothing Then
                lblCounty.Text = ""
            Else
                ' Counties are listed per state, so the state field must also hold a number here;
                ' an empty state field makes the conversion throw.
                lblCounty.Text = RetrieveCounty(Convert.ToInt32(strCriteriaArray(3)), Convert.ToInt32(strCriteriaArray(5)))
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Function RetrieveCounty(ByVal intStateCode As Integer, ByVal intCountyCode As Integer) As String
        Try
            Dim classLARSearchParameters As New classLARSearchParameters
            classLARSearchParameters.intState = intStateCode
            Dim dvCounty As New DataView(classDBManager.RetrieveCombobox(classLARSearchParameters, "county").Tables(0))
            dvCounty.Sort = "county_code"
            ' Find returns -1 when there is no match, so county 37 would be shown as "37".
            Dim intPosition As Integer = dvCounty.Find(intCountyCode)
            If intPosition >= 0 Then
                Return Convert.ToString(dvCounty(intPosition)("formatted_county_name"))
            Else
                Return intCountyCode.ToString
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
