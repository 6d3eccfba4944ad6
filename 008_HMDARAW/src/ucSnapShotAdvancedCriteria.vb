''' <summary>
''' Shows a saved set of advanced search criteria as read-only labels, with a value label and, for
''' most criteria, an operator label. ExtractAdvancedCriteria splits a tab-separated criteria string
''' and fills the labels, sending coded fields through RetrieveCodeDescription, which looks up
''' descriptions in the shared dsLARCodeSheet tables. ResetAdvancedSearchCriteria blanks those
''' labels so the control can show another snapshot. The global strAppName decides whether the
''' preapproval, rate spread and HOEPA fields are filled ("HMDA") or greyed on load ("PMIC"). Paint
''' draws brackets beside the applicant and coapplicant race labels.
''' </summary>
Public Class ucSnapShotAdvancedCriteria

    Private Sub ucSnapShotAdvancedCriteria_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Under "PMIC" these six labels are greyed, and ExtractAdvancedCriteria never writes them,
        ' because its writes to them require strAppName = "HMDA".
        If strAppName = "PMIC" Then
            lblPreapprovals.BackColor = Color.LightGray
            lblPreapprovalsOperator.BackColor = Color.LightGray

            lblRateSpread.BackColor = Color.LightGray
            lblRateSpreadOperator.BackColor = Color.LightGray
            lblHOEPA.BackColor = Color.LightGray
            lblHOEPAOperator.BackColor = Color.LightGray
        End If

    End Sub

    ''' <summary>
    ''' Draws one bracket per race group: a short top tick, a vertical bar and a bottom tick, all to
    ''' the left of the group's first race label.
    ''' </summary>
    Private Sub ucSnapShotAdvancedCriteria_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        ' Draw the line to connect race and race labels
        Dim xPosRaceLbledt As Integer
        Dim yPosRaceLbledt As Integer
        Dim widthRaceLbledt As Integer
        Dim heightRaceLbledt As Integer

        ' For example, with lblApplicantRace1Label at (100, 50) and lblApplicantRace5Label at Y =
        ' 130, the bracket starts at (75, 60) and has height 85. The ticks run from x = 75 to x =
        ' 90, at y = 60 and y = 145.
        xPosRaceLbledt = lblApplicantRace1Label.Location.X - 25
        yPosRaceLbledt = lblApplicantRace1Label.Location.Y + 10
        widthRaceLbledt = 15
        ' The height is computed once from the applicant labels and reused for the coapplicant
        ' bracket, so both groups are assumed to have the same vertical spacing.
        heightRaceLbledt = lblApplicantRace5Label.Location.Y - lblApplicantRace1Label.Location.Y + 5

        Dim myPen As New Pen(Color.Black, 1)
        Dim p1 As New Point(xPosRaceLbledt, yPosRaceLbledt)
        Dim p2 As New Point(xPosRaceLbledt + widthRaceLbledt, yPosRaceLbledt)

        Try
            ' Pass 1 draws at the applicant position. The assignments at the end of the loop move
            ' the origin to the coapplicant labels for pass 2.
            For intRaceCtr As Integer = 1 To 2
                p1.X = xPosRaceLbledt
                p1.Y = yPosRaceLbledt
                p2.X = xPosRaceLbledt + widthRaceLbledt
                p2.Y = yPosRaceLbledt

                e.Graphics.DrawLine(myPen, p1, p2)

                p1.X = xPosRaceLbledt
                p1.Y = yPosRaceLbledt
                p2.X = xPosRaceLbledt
                p2.Y = yPosRaceLbledt + heightRaceLbledt

                e.Graphics.DrawLine(myPen, p1, p2)

                p1.X = xPosRaceLbledt
                p1.Y = yPosRaceLbledt + heightRaceLbledt
                p2.X = xPosRaceLbledt + widthRaceLbledt
                p2.Y = yPosRaceLbledt + heightRaceLbledt

                e.Graphics.DrawLine(myPen, p1, p2)

                ' These values set the origin for the second pass; the new values left after the
                ' last pass are not used.
                xPosRaceLbledt = lblCoapplicantRace1Label.Location.X - 25
                yPosRaceLbledt = lblCoapplicantRace1Label.Location.Y + 10
            Next
        Catch ex As Exception

        Finally
            ' The pen is disposed whether or not drawing failed.
            myPen.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Clears every value and operator label that ExtractAdvancedCriteria fills. The race labels
    ''' are the only value labels with no operator label.
    ''' </summary>
    Public Sub ResetAdvancedSearchCriteria()

        lblLoanType.Text = ""
        lblPropertyType.Text = ""
        lblLoanPurpose.Text = ""
        lblOccupancy.Text = ""
        lblLoanAmount.Text = ""
        lblPreapprovals.Text = ""
        lblActionType.Text = ""
        lblTract.Text = ""
        lblApplicantEthnicity.Text = ""
        lblCoapplicantEthnicity.Text = ""
        lblApplicantRace1.Text = ""
        lblApplicantRace2.Text = ""
        lblApplicantRace3.Text = ""
        lblApplicantRace4.Text = ""
        lblApplicantRace5.Text = ""
        lblCoapplicantRace1.Text = ""
        lblCoapplicantRace2.Text = ""
        lblCoapplicantRace3.Text = ""
        lblCoapplicantRace4.Text = ""
        lblCoapplicantRace5.Text = ""
        lblApplicantSex.Text = ""
        lblCoapplicantSex.Text = ""
        lblApplicantIncome.Text = ""
        lblPurchaserType.Text = ""
        lblDenialReason.Text = ""
        lblRateSpread.Text = ""
        lblHOEPA.Text = ""
        lblLien.Text = ""
        lblEditStatus.Text = ""
        lblApplicationDatePre2004.Text = ""

        lblLoanTypeOperator.Text = ""
        lblPropertyTypeOperator.Text = ""
        lblLoanPurposeOperator.Text = ""
        lblOccupancyOperator.Text = ""
        lblLoanAmountOperator.Text = ""
        lblPreapprovalsOperator.Text = ""
        lblActionTypeOperator.Text = ""
        lblTractOperator.Text = ""
        lblApplicantEthnicityOperator.Text = ""
        lblCoapplicantEthnicityOperator.Text = ""
        lblApplicantSexOperator.Text = ""
        lblCoapplicantSexOperator.Text = ""
        lblApplicantIncomeOperator.Text = ""
        lblPurchaserTypeOperator.Text = ""
        lblDenialReasonOperator.Text = ""
        lblRateSpreadOperator.Text = ""
        lblHOEPAOperator.Text = ""
        lblLienOperator.Text = ""
        lblEditStatusOperator.Text = ""
        lblApplicationDatePre2004Operator.Text = ""
    End Sub

    Public Sub ExtractAdvancedCriteria(ByVal strAdvancedCriteria As String)
        ' The string must hold at least 50 tab-separated fields: values in 0 to 29 and operators
        ' in 30 to 49. An empty string yields a single element, so reading index 1 throws.
        Dim strItemsArr As String() = strAdvancedCriteria.Split(CChar(vbTab))

        Try
            RetrieveCodeDescription(strItemsArr(0), lblLoanType, "Loan_Type")
            RetrieveCodeDescription(strItemsArr(1), lblPropertyType, "Property_Type")
            RetrieveCodeDescription(strItemsArr(2), lblLoanPurpose, "Purpose")
            RetrieveCodeDescription(strItemsArr(3), lblOccupancy, "Owner_Occupancy")
            lblLoanAmount.Text = strItemsArr(4)
            ' Index 5 is read only for "HMDA"; otherwise the label keeps whatever text it already
            ' had.
            If strAppName = "HMDA" Then RetrieveCodeDescription(strItemsArr(5), lblPreapprovals, "Preapproval")

            RetrieveCodeDescription(strItemsArr(6), lblActionType, "Action_Type")

            lblTract.Text = strItemsArr(7)
            RetrieveCodeDescription(strItemsArr(8), lblApplicantEthnicity, "App_Ethnicity")
            RetrieveCodeDescription(strItemsArr(9), lblCoapplicantEthnicity, "Coapp_Ethnicity")

            RetrieveCodeDescription(strItemsArr(10), lblApplicantRace1, "App_Race1")
            RetrieveCodeDescription(strItemsArr(11), lblApplicantRace2, "App_Race2")
            RetrieveCodeDescription(strItemsArr(12), lblApplicantRace3, "App_Race3")
            RetrieveCodeDescription(strItemsArr(13), lblApplicantRace4, "App_Race4")
            RetrieveCodeDescription(strItemsArr(14), lblApplicantRace5, "App_Race5")
            RetrieveCodeDescription(strItemsArr(15), lblCoapplicantRace1, "Coapp_Race1")
            RetrieveCodeDescription(strItemsArr(16), lblCoapplicantRace2, "Coapp_Race2")
            RetrieveCodeDescription(strItemsArr(17), lblCoapplicantRace3, "Coapp_Race3")
            RetrieveCodeDescription(strItemsArr(18), lblCoapplicantRace4, "Coapp_Race4")
            RetrieveCodeDescription(strItemsArr(19), lblCoapplicantRace5, "Coapp_Race5")

            RetrieveCodeDescription(strItemsArr(20), lblApplicantSex, "App_Sex")
            RetrieveCodeDescription(strItemsArr(21), lblCoapplicantSex, "Coapp_Sex")


            lblApplicantIncome.Text = strItemsArr(22)

            RetrieveCodeDescription(strItemsArr(23), lblPurchaserType, "Purchaser_Type")
            RetrieveCodeDescription(strItemsArr(24), lblDenialReason, "Denial_Reason")
            If strAppName = "HMDA" Then
                ' Rate spread is shown raw, while HOEPA status is translated through its code
                ' table.
                lblRateSpread.Text = strItemsArr(25)
                RetrieveCodeDescription(strItemsArr(26), lblHOEPA, "HOEPA_Status")
            End If

            RetrieveCodeDescription(strItemsArr(27), lblLien, "Lien_Status")
            RetrieveCodeDescription(strItemsArr(28), lblEditStatus, "Edit_Status")
            RetrieveCodeDescription(strItemsArr(29), lblApplicationDatePre2004, "App_Date_Pre_2004")

            ' For fields 0 to 9 the operator sits at value index + 30. The race fields 10 to 19
            ' have no operators, so from ApplicantSex (value 20, operator 40) onward the offset is
            ' + 20.
            lblLoanTypeOperator.Text = strItemsArr(30)
            lblPropertyTypeOperator.Text = strItemsArr(31)
            lblLoanPurposeOperator.Text = strItemsArr(32)
            lblOccupancyOperator.Text = strItemsArr(33)
            lblLoanAmountOperator.Text = strItemsArr(34)
            If strAppName = "HMDA" Then lblPreapprovalsOperator.Text = strItemsArr(35)


            lblActionTypeOperator.Text = strItemsArr(36)
            lblTractOperator.Text = strItemsArr(37)
            lblApplicantEthnicityOperator.Text = strItemsArr(38)
            lblCoapplicantEthnicityOperator.Text = strItemsArr(39)
            lblApplicantSexOperator.Text = strItemsArr(40)
            lblCoapplicantSexOperator.Text = strItemsArr(41)
            lblApplicantIncomeOperator.Text = strItemsArr(42)
            lblPurchaserTypeOperator.Text = strItemsArr(43)
            lblDenialReasonOperator.Text = strItemsArr(44)

            If strAppName = "HMDA" Then
                lblRateSpreadOperator.Text = strItemsArr(45)
                lblHOEPAOperator.Text = strItemsArr(46)
            End If

            lblLienOperator.Text = strItemsArr(47)
            lblEditStatusOperator.Text = strItemsArr(48)
            lblApplicationDatePre2004Operator.Text = strItemsArr(49)

        Catch ex As Exception
            ' The exception is passed to the caller. Labels assigned before the failing index keep
            ' their new text, so the display can be partly updated.
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Puts the description for strValue from the dsLARCodeSheet table named strTableName into
    ''' lblTemp. If no description is found, the raw code is shown instead.
    ''' </summary>
    Private Sub RetrieveCodeDescription(ByVal strValue As String, ByVal lblTemp As Label, ByVal strTableName As String)
        Try
            Dim intFoundRow As Integer

            ' A blank field means the criterion was not set, so the label is cleared with no
            ' lookup.
            If strValue = "" Then
                lblTemp.Text = ""
                Exit Sub
            End If

            ' A new DataView is made per call. Sorting it on "code" is what lets Find search that
            ' column; Find returns the matching row's index, or -1 if none.
            With New DataView(dsLARCodeSheet.Tables(strTableName))
                .Sort = "code"
                intFoundRow = .Find(strValue)
                If intFoundRow > -1 Then
                    lblTemp.Text = Convert.ToString(.Item(intFoundRow).Item("description"))
                Else
                    ' On a miss, the user is shown an error and the raw code is still displayed,
                    ' so processing continues with the remaining fields.
                    MessageBox.Show("Error retrieving advanced criteria code description.", strAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    lblTemp.Text = strValue
                End If
                .Dispose()
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
