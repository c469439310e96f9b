''' <summary>
''' The favourite videos (tbl_favorites), which cls_favorites keeps in favorites.xml. A column left
''' empty reads back as Nothing.
''' </summary>
<Serializable()> Public Class xsd_favorites
    Inherits DataSet

    Public ReadOnly tbl_favorites As tbl_favoritesDataTable

    Public Sub New()
        DataSetName = "xsd_favorites"
        tbl_favorites = New tbl_favoritesDataTable
        Tables.Add(tbl_favorites)
    End Sub

    Public Class tbl_favoritesDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("tbl_favorites")
            Columns.Add("fav_duration", GetType(String))
            Columns.Add("fav_img_url", GetType(String))
            Columns.Add("fav_rank", GetType(Integer))
            Columns.Add("fav_title", GetType(String))
            Columns.Add("fav_url", GetType(String))
        End Sub

        Public Function Newtbl_favoritesRow() As tbl_favoritesRow
            Return CType(NewRow(), tbl_favoritesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal e_builder As DataRowBuilder) As DataRow
            Return New tbl_favoritesRow(e_builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(tbl_favoritesRow)
        End Function
    End Class

    Public Class tbl_favoritesRow
        Inherits DataRow

        Friend Sub New(ByVal e_builder As DataRowBuilder)
            MyBase.New(e_builder)
        End Sub

        Private Function get_value(ByVal e_column As String) As Object
            If IsDBNull(Me(e_column)) Then Return Nothing
            Return Me(e_column)
        End Function

        Public Property fav_duration() As String
            Get
                Return CStr(get_value("fav_duration"))
            End Get
            Set(ByVal value As String)
                Me("fav_duration") = value
            End Set
        End Property

        Public Property fav_img_url() As String
            Get
                Return CStr(get_value("fav_img_url"))
            End Get
            Set(ByVal value As String)
                Me("fav_img_url") = value
            End Set
        End Property

        Public Property fav_rank() As Integer
            Get
                Return CInt(get_value("fav_rank"))
            End Get
            Set(ByVal value As Integer)
                Me("fav_rank") = value
            End Set
        End Property

        Public Property fav_title() As String
            Get
                Return CStr(get_value("fav_title"))
            End Get
            Set(ByVal value As String)
                Me("fav_title") = value
            End Set
        End Property

        Public Property fav_url() As String
            Get
                Return CStr(get_value("fav_url"))
            End Get
            Set(ByVal value As String)
                Me("fav_url") = value
            End Set
        End Property
    End Class

End Class
