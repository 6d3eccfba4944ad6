''' <summary>
''' One loan application record as the loan detail report shows it: the 45 fields of classLarRow.
''' </summary>
<Serializable()> _
Public Class dsLarData
    Inherits DataSet

    ''' <summary>
    ''' Holds the set's only table. The constructor creates it once, and lar_data hands out this
    ''' same instance, which is also the one registered in Tables.
    ''' </summary>
    Private _tablelar_data As lar_dataDataTable

    ''' <summary>
    ''' Builds the table and adds it to Tables, so Tables("lar_data") and the lar_data property
    ''' reach the same object. Each new dsLarData gets its own separate table.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.DataSetName = "dsLarData"
        _tablelar_data = New lar_dataDataTable
        Me.Tables.Add(_tablelar_data)
    End Sub

    ''' <summary>
    ''' Gives typed access to the table, so callers reach Newlar_dataRow and the lar_dataRow
    ''' properties without casting Tables(0).
    ''' </summary>
    Public ReadOnly Property lar_data() As lar_dataDataTable
        Get
            Return _tablelar_data
        End Get
    End Property

    ''' <summary>
    ''' Typed table whose schema is fixed in its constructor. The rows it creates are lar_dataRow
    ''' rather than plain DataRow, by way of NewRowFromBuilder.
    ''' </summary>
    Public Class lar_dataDataTable
        Inherits DataTable

        Public Sub New()
            ' This is the TableName that lookups such as Tables("lar_data") depend on.
            MyBase.New("lar_data")
            ' Columns are added in this order, so Columns(0) is sequence and Columns(7) is year.
            ' In the LAR layout of RecordFormats, As of Year comes first and Sequence Number is
            ' the 38th field, so index-based access must follow this list, not the layout.
            Me.Columns.Add("sequence", GetType(String))
            Me.Columns.Add("respid", GetType(String))
            Me.Columns.Add("agycd", GetType(String))
            Me.Columns.Add("msa_code", GetType(String))
            ' Like every column here, state_code, county_code and tract_code hold text, so leading
            ' zeros survive: "01" stays "01", where an Integer column would store 1.
            Me.Columns.Add("state_code", GetType(String))
            Me.Columns.Add("county_code", GetType(String))
            Me.Columns.Add("tract_code", GetType(String))
            ' year is a String column here, while dsPanelTS and dsMSAOffice declare year as
            ' Integer. Matching rows across those sets therefore needs a conversion, for example
            ' "2005" against 2005.
            Me.Columns.Add("year", GetType(String))
            Me.Columns.Add("loan_type", GetType(String))
            Me.Columns.Add("property_type", GetType(String))
            Me.Columns.Add("loan_purpose", GetType(String))
            Me.Columns.Add("occupancy", GetType(String))
            ' loan_amount is text, so sorting or comparing it orders by characters: "9" sorts
            ' after "10", and "00125" is not equal to "125". Numeric work needs an explicit
            ' conversion first.
            Me.Columns.Add("loan_amount", GetType(String))
            Me.Columns.Add("preapprovals", GetType(String))
            Me.Columns.Add("action_type", GetType(String))
            Me.Columns.Add("applicant_ethnicity", GetType(String))
            Me.Columns.Add("co_applicant_ethnicity", GetType(String))
            ' Each applicant has five separate race columns and the co-applicant five more.
            ' Nothing here merges them, so a test for any given race value must read all five.
            Me.Columns.Add("applicant_race_1", GetType(String))
            Me.Columns.Add("applicant_race_2", GetType(String))
            Me.Columns.Add("applicant_race_3", GetType(String))
            Me.Columns.Add("applicant_race_4", GetType(String))
            Me.Columns.Add("applicant_race_5", GetType(String))
            Me.Columns.Add("co_applicant_race_1", GetType(String))
            Me.Columns.Add("co_applicant_race_2", GetType(String))
            Me.Columns.Add("co_applicant_race_3", GetType(String))
            Me.Columns.Add("co_applicant_race_4", GetType(String))
            Me.Columns.Add("co_applicant_race_5", GetType(String))
            Me.Columns.Add("applicant_sex", GetType(String))
            Me.Columns.Add("co_applicant_sex", GetType(String))
            Me.Columns.Add("applicant_income", GetType(String))
            Me.Columns.Add("purchaser_type", GetType(String))
            ' The three denial reasons are likewise separate columns, each read and written on its
            ' own.
            Me.Columns.Add("denial_reason_1", GetType(String))
            Me.Columns.Add("denial_reason_2", GetType(String))
            Me.Columns.Add("denial_reason_3", GetType(String))
            Me.Columns.Add("rate_spread", GetType(String))
            Me.Columns.Add("HOEPA_status", GetType(String))
            Me.Columns.Add("lien_status", GetType(String))
            Me.Columns.Add("edit_status", GetType(String))
            ' The columns from population to owner_occ_1_to_4_family are also String. Percentages
            ' such as minority_population_percent therefore compare as text too.
            Me.Columns.Add("population", GetType(String))
            Me.Columns.Add("minority_population_percent", GetType(String))
            Me.Columns.Add("median_income", GetType(String))
            Me.Columns.Add("tract_msa_income_percent", GetType(String))
            Me.Columns.Add("owner_occ_units", GetType(String))
            Me.Columns.Add("owner_occ_1_to_4_family", GetType(String))
            ' Last of the 45 columns. Columns.Count is 45 once the constructor finishes, the same
            ' count as the fields in the LAR layout.
            Me.Columns.Add("app_date_pre_2004", GetType(String))
        End Sub

        ''' <summary>
        ''' Returns a detached row built from this table's schema, with every column DBNull until it
        ''' is set. The CType works only because NewRowFromBuilder returns lar_dataRow. The row is
        ''' not in Rows until it is passed to Addlar_dataRow.
        ''' </summary>
        Public Function Newlar_dataRow() As lar_dataRow
            Return CType(Me.NewRow(), lar_dataRow)
        End Function

        ''' <summary>
        ''' Rows.Add throws ArgumentException for a row that already belongs to this table or to
        ''' another one. Each row from Newlar_dataRow must therefore be added once, and only to the
        ''' table that made it.
        ''' </summary>
        Public Sub Addlar_dataRow(ByVal row As lar_dataRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' DataTable calls this factory whenever it creates a row, which is what makes its rows
        ''' lar_dataRow instead of plain DataRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New lar_dataRow(builder)
        End Function

        ''' <summary>
        ''' Reports lar_dataRow as the row type. This must name the same class that
        ''' NewRowFromBuilder builds.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(lar_dataRow)
        End Function
    End Class

    ''' <summary>A null field reads as Nothing (0 for a number).</summary>
    Public Class lar_dataRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so code outside this assembly cannot construct rows directly. Rows come through
        ''' the table's NewRow, which supplies the builder.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' Each property reads and writes one column by its name. A name that matches no column
        ''' throws ArgumentException at run time, not at compile time.
        ''' </summary>
        Public Property sequence() As String
            Get
                ' IsNull is checked first because CType of DBNull.Value to String throws
                ' InvalidCastException. A value made of spaces is not null and comes back
                ' unchanged.
                If Me.IsNull("sequence") Then Return Nothing
                Return CType(Me("sequence"), String)
            End Get
            Set(ByVal value As String)
                ' On a row already in the table, writing through the indexer turns an Unchanged
                ' row into Modified and raises the table's ColumnChanging and ColumnChanged
                ' events.
                Me("sequence") = value
            End Set
        End Property

        ''' <summary>
        ''' respid and agycd are plain columns. The table has no primary key or unique constraint,
        ''' so rows repeating the same values can be added more than once.
        ''' </summary>
        Public Property respid() As String
            Get
                If Me.IsNull("respid") Then Return Nothing
                Return CType(Me("respid"), String)
            End Get
            Set(ByVal value As String)
                Me("respid") = value
            End Set
        End Property

        Public Property agycd() As String
            Get
                If Me.IsNull("agycd") Then Return Nothing
                Return CType(Me("agycd"), String)
            End Get
            Set(ByVal value As String)
                Me("agycd") = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing checks msa_code against the layout, so any string is accepted, including one
        ''' longer than the five columns MSA/MD takes in the LAR layout.
        ''' </summary>
        Public Property msa_code() As String
            Get
                If Me.IsNull("msa_code") Then Return Nothing
                Return CType(Me("msa_code"), String)
            End Get
            Set(ByVal value As String)
                Me("msa_code") = value
            End Set
        End Property

        Public Property state_code() As String
            Get
                If Me.IsNull("state_code") Then Return Nothing
                Return CType(Me("state_code"), String)
            End Get
            Set(ByVal value As String)
                Me("state_code") = value
            End Set
        End Property

        Public Property county_code() As String
            Get
                If Me.IsNull("county_code") Then Return Nothing
                Return CType(Me("county_code"), String)
            End Get
            Set(ByVal value As String)
                Me("county_code") = value
            End Set
        End Property

        Public Property tract_code() As String
            Get
                If Me.IsNull("tract_code") Then Return Nothing
                Return CType(Me("tract_code"), String)
            End Get
            Set(ByVal value As String)
                Me("tract_code") = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored text, not a number. A caller needing a numeric year converts it and
        ''' must handle the Nothing returned for a null.
        ''' </summary>
        Public Property year() As String
            Get
                If Me.IsNull("year") Then Return Nothing
                Return CType(Me("year"), String)
            End Get
            Set(ByVal value As String)
                Me("year") = value
            End Set
        End Property

        Public Property loan_type() As String
            Get
                If Me.IsNull("loan_type") Then Return Nothing
                Return CType(Me("loan_type"), String)
            End Get
            Set(ByVal value As String)
                Me("loan_type") = value
            End Set
        End Property

        Public Property property_type() As String
            Get
                If Me.IsNull("property_type") Then Return Nothing
                Return CType(Me("property_type"), String)
            End Get
            Set(ByVal value As String)
                Me("property_type") = value
            End Set
        End Property

        Public Property loan_purpose() As String
            Get
                If Me.IsNull("loan_purpose") Then Return Nothing
                Return CType(Me("loan_purpose"), String)
            End Get
            Set(ByVal value As String)
                Me("loan_purpose") = value
            End Set
        End Property

        Public Property occupancy() As String
            Get
                If Me.IsNull("occupancy") Then Return Nothing
                Return CType(Me("occupancy"), String)
            End Get
            Set(ByVal value As String)
                Me("occupancy") = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns exactly the stored characters and the setter stores exactly what it
        ''' is given; neither trims nor pads.
        ''' </summary>
        Public Property loan_amount() As String
            Get
                If Me.IsNull("loan_amount") Then Return Nothing
                Return CType(Me("loan_amount"), String)
            End Get
            Set(ByVal value As String)
                Me("loan_amount") = value
            End Set
        End Property

        ''' <summary>
        ''' preapprovals, rate_spread and HOEPA_status are ordinary columns here. The HMDA-only
        ''' marking in RecordFormats affects only the printed layout, not what this table holds.
        ''' </summary>
        Public Property preapprovals() As String
            Get
                If Me.IsNull("preapprovals") Then Return Nothing
                Return CType(Me("preapprovals"), String)
            End Get
            Set(ByVal value As String)
                Me("preapprovals") = value
            End Set
        End Property

        Public Property action_type() As String
            Get
                If Me.IsNull("action_type") Then Return Nothing
                Return CType(Me("action_type"), String)
            End Get
            Set(ByVal value As String)
                Me("action_type") = value
            End Set
        End Property

        Public Property applicant_ethnicity() As String
            Get
                If Me.IsNull("applicant_ethnicity") Then Return Nothing
                Return CType(Me("applicant_ethnicity"), String)
            End Get
            Set(ByVal value As String)
                Me("applicant_ethnicity") = value
            End Set
        End Property

        Public Property co_applicant_ethnicity() As String
            Get
                If Me.IsNull("co_applicant_ethnicity") Then Return Nothing
                Return CType(Me("co_applicant_ethnicity"), String)
            End Get
            Set(ByVal value As String)
                Me("co_applicant_ethnicity") = value
            End Set
        End Property

        ''' <summary>
        ''' The ten race properties differ only in the column name each one addresses,
        ''' applicant_race_1 through co_applicant_race_5.
        ''' </summary>
        Public Property applicant_race_1() As String
            Get
                If Me.IsNull("applicant_race_1") Then Return Nothing
                Return CType(Me("applicant_race_1"), String)
            End Get
            Set(ByVal value As String)
                Me("applicant_race_1") = value
            End Set
        End Property

        Public Property applicant_race_2() As String
            Get
                If Me.IsNull("applicant_race_2") Then Return Nothing
                Return CType(Me("applicant_race_2"), String)
            End Get
            Set(ByVal value As String)
                Me("applicant_race_2") = value
            End Set
        End Property

        Public Property applicant_race_3() As String
            Get
                If Me.IsNull("applicant_race_3") Then Return Nothing
                Return CType(Me("applicant_race_3"), String)
            End Get
            Set(ByVal value As String)
                Me("applicant_race_3") = value
            End Set
        End Property

        Public Property applicant_race_4() As String
            Get
                If Me.IsNull("applicant_race_4") Then Return Nothing
                Return CType(Me("applicant_race_4"), String)
            End Get
            Set(ByVal value As String)
                Me("applicant_race_4") = value
            End Set
        End Property

        Public Property applicant_race_5() As String
            Get
                If Me.IsNull("applicant_race_5") Then Return Nothing
                Return CType(Me("applicant_race_5"), String)
            End Get
            Set(ByVal value As String)
                Me("applicant_race_5") = value
            End Set
        End Property

        Public Property co_applicant_race_1() As String
            Get
                If Me.IsNull("co_applicant_race_1") Then Return Nothing
                Return CType(Me("co_applicant_race_1"), String)
            End Get
            Set(ByVal value As String)
                Me("co_applicant_race_1") = value
            End Set
        End Property

        Public Property co_applicant_race_2() As String
            Get
                If Me.IsNull("co_applicant_race_2") Then Return Nothing
                Return CType(Me("co_applicant_race_2"), String)
            End Get
            Set(ByVal value As String)
                Me("co_applicant_race_2") = value
            End Set
        End Property

        Public Property co_applicant_race_3() As String
            Get
                If Me.IsNull("co_applicant_race_3") Then Return Nothing
                Return CType(Me("co_applicant_race_3"), String)
            End Get
            Set(ByVal value As String)
                Me("co_applicant_race_3") = value
            End Set
        End Property

        Public Property co_applicant_race_4() As String
            Get
                If Me.IsNull("co_applicant_race_4") Then Return Nothing
                Return CType(Me("co_applicant_race_4"), String)
            End Get
            Set(ByVal value As String)
                Me("co_applicant_race_4") = value
            End Set
        End Property

        Public Property co_applicant_race_5() As String
            Get
                If Me.IsNull("co_applicant_race_5") Then Return Nothing
                Return CType(Me("co_applicant_race_5"), String)
            End Get
            Set(ByVal value As String)
                Me("co_applicant_race_5") = value
            End Set
        End Property

        Public Property applicant_sex() As String
            Get
                If Me.IsNull("applicant_sex") Then Return Nothing
                Return CType(Me("applicant_sex"), String)
            End Get
            Set(ByVal value As String)
                Me("applicant_sex") = value
            End Set
        End Property

        Public Property co_applicant_sex() As String
            Get
                If Me.IsNull("co_applicant_sex") Then Return Nothing
                Return CType(Me("co_applicant_sex"), String)
            End Get
            Set(ByVal value As String)
                Me("co_applicant_sex") = value
            End Set
        End Property

        ''' <summary>
        ''' Because the value is text, "0045" and "45" are unequal, so an equality test depends on
        ''' how the value was stored.
        ''' </summary>
        Public Property applicant_income() As String
            Get
                If Me.IsNull("applicant_income") Then Return Nothing
                Return CType(Me("applicant_income"), String)
            End Get
            Set(ByVal value As String)
                Me("applicant_income") = value
            End Set
        End Property

        Public Property purchaser_type() As String
            Get
                If Me.IsNull("purchaser_type") Then Return Nothing
                Return CType(Me("purchaser_type"), String)
            End Get
            Set(ByVal value As String)
                Me("purchaser_type") = value
            End Set
        End Property

        Public Property denial_reason_1() As String
            Get
                If Me.IsNull("denial_reason_1") Then Return Nothing
                Return CType(Me("denial_reason_1"), String)
            End Get
            Set(ByVal value As String)
                Me("denial_reason_1") = value
            End Set
        End Property

        Public Property denial_reason_2() As String
            Get
                If Me.IsNull("denial_reason_2") Then Return Nothing
                Return CType(Me("denial_reason_2"), String)
            End Get
            Set(ByVal value As String)
                Me("denial_reason_2") = value
            End Set
        End Property

        Public Property denial_reason_3() As String
            Get
                If Me.IsNull("denial_reason_3") Then Return Nothing
                Return CType(Me("denial_reason_3"), String)
            End Get
            Set(ByVal value As String)
                Me("denial_reason_3") = value
            End Set
        End Property

        ''' <summary>
        ''' A null rate_spread returns Nothing and a filled one returns its text, so callers tell
        ''' absent from present by testing for Nothing.
        ''' </summary>
        Public Property rate_spread() As String
            Get
                If Me.IsNull("rate_spread") Then Return Nothing
                Return CType(Me("rate_spread"), String)
            End Get
            Set(ByVal value As String)
                Me("rate_spread") = value
            End Set
        End Property

        Public Property HOEPA_status() As String
            Get
                If Me.IsNull("HOEPA_status") Then Return Nothing
                Return CType(Me("HOEPA_status"), String)
            End Get
            Set(ByVal value As String)
                Me("HOEPA_status") = value
            End Set
        End Property

        Public Property lien_status() As String
            Get
                If Me.IsNull("lien_status") Then Return Nothing
                Return CType(Me("lien_status"), String)
            End Get
            Set(ByVal value As String)
                Me("lien_status") = value
            End Set
        End Property

        Public Property edit_status() As String
            Get
                If Me.IsNull("edit_status") Then Return Nothing
                Return CType(Me("edit_status"), String)
            End Get
            Set(ByVal value As String)
                Me("edit_status") = value
            End Set
        End Property

        ''' <summary>
        ''' Summing population across rows means converting each value, and a null one arrives as
        ''' Nothing rather than as a number.
        ''' </summary>
        Public Property population() As String
            Get
                If Me.IsNull("population") Then Return Nothing
                Return CType(Me("population"), String)
            End Get
            Set(ByVal value As String)
                Me("population") = value
            End Set
        End Property

        Public Property minority_population_percent() As String
            Get
                If Me.IsNull("minority_population_percent") Then Return Nothing
                Return CType(Me("minority_population_percent"), String)
            End Get
            Set(ByVal value As String)
                Me("minority_population_percent") = value
            End Set
        End Property

        Public Property median_income() As String
            Get
                If Me.IsNull("median_income") Then Return Nothing
                Return CType(Me("median_income"), String)
            End Get
            Set(ByVal value As String)
                Me("median_income") = value
            End Set
        End Property

        Public Property tract_msa_income_percent() As String
            Get
                If Me.IsNull("tract_msa_income_percent") Then Return Nothing
                Return CType(Me("tract_msa_income_percent"), String)
            End Get
            Set(ByVal value As String)
                Me("tract_msa_income_percent") = value
            End Set
        End Property

        Public Property owner_occ_units() As String
            Get
                If Me.IsNull("owner_occ_units") Then Return Nothing
                Return CType(Me("owner_occ_units"), String)
            End Get
            Set(ByVal value As String)
                Me("owner_occ_units") = value
            End Set
        End Property

        Public Property owner_occ_1_to_4_family() As String
            Get
                If Me.IsNull("owner_occ_1_to_4_family") Then Return Nothing
                Return CType(Me("owner_occ_1_to_4_family"), String)
            End Get
            Set(ByVal value As String)
                Me("owner_occ_1_to_4_family") = value
            End Set
        End Property

        ''' <summary>
        ''' The column this property uses is the last one added in the table constructor.
        ''' </summary>
        Public Property app_date_pre_2004() As String
            Get
                If Me.IsNull("app_date_pre_2004") Then Return Nothing
                Return CType(Me("app_date_pre_2004"), String)
            End Get
            Set(ByVal value As String)
                Me("app_date_pre_2004") = value
            End Set
        End Property
    End Class
End Class
