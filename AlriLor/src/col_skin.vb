''' <summary>
''' Typed list of skins, kept in insertion order.
''' </summary>
Public Class col_skin
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_skin
        Get
            Return InnerList.Item(e_index)
        End Get
        Set(ByVal value As cls_skin)
            InnerList.Item(e_index) = value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_skin)
        InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Returns the first skin whose name equals e_name, or Nothing. A later duplicate is never
    ''' found.
    ''' </summary>
    Public Function get_item_by_name(ByVal e_name As String) As cls_skin
        For Each l_skin As cls_skin In InnerList
            If l_skin.name = e_name Then
                Return l_skin
            End If
        Next
        Return Nothing
    End Function
End Class
