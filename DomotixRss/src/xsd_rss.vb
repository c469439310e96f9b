''' <summary>
''' The feed list kept in rss_streams.xml: table tbl_rss, one row a feed, keyed by the
''' auto-increment rss_num.
''' </summary>
Public Class xsd_rss
    Inherits DataSet

    Private _tbl_rss As tbl_rssDataTable

    Public Sub New()
        DataSetName = "xsd_rss"
        _tbl_rss = New tbl_rssDataTable
        Tables.Add(_tbl_rss)
    End Sub

    Public ReadOnly Property tbl_rss() As tbl_rssDataTable
        Get
            Return _tbl_rss
        End Get
    End Property

    Public Class tbl_rssDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("tbl_rss")
            Dim l_num As DataColumn = Columns.Add("rss_num", GetType(Integer))
            l_num.AutoIncrement = True
            l_num.AutoIncrementSeed = 1
            Columns.Add("rss_name", GetType(String))
            Columns.Add("rss_url", GetType(String))
            PrimaryKey = New DataColumn() {l_num}
        End Sub

        Public Function Newtbl_rssRow() As tbl_rssRow
            Return CType(NewRow(), tbl_rssRow)
        End Function

        Public Function FindByrss_num(ByVal e_rss_num As Integer) As tbl_rssRow
            Return CType(Rows.Find(e_rss_num), tbl_rssRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal e_builder As DataRowBuilder) As DataRow
            Return New tbl_rssRow(e_builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(tbl_rssRow)
        End Function
    End Class

    Public Class tbl_rssRow
        Inherits DataRow

        Friend Sub New(ByVal e_builder As DataRowBuilder)
            MyBase.New(e_builder)
        End Sub

        Public Property rss_num() As Integer
            Get
                Return CInt(Me("rss_num"))
            End Get
            Set(ByVal value As Integer)
                Me("rss_num") = value
            End Set
        End Property

        Public Property rss_name() As String
            Get
                Return CStr(Me("rss_name"))
            End Get
            Set(ByVal value As String)
                Me("rss_name") = value
            End Set
        End Property

        Public Property rss_url() As String
            Get
                Return CStr(Me("rss_url"))
            End Get
            Set(ByVal value As String)
                Me("rss_url") = value
            End Set
        End Property
    End Class
End Class
