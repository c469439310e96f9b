Imports ZalviVo
Imports System.Threading

''' <summary>
''' The other half of the module: the searches and category listings that fill list_movies.
''' </summary>
Partial Public Class dailymotion

    ''' <summary>
    ''' Asks for the words to look for, then lists the videos found, page after page, on t. An
    ''' empty or cancelled entry leaves the list as it is.
    ''' </summary>
    Public Sub search(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_argument As String = cls_binder.dialog_manager.show_keyboard(DomotixTools.cls_translation.get_translation("dailymotion", "cat_search"), "")
        If l_argument = "" Then Exit Sub
        obj_grabber.search_argument = l_argument
        start_grabber(AddressOf obj_grabber.search)
    End Sub

    ''' <summary>
    ''' e_param is a list_item_code of list_category: "search" asks for a search, "favorites"
    ''' lists the favourites, any other code lists the videos of that category.
    ''' </summary>
    Public Sub browse_category(ByVal e_param As Object, ByVal e_param2 As Object)
        Select Case e_param.ToString
            Case "search"
                search(Nothing, Nothing)
            Case "favorites"
                If Not IsNothing(t) Then t.Abort() : t = Nothing
                list_movies.clear()
                For Each l_result As cls_result In obj_favorites.get_list
                    list_movies.add_item(result_to_listview_data(l_result, True), False)
                Next
                list_movies.update_your_target()
            Case Else
                obj_grabber.browse_argument = e_param.ToString
                start_grabber(AddressOf obj_grabber.browse_per_category)
        End Select
    End Sub

    ''' <summary>
    ''' Only one listing runs at a time: a new one aborts the one still running.
    ''' </summary>
    Private Sub start_grabber(ByVal e_job As ThreadStart)
        If Not IsNothing(t) Then t.Abort()
        list_movies.clear()
        list_movies.update_your_target()
        is_downloading.value = True
        t = New Thread(e_job)
        t.Name = "thread_dailymotion"
        t.IsBackground = True
        t.Start()
    End Sub

End Class
