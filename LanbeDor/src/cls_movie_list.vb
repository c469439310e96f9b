''' <summary>
''' A typed collection of cls_movie_tags over CollectionBase's inner list. The default indexer and
''' add read and write that list directly. return_movie_list_as_arraylist returns the titles, one
''' per movie, in list order.
''' </summary>
Public Class cls_movie_list
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_movie_tags
        Get
            Return Me.InnerList(e_index)
        End Get
        Set(ByVal Value As cls_movie_tags)
            Me.InnerList(e_index) = Value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_movie_tags)
        Me.InnerList.Add(e_value)
    End Sub

    Public Function return_movie_list_as_arraylist() As ArrayList
        Dim result As New ArrayList
        Dim movie As cls_movie_tags

        For Each movie In Me.List
            result.Add(movie.title)
        Next

        Return result
    End Function
End Class
