''' <summary>
''' Describes a room and its components, and exposes it to list views as a hashtable that includes a
''' filter string selecting rows whose list_item_room_id equals the room's num; col_room stores
''' rooms in insertion order and looks them up by num or by name with linear scans that return the
''' first match or Nothing.
''' </summary>
Public Class cls_room
    Implements ZalviVo.DomotixProperties.i_listview_data

    Public num As Long
    Public name As String
    Public components As col_component
    Public type As String

    Public Overrides Function ToString() As String
        Return name
    End Function
    Public Function get_listview_data() As Hashtable Implements ZalviVo.DomotixProperties.i_listview_data.get_listview_data
        Dim res As New Hashtable()

        res.Add("list_item_name", name)
        res.Add("list_item_num", num)
        res.Add("list_item_type", type)

        ' For num 3 this builds the text list_item_room_id=3.
        res.Add("list_item_component_filter", "list_item_room_id" & "=" & num)
        Return res
    End Function

End Class
Public Class col_room
    Inherits CollectionBase
    Default Public Property item(ByVal e_index As Integer) As cls_room
        Get
            Return CType(InnerList(e_index), cls_room)
        End Get

        Set(ByVal Value As cls_room)
            InnerList(e_index) = Value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_room)
        InnerList.Add(e_value)
    End Sub

    Public Function get_item_by_num(ByVal e_num As Long) As cls_room
        Dim l_item As cls_room
        For Each l_item In InnerList
            If l_item.num = e_num Then Return l_item
        Next
    End Function

    Public Function get_item_by_name(ByVal e_name As String) As cls_room
        Dim l_item As cls_room
        For Each l_item In InnerList
            If l_item.name = e_name Then Return l_item
        Next
    End Function

    Public Function get_as_arraylist() As ArrayList
        ' Returns the collection's own inner list, not a copy, so any change made through it
        ' alters this collection.
        Return InnerList
    End Function
End Class
