''' <summary>
''' The skin's screens, found by name.
''' </summary>
Public Class col_screen
    Inherits CollectionBase

    Public Sub add(ByVal e_screen As cls_screen)
        Me.InnerList.Add(e_screen)
    End Sub

    ''' <summary>
    ''' The first screen with that name, or Nothing.
    ''' </summary>
    Public Function get_item_by_name(ByVal e_name As String) As cls_screen
        For Each l_screen As cls_screen In Me.InnerList
            If l_screen.name = e_name Then Return l_screen
        Next
        Return Nothing
    End Function
End Class
