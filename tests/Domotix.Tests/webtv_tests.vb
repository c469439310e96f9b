Imports ZalviVo

''' <summary>
''' The web TV plug-in (DomotixWebTv) as the program loads it: its catalogue, and its channels played by
''' libvlc from the web stand-in's streams.
''' </summary>
Public Class webtv_tests
    Private dialog As New test_dialog

    Public Sub New()
        test_env.init()
        test_env.start_web()
        media_env.load_plugins("webtv")
        cls_binder.dialog_manager = dialog
    End Sub

    Private Shared Sub run(ByVal e_method As String, Optional ByVal e_param As Object = Nothing)
        media_env.run(Sub() cls_binder.execute("webtv." & e_method, e_param, Nothing))
    End Sub

    Private Shared Function prop(ByVal e_name As String) As Object
        Return CObj(cls_binder.get_property("webtv", e_name)).value
    End Function

    Private Shared Function listed(ByVal e_path As String) As List(Of String)
        Dim l_names As New List(Of String)
        For Each l_item As cls_explorer_item In CType(prop("webtv_explorer"), i_explorer).get_file_list(e_path)
            l_names.Add(l_item.path & " " & l_item.text)
        Next
        Return l_names
    End Function

    <Fact>
    Public Sub catalogue_is_browsed_by_all_country_and_favourites()
        Dim l_countries As New List(Of String)
        For Each l_item As cls_explorer_item In CType(prop("webtv_explorer"), i_explorer).get_folder_list("country")
            l_countries.Add(l_item.path)
        Next

        Assert.Contains("1 France 24", listed("all"))
        Assert.Contains("country\Espagne", l_countries)
        Assert.Equal(New String() {"3 Canal 24 Horas"}, listed("country\Espagne").ToArray)
    End Sub

    <Fact>
    Public Sub channel_plays_with_its_name_country_and_image_then_stops()
        Dim l_vlc As Object = CObj(cls_binder.h_modules.get_item_by_name("webtv").objet).obj_vlc
        run("play", "1")
        Assert.Equal("France 24", prop("current_author"))
        Assert.Equal("France", prop("current_title"))
        Assert.True(media_env.wait_for(Function() l_vlc.TimeGet >= 1))
        run("stop")
        Assert.Equal(-1.0F, l_vlc.PositionGet)

        dialog.keyboard.Enqueue("Sans adresse")
        run("create_webtv")
        run("play", CType(prop("webtv_to_edit"), Hashtable)("num"))
        Assert.Contains("Impossible d'afficher la Web TV", dialog.infos)
        Assert.Equal("", prop("current_author"))
    End Sub

    <Fact>
    Public Sub channel_is_created_edited_and_deleted()
        dialog.keyboard.Enqueue("Arte")
        run("create_webtv")
        Dim l_edited As Hashtable = CType(prop("webtv_to_edit"), Hashtable)
        Dim l_num As Integer = CInt(l_edited("num"))
        For Each l_answer As String In New String() {"Arte HD", "Allemagne", "Culture", "http://tv.webtv.example/arte"}
            dialog.keyboard.Enqueue(l_answer)
        Next
        run("edit_webtv_name")
        run("edit_webtv_country")
        run("edit_webtv_description")
        run("edit_webtv_url")
        dialog.searched_image = New Drawing.Bitmap(8, 6)
        run("edit_webtv_image")
        dialog.keyboard.Enqueue("")
        run("edit_webtv_name")

        l_edited = CType(prop("webtv_to_edit"), Hashtable)
        Assert.Equal("Arte HD", l_edited("name"))
        Assert.Equal("Allemagne", l_edited("country"))
        Assert.Equal("Culture", l_edited("description"))
        Assert.Equal("http://tv.webtv.example/arte", l_edited("url"))
        Assert.Equal(6, CType(l_edited("img"), Drawing.Image).Height)
        Assert.Contains(l_num & " Arte HD", listed("country\Allemagne"))
        Dim l_vlc As Object = CObj(cls_binder.h_modules.get_item_by_name("webtv").objet).obj_vlc
        run("play", l_num)
        Assert.True(media_env.wait_for(Function() l_vlc.PositionGet = -1, 10))

        dialog.yes_no.Enqueue(True)
        run("delete_webtv", l_num)
        Assert.DoesNotContain(l_num & " Arte HD", listed("all"))
    End Sub

    <Fact>
    Public Sub favourites_are_added_and_removed()
        run("add_to_favorites", "2")
        Assert.Equal(New String() {"2 TV5 Monde"}, listed("favorites").ToArray)
        run("remove_from_favorites", "2")
        Assert.Empty(listed("favorites"))
    End Sub

End Class
