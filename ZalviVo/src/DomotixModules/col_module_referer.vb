' Typed list of cls_module_referer built on CollectionBase, with lookups by name.
Namespace DomotixModules
    Public Class col_module_referer
        Inherits CollectionBase

        Public Default Property item(ByVal e_index As Integer) As cls_module_referer
            Get
                ' The stored item is cast back; an index out of range throws from the inner list.
                Return DirectCast(MyBase.InnerList.Item(e_index), cls_module_referer)
            End Get
            Set(ByVal value As cls_module_referer)
                MyBase.InnerList.Item(e_index) = value
            End Set
        End Property

        Public Sub add(ByRef e_value As cls_module_referer)
            MyBase.InnerList.Add(e_value)
        End Sub

        ''' <summary>
        ''' Linear scan in insertion order. When names repeat the first match wins, and Nothing
        ''' means not found.
        ''' </summary>
        Public Function get_item_by_name(ByVal e_name As String) As cls_module_referer
            Dim my_item As cls_module_referer
            For Each my_item In MyBase.InnerList
                If my_item.name = e_name Then Return my_item
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same scan as get_item_by_name, but it only reports whether a match exists.
        ''' </summary>
        Public Function does_module_exist(ByVal e_name As String) As Boolean
            Dim my_item As cls_module_referer
            For Each my_item In MyBase.InnerList
                If my_item.name = e_name Then Return True
            Next
            Return False
        End Function

    End Class
End Namespace
