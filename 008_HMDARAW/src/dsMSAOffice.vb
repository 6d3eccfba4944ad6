''' <summary>
''' The MSA/MD offices of one institution (MSAOfficeSQL), shown by frmMSAOffice.
''' </summary>
<Serializable()> _
Public Class dsMSAOffice
    Inherits DataSet

    ''' <summary>
    ''' The set's only table. The constructor creates it and raw_data_msa_office returns this same
    ''' instance.
    ''' </summary>
    Private _tableraw_data_msa_office As raw_data_msa_officeDataTable

    ''' <summary>
    ''' Creates the table and registers it in Tables, so Tables("raw_data_msa_office") and the
    ''' property reach the same object.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.DataSetName = "dsMSAOffice"
        _tableraw_data_msa_office = New raw_data_msa_officeDataTable
        Me.Tables.Add(_tableraw_data_msa_office)
    End Sub

    Public ReadOnly Property raw_data_msa_office() As raw_data_msa_officeDataTable
        Get
            Return _tableraw_data_msa_office
        End Get
    End Property

    Public Class raw_data_msa_officeDataTable
        Inherits DataTable

        Public Sub New()
            ' TableName used by name-based lookups such as Tables("raw_data_msa_office").
            MyBase.New("raw_data_msa_office")
            ' year is Integer, so a null year and a year of 0 look the same through the year
            ' property. IsNull("year") tells the two apart.
            Me.Columns.Add("year", GetType(Integer))
            ' The other four columns are text, so agycd, respid and msa_code keep any leading
            ' zeros exactly as stored.
            Me.Columns.Add("agycd", GetType(String))
            Me.Columns.Add("respid", GetType(String))
            Me.Columns.Add("msa_code", GetType(String))
            Me.Columns.Add("msa_name", GetType(String))
        End Sub

        ''' <summary>
        ''' Returns a detached typed row. It joins the table only through Addraw_data_msa_officeRow,
        ''' which must be called once per row.
        ''' </summary>
        Public Function Newraw_data_msa_officeRow() As raw_data_msa_officeRow
            Return CType(Me.NewRow(), raw_data_msa_officeRow)
        End Function

        Public Sub Addraw_data_msa_officeRow(ByVal row As raw_data_msa_officeRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Makes this table's rows raw_data_msa_officeRow, which the CType in
        ''' Newraw_data_msa_officeRow relies on. GetRowType names the same class.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New raw_data_msa_officeRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(raw_data_msa_officeRow)
        End Function
    End Class

    ''' <summary>A null field reads as Nothing (0 for a number).</summary>
    Public Class raw_data_msa_officeRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property year() As Integer
            Get
                If Me.IsNull("year") Then Return Nothing
                Return CType(Me("year"), Integer)
            End Get
            Set(ByVal value As Integer)
                ' The setter takes an Integer, so it always stores a number. Returning the column
                ' to null goes through the row indexer with DBNull.Value, not through this
                ' property.
                Me("year") = value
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

        Public Property respid() As String
            Get
                If Me.IsNull("respid") Then Return Nothing
                Return CType(Me("respid"), String)
            End Get
            Set(ByVal value As String)
                Me("respid") = value
            End Set
        End Property

        Public Property msa_code() As String
            Get
                If Me.IsNull("msa_code") Then Return Nothing
                Return CType(Me("msa_code"), String)
            End Get
            Set(ByVal value As String)
                Me("msa_code") = value
            End Set
        End Property

        Public Property msa_name() As String
            Get
                If Me.IsNull("msa_name") Then Return Nothing
                Return CType(Me("msa_name"), String)
            End Get
            Set(ByVal value As String)
                Me("msa_name") = value
            End Set
        End Property
    End Class
End Class
