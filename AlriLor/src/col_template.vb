''' <summary>
''' Typed list of templates, kept in insertion order.
''' </summary>
Public Class col_template
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_template
        Get
            Return InnerList.Item(e_index)
        End Get
        Set(ByVal value As cls_template)
            InnerList.Item(e_index) = value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_template)
        InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Returns the first template named e_name, or Nothing when none matches. Later duplicates stay
    ''' hidden.
    ''' </summary>
    Public Function get_item_by_name(ByVal e_name As String) As cls_template
        For Each l_template As cls_template In InnerList
            If l_template.name = e_name Then
                Return l_template
            End If
        Next
        Return Nothing
    End Function
End Class
