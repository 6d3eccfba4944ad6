''' <summary>
''' Institutions (transmittal sheet and panel) as the institution search and the exports read them:
''' the columns of TSSearchSQL, filled by SqlCeDataAdapter.Fill(ds, "hmda_panel_ts").
''' </summary>
<Serializable()> _
Public Class dsPanelTS
    Inherits DataSet

    ''' <summary>
    ''' The set's only table. The constructor creates it, and hmda_panel_ts returns this same
    ''' object.
    ''' </summary>
    Private _tablehmda_panel_ts As hmda_panel_tsDataTable

    ''' <summary>
    ''' The typed table is in Tables before any caller can fill the set, so a fill into
    ''' "hmda_panel_ts" lands in this typed table.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.DataSetName = "dsPanelTS"
        _tablehmda_panel_ts = New hmda_panel_tsDataTable
        Me.Tables.Add(_tablehmda_panel_ts)
    End Sub

    ''' <summary>
    ''' Typed access to the table, so callers get hmda_panel_tsRow properties without casting rows.
    ''' </summary>
    Public ReadOnly Property hmda_panel_ts() As hmda_panel_tsDataTable
        Get
            Return _tablehmda_panel_ts
        End Get
    End Property

    ''' <summary>
    ''' Typed table of 31 columns. year, panel_region, panel_other_lender, record_count and
    ''' depostype are Integer, panel_assets is Long, and the rest are String.
    ''' </summary>
    Public Class hmda_panel_tsDataTable
        Inherits DataTable

        Public Sub New()
            ' This name must equal the one given to Fill(ds, "hmda_panel_ts"). Under any other
            ' name the adapter would add a new plain table and put the rows there instead.
            MyBase.New("hmda_panel_ts")
            ' Fill matches query columns to these by name and stores values under the declared
            ' types. A result column whose name is not listed here is added to the table as a new
            ' column.
            Me.Columns.Add("year", GetType(Integer))
            Me.Columns.Add("respid", GetType(String))
            Me.Columns.Add("agycd", GetType(String))
            Me.Columns.Add("panel_name", GetType(String))
            Me.Columns.Add("panel_city", GetType(String))
            Me.Columns.Add("panel_state", GetType(String))
            ' panel_region is an Integer, so a stored "07" becomes 7. Its leading zero is not kept
            ' when the value is later written out as text.
            Me.Columns.Add("panel_region", GetType(Integer))
            ' panel_assets is Long because the layout's Assets field is 10 digits wide. 9999999999
            ' exceeds Integer.MaxValue, 2147483647, while a Long holds it.
            Me.Columns.Add("panel_assets", GetType(Long))
            ' panel_other_lender is an Integer like panel_region, so a null reads as 0 through its
            ' property.
            Me.Columns.Add("panel_other_lender", GetType(Integer))
            ' The ts_ and parent_ name and address columns are all text, so ts_zip and ts_tax_id
            ' keep leading zeros and any separators as stored.
            Me.Columns.Add("ts_name", GetType(String))
            Me.Columns.Add("ts_address", GetType(String))
            Me.Columns.Add("ts_city", GetType(String))
            Me.Columns.Add("ts_state", GetType(String))
            Me.Columns.Add("ts_zip", GetType(String))
            Me.Columns.Add("ts_tax_id", GetType(String))
            Me.Columns.Add("parent_name", GetType(String))
            Me.Columns.Add("parent_address", GetType(String))
            Me.Columns.Add("parent_city", GetType(String))
            Me.Columns.Add("parent_state", GetType(String))
            Me.Columns.Add("parent_zip", GetType(String))
            ' record_count is an Integer, so it holds counts up to 2147483647.
            Me.Columns.Add("record_count", GetType(Integer))
            ' validity_error is text, so a value of spaces is kept as spaces and is not treated as
            ' null.
            Me.Columns.Add("validity_error", GetType(String))
            ' The topholder_, rssdid and fips columns are text even where they hold digits, so
            ' comparisons between them are string comparisons.
            Me.Columns.Add("topholder_rssdid", GetType(String))
            Me.Columns.Add("topholder_name", GetType(String))
            Me.Columns.Add("topholder_city", GetType(String))
            Me.Columns.Add("topholder_state", GetType(String))
            Me.Columns.Add("topholder_country", GetType(String))
            Me.Columns.Add("respondent_rssdid", GetType(String))
            Me.Columns.Add("parent_rssdid", GetType(String))
            Me.Columns.Add("respondent_fips", GetType(String))
            ' depostype is the last column and another Integer; a null reads as 0 through its
            ' property.
            Me.Columns.Add("depostype", GetType(Integer))
        End Sub

        ''' <summary>
        ''' Returns a detached row with every column DBNull. Its CType depends on NewRowFromBuilder
        ''' returning hmda_panel_tsRow.
        ''' </summary>
        Public Function Newhmda_panel_tsRow() As hmda_panel_tsRow
            Return CType(Me.NewRow(), hmda_panel_tsRow)
        End Function

        ''' <summary>
        ''' Rows.Add throws ArgumentException if the row already belongs to a table, so each new row
        ''' is added once.
        ''' </summary>
        Public Sub Addhmda_panel_tsRow(ByVal row As hmda_panel_tsRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' DataTable calls this whenever it creates a row, including rows it builds while being
        ''' filled, so every row it creates is hmda_panel_tsRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New hmda_panel_tsRow(builder)
        End Function

        ''' <summary>
        ''' Reports the same row class that NewRowFromBuilder builds; the two must stay in step.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(hmda_panel_tsRow)
        End Function
    End Class

    ''' <summary>A null field reads as Nothing (0 for a number).</summary>
    Public Class hmda_panel_tsRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so rows are created through the table's NewRow, which supplies the builder.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' Returns 0 for a null year. Code that must tell a missing year from a real one checks
        ''' IsNull("year") before using this property.
        ''' </summary>
        Public Property year() As Integer
            Get
                If Me.IsNull("year") Then Return Nothing
                Return CType(Me("year"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("year") = value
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

        Public Property agycd() As String
            Get
                If Me.IsNull("agycd") Then Return Nothing
                Return CType(Me("agycd"), String)
            End Get
            Set(ByVal value As String)
                Me("agycd") = value
            End Set
        End Property

        Public Property panel_name() As String
            Get
                If Me.IsNull("panel_name") Then Return Nothing
                Return CType(Me("panel_name"), String)
            End Get
            Set(ByVal value As String)
                Me("panel_name") = value
            End Set
        End Property

        Public Property panel_city() As String
            Get
                If Me.IsNull("panel_city") Then Return Nothing
                Return CType(Me("panel_city"), String)
            End Get
            Set(ByVal value As String)
                Me("panel_city") = value
            End Set
        End Property

        Public Property panel_state() As String
            Get
                If Me.IsNull("panel_state") Then Return Nothing
                Return CType(Me("panel_state"), String)
            End Get
            Set(ByVal value As String)
                Me("panel_state") = value
            End Set
        End Property

        ''' <summary>
        ''' A null region and region 0 both read as 0 here.
        ''' </summary>
        Public Property panel_region() As Integer
            Get
                If Me.IsNull("panel_region") Then Return Nothing
                Return CType(Me("panel_region"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("panel_region") = value
            End Set
        End Property

        Public Property panel_assets() As Long
            Get
                If Me.IsNull("panel_assets") Then Return Nothing
                ' The CType to Long succeeds because the column is typed Long, so the stored value
                ' is already a Long.
                Return CType(Me("panel_assets"), Long)
            End Get
            Set(ByVal value As Long)
                ' Takes a Long, so the setter can't store null. Clearing the value goes through
                ' the row indexer with DBNull.Value.
                Me("panel_assets") = value
            End Set
        End Property

        Public Property panel_other_lender() As Integer
            Get
                If Me.IsNull("panel_other_lender") Then Return Nothing
                Return CType(Me("panel_other_lender"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("panel_other_lender") = value
            End Set
        End Property

        Public Property ts_name() As String
            Get
                If Me.IsNull("ts_name") Then Return Nothing
                Return CType(Me("ts_name"), String)
            End Get
            Set(ByVal value As String)
                Me("ts_name") = value
            End Set
        End Property

        Public Property ts_address() As String
            Get
                If Me.IsNull("ts_address") Then Return Nothing
                Return CType(Me("ts_address"), String)
            End Get
            Set(ByVal value As String)
                Me("ts_address") = value
            End Set
        End Property

        Public Property ts_city() As String
            Get
                If Me.IsNull("ts_city") Then Return Nothing
                Return CType(Me("ts_city"), String)
            End Get
            Set(ByVal value As String)
                Me("ts_city") = value
            End Set
        End Property

        Public Property ts_state() As String
            Get
                If Me.IsNull("ts_state") Then Return Nothing
                Return CType(Me("ts_state"), String)
            End Get
            Set(ByVal value As String)
                Me("ts_state") = value
            End Set
        End Property

        Public Property ts_zip() As String
            Get
                If Me.IsNull("ts_zip") Then Return Nothing
                Return CType(Me("ts_zip"), String)
            End Get
            Set(ByVal value As String)
                Me("ts_zip") = value
            End Set
        End Property

        Public Property ts_tax_id() As String
            Get
                If Me.IsNull("ts_tax_id") Then Return Nothing
                Return CType(Me("ts_tax_id"), String)
            End Get
            Set(ByVal value As String)
                Me("ts_tax_id") = value
            End Set
        End Property

        Public Property parent_name() As String
            Get
                If Me.IsNull("parent_name") Then Return Nothing
                Return CType(Me("parent_name"), String)
            End Get
            Set(ByVal value As String)
                Me("parent_name") = value
            End Set
        End Property

        Public Property parent_address() As String
            Get
                If Me.IsNull("parent_address") Then Return Nothing
                Return CType(Me("parent_address"), String)
            End Get
            Set(ByVal value As String)
                Me("parent_address") = value
            End Set
        End Property

        Public Property parent_city() As String
            Get
                If Me.IsNull("parent_city") Then Return Nothing
                Return CType(Me("parent_city"), String)
            End Get
            Set(ByVal value As String)
                Me("parent_city") = value
            End Set
        End Property

        Public Property parent_state() As String
            Get
                If Me.IsNull("parent_state") Then Return Nothing
                Return CType(Me("parent_state"), String)
            End Get
            Set(ByVal value As String)
                Me("parent_state") = value
            End Set
        End Property

        Public Property parent_zip() As String
            Get
                If Me.IsNull("parent_zip") Then Return Nothing
                Return CType(Me("parent_zip"), String)
            End Get
            Set(ByVal value As String)
                Me("parent_zip") = value
            End Set
        End Property

        ''' <summary>
        ''' Reads 0 both for a null count and for a real count of zero.
        ''' </summary>
        Public Property record_count() As Integer
            Get
                If Me.IsNull("record_count") Then Return Nothing
                Return CType(Me("record_count"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("record_count") = value
            End Set
        End Property

        Public Property validity_error() As String
            Get
                If Me.IsNull("validity_error") Then Return Nothing
                ' The string comes back untrimmed, including any trailing spaces it was stored
                ' with.
                Return CType(Me("validity_error"), String)
            End Get
            Set(ByVal value As String)
                Me("validity_error") = value
            End Set
        End Property

        Public Property topholder_rssdid() As String
            Get
                If Me.IsNull("topholder_rssdid") Then Return Nothing
                Return CType(Me("topholder_rssdid"), String)
            End Get
            Set(ByVal value As String)
                Me("topholder_rssdid") = value
            End Set
        End Property

        Public Property topholder_name() As String
            Get
                If Me.IsNull("topholder_name") Then Return Nothing
                Return CType(Me("topholder_name"), String)
            End Get
            Set(ByVal value As String)
                Me("topholder_name") = value
            End Set
        End Property

        Public Property topholder_city() As String
            Get
                If Me.IsNull("topholder_city") Then Return Nothing
                Return CType(Me("topholder_city"), String)
            End Get
            Set(ByVal value As String)
                Me("topholder_city") = value
            End Set
        End Property

        Public Property topholder_state() As String
            Get
                If Me.IsNull("topholder_state") Then Return Nothing
                Return CType(Me("topholder_state"), String)
            End Get
            Set(ByVal value As String)
                Me("topholder_state") = value
            End Set
        End Property

        Public Property topholder_country() As String
            Get
                If Me.IsNull("topholder_country") Then Return Nothing
                Return CType(Me("topholder_country"), String)
            End Get
            Set(ByVal value As String)
                Me("topholder_country") = value
            End Set
        End Property

        ''' <summary>
        ''' Kept as text, so an ID with leading zeros compares equal only to the same text, not to
        ''' its numeric value.
        ''' </summary>
        Public Property respondent_rssdid() As String
            Get
                If Me.IsNull("respondent_rssdid") Then Return Nothing
                Return CType(Me("respondent_rssdid"), String)
            End Get
            Set(ByVal value As String)
                Me("respondent_rssdid") = value
            End Set
        End Property

        Public Property parent_rssdid() As String
            Get
                If Me.IsNull("parent_rssdid") Then Return Nothing
                Return CType(Me("parent_rssdid"), String)
            End Get
            Set(ByVal value As String)
                Me("parent_rssdid") = value
            End Set
        End Property

        Public Property respondent_fips() As String
            Get
                If Me.IsNull("respondent_fips") Then Return Nothing
                Return CType(Me("respondent_fips"), String)
            End Get
            Set(ByVal value As String)
                Me("respondent_fips") = value
            End Set
        End Property

        Public Property depostype() As Integer
            Get
                ' Like the other Integer properties, this maps a null to 0.
                If Me.IsNull("depostype") Then Return Nothing
                Return CType(Me("depostype"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("depostype") = value
            End Set
        End Property
    End Class
End Class
