Imports DomotixTools
Imports System.Web
Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Public Class cls_dialog_image_searcher
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public WithEvents list_image_searcher As cls_property_list
    Public return_value As Image
    Public return_value_url As String

    Public Sub New()
        MyBase.New("dialog_image_searcher")
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)
        message = New cls_property_string("message", module_name)
        list_image_searcher = New cls_property_list("list_image_searcher", module_name)

        e_properties.add(message)
        e_properties.add(list_image_searcher)

    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)

        list_image_searcher.declare_methods(e_methods)
        e_methods.add("validate", New cls_method.dlg_method(AddressOf validate), "valider", "Aucun")
        e_methods.add("cancel", New cls_method.dlg_method(AddressOf cancel), "annuler", "Aucun")
    End Sub

    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Returns the full image address from field 4, not the thumbnail. return_value stays
        ' Nothing on both exits.
        return_value_url = list_image_searcher.current_item.value.Item("list_item_url").ToString()
        return_value = Nothing
        has_finish = True
    End Sub

    Private Sub cancel(ByVal e_param As Object, ByVal e_param2 As Object)
        return_value = Nothing
        ' An empty address marks cancellation.
        return_value_url = ""
        has_finish = True
    End Sub

    Public Sub search(ByVal e_keyword As String)
        Dim l_regexpr As System.Text.RegularExpressions.Regex
        Dim l_result As String
        Dim l_url As String
        Dim l_match As System.Text.RegularExpressions.Match
        Dim l_index, l_size As Integer
        Dim l_image As Image
        Dim l_url_image, l_url_external_image As String
        Dim l_item As cls_listview_data

        l_url = "http://images.google.fr/images?q=" & HttpUtility.UrlEncode(e_keyword) & "&svnum=10&hl=fr&lr=&sa=G"
        l_result = cls_http.instance().get_url(l_url)

        ' Cleared before parsing, so a search with no matches leaves an empty list.
        list_image_searcher.clear()

        ' Captures the first sixteen quoted fields of each "dyn.Img" call as groups 1 to 16. The
        ' unquoted rest, up to the semicolon, is group 17.
        l_regexpr = New System.Text.RegularExpressions.Regex("dyn.Img.""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",""([^""]*)"",([^;]*);", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        If l_regexpr.IsMatch(l_result) Then
            l_index = 1
            l_size = l_regexpr.Matches(l_result).Count

            For Each l_match In l_regexpr.Matches(l_result)
                ' Progress reads "index / total", e.g. "3 / 12" for the third of twelve matches.
                cls_binder.dialog_manager.show_wait(cls_translation.get_translation("presentation", "downloading_images", CStr(l_index) & " / " & CStr(l_size)))

                l_url_image = l_match.Groups.Item(4).Value
                ' The thumbnail address is the base in field 15 plus "?q=tbn:" and the identifier
                ' in field 3. A failed download yields no list item.
                l_url_external_image = l_match.Groups.Item(15).Value & "?q=tbn:" & l_match.Groups.Item(3).Value
                l_image = cls_http.instance().get_picture(l_url_external_image, False)

                ' Failed thumbnails are skipped, but the counter still advances, so the list can
                ' hold fewer items than the total shown.
                If Not IsNothing(l_image) Then
                    l_item = New cls_listview_data()
                    l_item.add_info("list_item_image", l_image)
                    l_item.add_info("list_item_url", l_url_image)
                    l_item.add_info("list_item_info", l_match.Groups.Item(10).Value)
                    list_image_searcher.add_item(l_item, True)
                End If

                l_index = l_index + 1
            Next
        End If
    End Sub
End Class
