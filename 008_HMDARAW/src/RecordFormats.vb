''' <summary>
''' The fixed-width layouts of the DAT exports (classExport, classDBOperations), as the record
''' format reports show them: each field's name, start column and length. A field marked * is
''' HMDA only; the PMIC export fills it with spaces.
''' </summary>
Public Module RecordFormats

    ''' <summary>
    ''' Each entry is "name|length" in record order. Start columns are not stored; Layout adds them
    ''' up, so inserting or resizing an entry moves every later start. The lengths here sum to 125.
    ''' </summary>
    Private ReadOnly LARFields As String() = { _
        "As of Year|4", "Respondent ID|10", "Agency Code|1", "Loan Type|1", "Property Type|1", _
        "Loan Purpose|1", "Owner Occupancy|1", "Loan Amount (000s)|5", "Preapproval*|1", _
        "Action Type|1", "MSA/MD|5", "State Code|2", "County Code|3", "Census Tract Number|7", _
        "Applicant Ethnicity|1", "Co-Applicant Ethnicity|1", "Applicant Race 1|1", _
        "Applicant Race 2|1", "Applicant Race 3|1", "Applicant Race 4|1", "Applicant Race 5|1", _
        "Co-Applicant Race 1|1", "Co-Applicant Race 2|1", "Co-Applicant Race 3|1", _
        "Co-Applicant Race 4|1", "Co-Applicant Race 5|1", "Applicant Sex|1", "Co-Applicant Sex|1", _
        "Applicant Income (000s)|4", "Purchaser Type|1", "Denial Reason 1|1", "Denial Reason 2|1", _
        "Denial Reason 3|1", "Rate Spread*|5", "HOEPA Status*|1", "Lien Status|1", "Edit Status|1", _
        "Sequence Number|7", "Population|8", "Minority Population %|6", _
        "HUD Median Family Income|8", "Tract to MSA/MD Income %|6", _
        "Number of Owner Occupied Units|8", "Number of 1- to 4-Family units|8", _
        "Application Date Indicator|1"}

    ''' <summary>
    ''' Same "name|length" form as the LAR list. The lengths sum to 320, which Layout prints as the
    ''' record length.
    ''' </summary>
    Private ReadOnly InstitutionFields As String() = { _
        "As of Year|4", "Respondent ID|10", "Agency Code|1", "Federal Tax ID|10", _
        "Respondent Name (TS)|30", "Respondent Mailing Address (TS)|40", "Respondent City (TS)|25", _
        "Respondent State (TS)|2", "Respondent ZIP Code (TS)|10", "Parent Name (TS)*|30", _
        "Parent Address (TS)*|40", "Parent City (TS)*|25", "Parent State (TS)*|2", _
        "Parent ZIP Code (TS)*|10", "Respondent Name (Panel)|30", "Respondent City (Panel)|25", _
        "Respondent State (Panel)|2", "Assets (Panel)|10", "Other Lender Code (Panel)|1", _
        "Region Code (Panel)|2", "LAR Count|10", "Validity Error|1"}

    ''' <summary>
    ''' The lengths 4 + 1 + 10 + 5 + 50 sum to 70, the record length Layout reports for this list.
    ''' </summary>
    Private ReadOnly MSAOfficeFields As String() = { _
        "As of Year|4", "Agency Code|1", "Respondent ID|10", "MSA/MD Number|5", "MSA/MD Name|50"}

    ''' <summary>
    ''' blnPMIC changes only how starred names print. Start columns, lengths and the 125 record
    ''' length are the same for both exports.
    ''' </summary>
    Public Function LARFormat(ByVal blnPMIC As Boolean) As String()
        Return Layout(LARFields, blnPMIC)
    End Function

    Public Function InstitutionFormat(ByVal blnPMIC As Boolean) As String()
        Return Layout(InstitutionFields, blnPMIC)
    End Function

    ''' <summary>
    ''' No entry in this list ends in "*", so the flag would have no effect and False is passed.
    ''' </summary>
    Public Function MSAOfficeFormat() As String()
        Return Layout(MSAOfficeFields, False)
    End Function

    ''' <summary>
    ''' The result is a header line, a blank line, one line per field, another blank line and the
    ''' record-length line. For the 45 LAR fields that makes 49 lines.
    ''' </summary>
    Private Function Layout(ByVal strFields As String(), ByVal blnPMIC As Boolean) As String()
        Dim lines As New List(Of String)
        Dim intStart As Integer = 1
        lines.Add("Field".PadRight(34) & "Start".PadLeft(6) & "Length".PadLeft(7))
        lines.Add("")
        For Each strField As String In strFields
            Dim strName As String = strField.Split("|"c)(0)
            ' Part 0 is the name and part 1 the length. An entry without "|" or with a non-numeric
            ' length throws here.
            Dim intLength As Integer = CInt(strField.Split("|"c)(1))
            ' Example: Preapproval has 4+10+1+1+1+1+1+5 = 24 columns before it. It prints as
            ' "Filler 25 1" when blnPMIC is True and as "Preapproval 25 1" otherwise; only the
            ' name changes.
            If strName.EndsWith("*") Then strName = IIf(blnPMIC, "Filler", strName.TrimEnd("*"c))
            ' PadRight pads but never cuts. A name longer than 34 characters would push Start and
            ' Length to the right on its own line.
            lines.Add(strName.PadRight(34) & intStart.ToString.PadLeft(6) & intLength.ToString.PadLeft(7))
            ' After the last field intStart points one column past the record's end, which is why
            ' the total printed is intStart - 1.
            intStart += intLength
        Next
        lines.Add("")
        lines.Add("Record length: " & (intStart - 1).ToString)
        Return lines.ToArray
    End Function
End Module
