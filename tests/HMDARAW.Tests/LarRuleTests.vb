''' <summary>The rules the LAR search jobs rest on: advanced-criteria SQL, the DAT layout, snapshot criteria strings.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class LarRuleTests

    <Test>
    Public Sub AdvancedCriteriaSqlFromOperatorsAndNA()
        ' Criteria are set by control name; a value and its operator are set in separate calls.
        Dim p As New HMDARAW.classAdvancedLARSearchParameters
        For Each pair As String() In New String()() { _
                New String() {"cbxLoanType", "2"}, New String() {"cbxLoanTypeOperator", "="}, _
                New String() {"txtLoanAmount", "100"}, New String() {"cbxLoanAmountOperator", ">="}, _
                New String() {"cbxTractOperator", "= NA"}, _
                New String() {"cbxApplicantIncomeOperator", "= NA"}, _
                New String() {"txtRateSpread", "2.5"}, New String() {"cbxRateSpreadOperator", "<="}}
            p.SetAdvancedCriteriaValue(pair(0), pair(1))
        Next
        Assert.IsTrue(p.blnHasAdvanced)
        ' Each criterion becomes one condition, joined by AND; a "= NA" operator compares the
        ' trimmed column to 'NA', and numeric columns are converted, with rate_spread's NA read as
        ' 0 so the comparison never meets text.
        Assert.AreEqual(" loan_type ='2' AND  convert(integer, loan_amount) >=100 AND  ltrim(rtrim(tract_code)) = 'NA' AND " & _
                        " ltrim(rtrim(applicant_income)) = 'NA' AND  convert(numeric(5, 2), (case ltrim(rtrim(rate_spread)) when 'NA' then '0' else rate_spread end)) <=2.5 ", _
                        p.BuildWhereClause())
        ' A tract list with NA matches the listed numbers or an NA tract.
        Assert.AreEqual(" (( convert(numeric(10, 2), (case ltrim(rtrim(tract_code)) when 'NA' then '0' else tract_code end)) In (45.12,101.01) ) OR ( ltrim(rtrim(tract_code)) = 'NA' )) AND ", _
                        p.BuildTractListSQL("0045.12,NA,0101.01"))
        ' A tract typed with a group separator reaches the SQL as a plain number.
        Dim tract As New HMDARAW.classAdvancedLARSearchParameters
        tract.SetAdvancedCriteriaValue("txtTract", "1,000.5")
        ' Tract gets the same NA-as-0 numeric conversion as rate_spread, so only the end of the
        ' clause is checked.
        tract.SetAdvancedCriteriaValue("cbxTractOperator", ">=")
        StringAssert.EndsWith("else tract_code end)) >=1000.5 ", tract.BuildWhereClause())
        ' Only comparison operators reach the SQL.
        Dim bad As New HMDARAW.classAdvancedLARSearchParameters
        bad.SetAdvancedCriteriaValue("cbxLien", "1")
        bad.SetAdvancedCriteriaValue("cbxLienOperator", "= 1 OR 1")
        ' The exception comes from BuildWhereClause, not from setting the value, so a bad operator
        ' is caught only when the SQL is built.
        Assert.Throws(Of ArgumentException)(Sub() bad.BuildWhereClause())
    End Sub

    <Test>
    Public Sub DatRecordIsFixedWidth()
        ' BuildLARRow reads the shared app name, so it is set before the row is built.
        HMDARAW.HMDARawData.strAppName = "HMDA"
        ' The widths follow from the expected string: tract "na" becomes "NA" padded to 7,
        ' applicant_income to 4, rate_spread to 5.
        Dim row As New HMDARAW.classLarRow With {.year = "2012", .respid = "0000012345", .agycd = "1", .loan_type = "2", _
            .property_type = "1", .loan_purpose = "3", .occupancy = "1", .loan_amount = "00150", .preapprovals = "3", _
            .action_type = "1", .msa_code = "40060", .state_code = "51", .county_code = "760", .tract_code = "na", _
            .applicant_ethnicity = "2", .co_applicant_ethnicity = "5", .applicant_race_1 = "3", .co_applicant_race_1 = "8", _
            .applicant_sex = "2", .co_applicant_sex = "5", .applicant_income = "NA", .purchaser_type = "0", _
            .rate_spread = "2.75", .HOEPA_status = "2", .lien_status = "1", .sequence = "0000005", .population = "00004521", _
            .minority_population_percent = "048.25", .median_income = "00061200", .tract_msa_income_percent = "120.00", _
            .owner_occ_units = "00001200", .owner_occ_1_to_4_family = "00001500", .app_date_pre_2004 = "0"}
        ' Each field is padded to its width (empty ones too) and the record is upper case.
        Assert.AreEqual("2012" & "0000012345" & "1213" & "1" & "00150" & "3" & "1" & "40060" & "51" & "760" & "NA     " & _
                        "253    8    25" & "NA  " & "0   " & "2.75 " & "21 " & "0000005" & "00004521" & "048.25" & "00061200" & _
                        "120.00" & "00001200" & "00001500" & "0", HMDARAW.classExport.BuildLARRow("DAT", row))
    End Sub

    Public Class RoundTripScript
        Inherits LarScript
        ' Main: RID, agency, name, state, MSA, county. Advanced: 30 values, then 20 operators.
        Public Const Main As String = "0000012345" & vbTab & "1" & vbTab & "FIRST NATIONAL BANK" & vbTab & "51" & vbTab & "40060" & vbTab & "760"
        ''' <summary>
        ''' Thirty values, then twenty operators, all tab-joined; empty values stay as empty fields
        ''' so every position is kept, and "List..." goes with the tract value "0045.12,NA".
        ''' </summary>
        Public Shared ReadOnly Advanced As String = String.Join(vbTab, New String() { _
            "2", "", "", "", "100", "", "", "0045.12,NA", "", "", "5", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "2.5", "", "", "", "", _
            "=", "=", "=", "=", ">=", "=", "=", "List...", "=", "=", "=", "=", "= NA", "=", "=", "<=", "=", "=", "=", "="})
        Protected Overrides Function Run(ByVal log As Text.StringBuilder) As Boolean
            ' Extraction fills the screens' controls from the saved strings; building the
            ' parameters again must give back the same strings.
            Search._ucSearch.ExtractMainCriteria(Main)
            Search._ucAdvancedSearch.ExtractAdvancedCriteria(Advanced)
            log.AppendLine("MAIN " & Search._ucSearch.CreateLARSearchParameters().GetMainCriteriaString())
            log.AppendLine("EXT " & Search._ucAdvancedSearch.CreateAdvancedLARSearchParameters().GetAdvancedCriteriaString())
            ' The test expects this label to read Record Count: 3 once the criteria are loaded.
            log.AppendLine("COUNT " & Search.lblTotalCount.Text)
            ' Finish closes the frame at once, since this script opens no modal form.
            Return Finish()
        End Function
    End Class

    <Test>
    Public Sub SnapshotCriteriaStringsRoundTrip()
        Dim dir As String = Nothing
        ' RunOnSample also fails the test if the log holds any ERROR line.
        Dim log As String = LarScript.RunOnSample(GetType(RoundTripScript), dir)
        ' With carriage returns removed, vbLf marks the end of the line for either line-ending
        ' style, showing nothing follows the criteria string on that line.
        StringAssert.Contains("MAIN " & RoundTripScript.Main & vbLf, log.Replace(vbCr, ""))
        StringAssert.Contains("EXT " & RoundTripScript.Advanced & vbLf, log.Replace(vbCr, ""))
        StringAssert.Contains("Record Count: 3", log)
    End Sub
End Class
