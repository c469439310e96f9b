Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The favourite pages, a name and an address each, kept in favorites.xml in the module's folder
''' and shown in list_favorites (list_item_name, list_item_url).
''' </summary>
Public Class cls_favorites

    Public list_favorites As cls_property_list

    Private ds As New ds_favorites
    Private xml_path As String

    Public Sub New(ByVal e_module_directory As String)
        xml_path = e_module_directory & "favorites.xml"
        If IO.File.Exists(xml_path) Then ds.ReadXml(xml_path)
    End Sub

    Public Sub fill_list()
        list_favorites.clear()
        For Each l_row As ds_favorites.tbl_favoritesRow In ds.tbl_favorites.Rows
            Dim l_data As New cls_listview_data
            l_data.add_info("list_item_name", l_row.fav_name)
            l_data.add_info("list_item_url", l_row.fav_url)
            list_favorites.add_item(l_data, False)
        Next
        list_favorites.update_your_target()
    End Sub

    Public Sub add_favorite(ByVal e_name As String, ByVal e_url As String)
        ds.tbl_favorites.Addtbl_favoritesRow(e_name, e_url)
        save()
    End Sub

    ''' <summary>
    ''' Deletes the first favourite of that name; an unknown name changes nothing.
    ''' </summary>
    Public Sub delete_favorite(ByVal e_name As String)
        For Each l_row As ds_favorites.tbl_favoritesRow In ds.tbl_favorites.Rows
            If l_row.fav_name = e_name Then
                ds.tbl_favorites.Removetbl_favoritesRow(l_row)
                save()
                Exit Sub
            End If
        Next
    End Sub

    Private Sub save()
        ds.WriteXml(xml_path)
        fill_list()
    End Sub

End Class
