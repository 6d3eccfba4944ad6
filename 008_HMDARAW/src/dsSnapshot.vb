''' <summary>
''' The snapshot history kept in snapshot.xml: one row per saved snapshot, with its title,
''' criteria strings, file and row count.
''' </summary>
<Serializable()> _
Public Class dsSnapshot
    Inherits DataSet

    ''' <summary>
    ''' The only table instance; the constructor creates it and SnapShotHistory always returns this
    ''' same object.
    ''' </summary>
    Private _tableSnapShotHistory As SnapShotHistoryDataTable

    Public Sub New()
        MyBase.New()
        Me.DataSetName = "dsSnapshot"
        ' Adding the table to Tables makes it part of the DataSet, so anything done through the
        ' DataSet, such as reading or writing XML, includes it.
        _tableSnapShotHistory = New SnapShotHistoryDataTable
        Me.Tables.Add(_tableSnapShotHistory)
    End Sub

    Public ReadOnly Property SnapShotHistory() As SnapShotHistoryDataTable
        Get
            Return _tableSnapShotHistory
        End Get
    End Property

    Public Class SnapShotHistoryDataTable
        Inherits DataTable

        Public Sub New()
            ' DataSet XML reading and writing match on the table name and the column names, so
            ' these must stay in step with an existing snapshot.xml.
            MyBase.New("SnapShotHistory")
            ' add_date_time is stored as text, not as a DateTime, so no date parsing or formatting
            ' happens here.
            Me.Columns.Add("add_date_time", GetType(String))
            Me.Columns.Add("report_desc", GetType(String))
            Me.Columns.Add("main_selection", GetType(String))
            Me.Columns.Add("ext_selection", GetType(String))
            Me.Columns.Add("file_name", GetType(String))
            Me.Columns.Add("file_path", GetType(String))
            ' row_count is the only non-string column.
            Me.Columns.Add("row_count", GetType(Integer))
        End Sub

        Public Function NewSnapShotHistoryRow() As SnapShotHistoryRow
            ' NewRow goes through the NewRowFromBuilder override below, so the cast always
            ' succeeds. The row is detached until AddSnapShotHistoryRow adds it.
            Return CType(Me.NewRow(), SnapShotHistoryRow)
        End Function

        Public Sub AddSnapShotHistoryRow(ByVal row As SnapShotHistoryRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Every row this table creates, including rows loaded from a file, becomes a
        ''' SnapShotHistoryRow, so the typed properties work on all of them.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New SnapShotHistoryRow(builder)
        End Function

        ''' <summary>
        ''' Tells DataTable which row class it holds, so the table and NewRowFromBuilder agree on
        ''' the row type.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(SnapShotHistoryRow)
        End Function
    End Class

    ''' <summary>A null field reads as Nothing (0 for a number).</summary>
    Public Class SnapShotHistoryRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so rows are created only through the table's NewRow and never stand alone.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property add_date_time() As String
            Get
                ' The IsNull test comes before the cast because casting a DBNull value to String
                ' would throw.
                If Me.IsNull("add_date_time") Then Return Nothing
                Return CType(Me("add_date_time"), String)
            End Get
            Set(ByVal value As String)
                Me("add_date_time") = value
            End Set
        End Property

        Public Property report_desc() As String
            Get
                If Me.IsNull("report_desc") Then Return Nothing
                Return CType(Me("report_desc"), String)
            End Get
            Set(ByVal value As String)
                Me("report_desc") = value
            End Set
        End Property

        Public Property main_selection() As String
            Get
                If Me.IsNull("main_selection") Then Return Nothing
                Return CType(Me("main_selection"), String)
            End Get
            Set(ByVal value As String)
                Me("main_selection") = value
            End Set
        End Property

        Public Property ext_selection() As String
            Get
                If Me.IsNull("ext_selection") Then Return Nothing
                Return CType(Me("ext_selection"), String)
            End Get
            Set(ByVal value As String)
                Me("ext_selection") = value
            End Set
        End Property

        Public Property file_name() As String
            Get
                If Me.IsNull("file_name") Then Return Nothing
                Return CType(Me("file_name"), String)
            End Get
            Set(ByVal value As String)
                Me("file_name") = value
            End Set
        End Property

        Public Property file_path() As String
            Get
                If Me.IsNull("file_path") Then Return Nothing
                Return CType(Me("file_path"), String)
            End Get
            Set(ByVal value As String)
                Me("file_path") = value
            End Set
        End Property

        Public Property row_count() As Integer
            Get
                ' Returning Nothing from an Integer property yields 0, so a null row_count and a
                ' stored 0 read the same.
                If Me.IsNull("row_count") Then Return Nothing
                Return CType(Me("row_count"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("row_count") = value
            End Set
        End Property
    End Class
End Class
