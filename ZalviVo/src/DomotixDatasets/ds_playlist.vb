Namespace DomotixDatasets
    ''' <summary>
    ''' A playlist of songs known by their id (the Deezer player's), saved as playlist.xml.
    ''' </summary>
    <Serializable()> _
    Public Class ds_playlist
        Inherits DataSet

        Public ReadOnly tbl_playlist As tbl_playlistDataTable

        Public Sub New()
            DataSetName = "ds_playlist"
            tbl_playlist = New tbl_playlistDataTable
            Tables.Add(tbl_playlist)
        End Sub

        Public Class tbl_playlistDataTable
            Inherits DataTable
            Implements IEnumerable

            Public Sub New()
                MyBase.New("tbl_playlist")
                For Each l_column As String In New String() {"title", "artist", "album"}
                    Columns.Add(l_column, GetType(String))
                Next
                Columns.Add("id", GetType(Long))
            End Sub

            Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return Rows.GetEnumerator
            End Function

            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New tbl_playlistRow(builder)
            End Function

            Protected Overrides Function GetRowType() As Type
                Return GetType(tbl_playlistRow)
            End Function
        End Class

        Public Class tbl_playlistRow
            Inherits DataRow

            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub

            Public Property title() As String
                Get
                    Return Me("title").ToString
                End Get
                Set(ByVal value As String)
                    Me("title") = value
                End Set
            End Property

            Public Property artist() As String
                Get
                    Return Me("artist").ToString
                End Get
                Set(ByVal value As String)
                    Me("artist") = value
                End Set
            End Property

            Public Property album() As String
                Get
                    Return Me("album").ToString
                End Get
                Set(ByVal value As String)
                    Me("album") = value
                End Set
            End Property

            Public Property id() As Long
                Get
                    Return CLng(Me("id"))
                End Get
                Set(ByVal value As Long)
                    Me("id") = value
                End Set
            End Property
        End Class
    End Class
End Namespace
