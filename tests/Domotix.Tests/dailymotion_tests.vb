Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The online-video plug-in (MiraLix dailymotion) as the program loads it, against the video site of
''' the web stand-in.
''' </summary>
Public Class dailymotion_tests
    Implements IDisposable
    Private dialog As New test_dialog

    Public Sub New()
        test_env.start_program()
        test_env.start_web()
        Environment.SetEnvironmentVariable("TEMP", Path.GetTempPath)
        dialog.install()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

    ''' <summary>
    ''' Runs a method of the module and waits for the listing it starts.
    ''' </summary>
    Private Function run(ByVal e_method As String, Optional ByVal e_param As Object = Nothing) As col_listview_data
        cls_binder.execute("dailymotion." & e_method, e_param, Nothing)
        Dim l_module As Object = cls_binder.h_modules.get_item_by_name("dailymotion").objet
        Dim l_thread As Threading.Thread = test_env.field(l_module, "t")
        If Not IsNothing(l_thread) Then l_thread.Join(60000)
        Return CType(cls_binder.get_property("dailymotion", "list_movies"), cls_property_list).value
    End Function

    Private Shared Function titles(ByVal e_list As col_listview_data) As String()
        Return e_list.Cast(Of cls_listview_data).Select(Function(d) d.t_info("list_item_title").ToString).ToArray
    End Function

    <Fact>
    Public Sub search_lists_the_videos_found_with_title_duration_rank_and_thumbnail()
        dialog.keyboard.Enqueue("chat")
        Dim l_list As col_listview_data = run("search")

        Assert.Equal({"Le chat qui joue du piano", "Le chat et la souris", "Un chat qui parle"}, titles(l_list))
        Dim l_item As cls_listview_data = l_list(1)
        Assert.Equal("01:04", l_item.get_info("list_item_duration"))
        Assert.Equal(4D, l_item.get_info("list_item_rank"))
        Assert.Equal(160, CType(l_item.get_info("list_item_image"), Drawing.Image).Width)
        Assert.Equal("http://www.videoviewer.example/tools/daily_motion_visualization.php?url=http://www.dailymotion.com/swf/x1a08", l_item.get_info("list_item_url"))
        Assert.False(CType(cls_binder.get_property("dailymotion", "is_downloading"), cls_property_boolean).value)

        dialog.keyboard.Enqueue("zzz")
        Assert.Empty(run("browse_category", "search"))
        Assert.False(CType(cls_binder.get_property("dailymotion", "is_downloading"), cls_property_boolean).value)
    End Sub

    <Fact>
    Public Sub a_category_lists_its_videos_from_every_page()
        Dim l_categories As col_listview_data = CType(cls_binder.get_property("dailymotion", "list_category"), cls_property_list).value
        Assert.Equal({"Rechercher", "Favoris", "Musique", "Sport", "Animaux", "Courts métrages"}, l_categories.Cast(Of cls_listview_data).Select(Function(d) d.t_info("list_item_name").ToString).ToArray)

        Assert.Equal({"Le chat et la souris", "Chiots dans la neige", "Un chat qui parle", "Les ours du Canada"}, titles(run("browse_category", "animals")))
    End Sub

    <Fact>
    Public Sub favourites_are_added_listed_deleted_and_kept_across_a_restart()
        For Each l_url As String In run("browse_category", "favorites").Cast(Of cls_listview_data).Select(Function(d) d.t_info("list_item_url").ToString).ToArray
            cls_binder.execute("dailymotion.delete_favorite", l_url, Nothing)
        Next
        Dim l_url_bears As String = run("browse_category", "animals")(3).get_info("list_item_url")
        cls_binder.execute("dailymotion.add_to_favorites", l_url_bears, Nothing)

        test_env.restart("dailymotion")
        Dim l_favorites As col_listview_data = run("browse_category", "favorites")
        Assert.Equal({"Les ours du Canada"}, titles(l_favorites))
        Assert.Equal("04:00", l_favorites(0).get_info("list_item_duration"))
        Assert.Equal("1", l_favorites(0).get_info("list_item_favorite"))

        dialog.infos.Clear()
        cls_binder.execute("dailymotion.delete_favorite", l_url_bears, Nothing)
        Assert.Empty(run("browse_category", "favorites"))
        Assert.Contains("La vidéo a bien été supprimée des favoris", dialog.infos)
    End Sub

End Class
