Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The video plug-in (DalsaZa) as the program loads it, its films played by libvlc (the VLC player)
''' and by the DirectShow stand-in (the default player), film information from the web stand-in.
''' </summary>
Public Class video_tests
    Private dialog As New test_dialog

    Public Sub New()
        test_env.init()
        test_env.start_web()
        media_env.load_plugins("video")
        cls_binder.dialog_manager = dialog
    End Sub

    Private Shared Sub run(ByVal e_method As String, Optional ByVal e_param As Object = Nothing)
        media_env.run(Sub() cls_binder.execute("video." & e_method, e_param, Nothing))
    End Sub

    Private Shared Function prop(ByVal e_name As String) As Object
        Return CObj(cls_binder.get_property("video", e_name)).value
    End Function

    Private Shared Function edited(ByVal e_path As String, ByVal e_key As String) As Object
        run("set_video_to_edit", e_path)
        Return CType(prop("video_to_edit"), Hashtable)(e_key)
    End Function

    Private Shared Function listed(ByVal e_path As String) As List(Of String)
        Dim l_paths As New List(Of String)
        For Each l_item As cls_explorer_item In CType(prop("video_explorer"), i_explorer).get_file_list(e_path)
            l_paths.Add(l_item.path)
        Next
        Return l_paths
    End Function

    Private Sub choose_player(ByVal e_index As Integer)
        dialog.choices.Enqueue(e_index)
        run("set_video_player_source")
    End Sub

    <Fact>
    Public Sub film_in_a_chosen_folder_is_indexed_with_the_film_site_information()
        Dim l_dir As String = test_env.new_temp_dir
        Dim l_film As String = media_env.make_film(l_dir, "Alien.avi", 1, 25)
        dialog.choices.Enqueue(New Func(Of ArrayList, Object)(Function(l) l.IndexOf("(libre)")))
        dialog.directories.Enqueue(l_dir)
        ' a second slot whose folder choice is cancelled: the first slot is still applied
        dialog.choices.Enqueue(New Func(Of ArrayList, Object)(Function(l) l.IndexOf("(libre)")))
        dialog.directories.Enqueue("")

        run("set_directories")

        Assert.True(media_env.wait_for(Function() "Alien".Equals(edited(l_film, "title"))))
        Assert.Equal("Science-fiction", edited(l_film, "category"))
        Assert.Equal(1979, edited(l_film, "year"))
        Assert.Equal("Ridley Scott", edited(l_film, "realisator"))
        Assert.Equal("Sigourney Weaver, Tom Skerritt, John Hurt", edited(l_film, "actors"))
        Assert.NotNull(edited(l_film, "image"))
    End Sub

    <Fact>
    Public Sub films_are_browsed_by_folder_genre_year_progress_search_and_recent()
        Dim l_dir As String = test_env.new_temp_dir
        media_env.make_film(l_dir, "clip.avi", 1, 25)
        Dim l_label As String = "K" & Now.Ticks
        Dim l_catalog As String = media_env.make_ant_catalog(l_dir, l_label)
        dialog.files.Enqueue(l_catalog)
        run("import_movie_ant")
        Dim l_genres As New List(Of String)
        For Each l_item As cls_explorer_item In CType(prop("video_explorer"), i_explorer).get_folder_list("genre")
            l_genres.Add(l_item.path)
        Next

        Assert.Contains("genre\Polar", l_genres)
        Assert.Contains(l_label & "7 Le Cercle rouge", listed("genre\Polar"))
        Assert.DoesNotContain(l_label & "8 Playtime", listed("genre\Polar"))
        Assert.Contains(l_label & "7 Le Cercle rouge", listed("year\1970"))
        Assert.Contains(l_label & "8 Playtime", listed("progress\progress_unseen\"))
        Assert.Contains(l_label & "8 Playtime", listed("all"))
        Assert.Equal(New String() {l_label & "8 Playtime", l_label & "7 Le Cercle rouge"}, listed("recent").GetRange(0, 2).ToArray)
        dialog.keyboard.Enqueue("tati")
        Assert.Contains(l_label & "8 Playtime", listed("search"))
        Assert.DoesNotContain(l_label & "7 Le Cercle rouge", listed("search"))
        Assert.Empty(listed("search"))
        Assert.Contains(Path.Combine(l_dir, "clip.avi"), listed("disk\" & l_dir))
    End Sub

    <Fact>
    Public Sub vlc_player_pauses_seeks_stops_resumes_and_marks_the_ended_film_seen()
        choose_player(1)
        Dim l_dir As String = test_env.new_temp_dir
        Dim l_long As String = media_env.make_film(l_dir, "long.avi", 1200, 1)
        Dim l_short As String = media_env.make_film(l_dir, "short.avi", 2, 25)
        Dim l_events As New List(Of String)
        Dim l_handler As cls_binder.evt_event_raisedEventHandler = Sub(e_event, e_param) l_events.Add(e_event.code)
        AddHandler cls_binder.evt_event_raised, l_handler
        Try
            run("play_file", l_long)
            Assert.True(media_env.wait_for(Function() CBool(prop("is_playing")) And CInt(prop("progress")) >= 0 And CStr(prop("total_time")) = "20:00"))
            run("pause")
            Assert.True(CBool(prop("is_pause")))
            run("play")
            run("set_progress_purcent", "50")
            Assert.True(media_env.wait_for(Function() CInt(prop("progress")) >= 50))
            run("small_backward")
            Assert.True(media_env.wait_for(Function() CInt(prop("progress")) < 50))
            run("stop")
            Assert.True(CBool(prop("is_stop")))
            Assert.Contains(l_long, listed("progress\progress_partial\"))

            run("resume_movie", l_long)
            Assert.True(media_env.wait_for(Function() CBool(prop("is_playing")) And CInt(prop("progress")) >= 40))
            l_events.Clear()
            run("play_file", l_short)
            Assert.True(media_env.wait_for(Function() l_events.Contains("video_end")))
        Finally
            RemoveHandler cls_binder.evt_event_raised, l_handler
        End Try
        Assert.Contains("before_video_start", l_events)
        Assert.Contains("after_video_start", l_events)
        Assert.True(CBool(prop("is_stop")))
        Assert.Equal("short", prop("current_title"))
        Assert.True(media_env.wait_for(Function() listed("progress\progress_seen\").Contains(l_short)))
        run("play_file", Path.Combine(l_dir, "missing.avi"))
        Assert.True(media_env.wait_for(Function() CBool(prop("is_stop"))))
        media_env.run(Sub() Exit Sub)
        Assert.DoesNotContain(Path.Combine(l_dir, "missing.avi"), listed("progress\progress_seen\"))
    End Sub

    <Fact>
    Public Sub default_player_plays_seeks_and_ends_the_film()
        choose_player(0)
        Dim l_dir As String = test_env.new_temp_dir
        Dim l_film As String = media_env.make_film(l_dir, "dx.avi", 1200, 1).Replace("/", "\")
        run("play_file", l_film)
        Assert.True(media_env.wait_for(Function() CStr(prop("total_time")) = "20:00"))
        run("big_forward")
        Assert.True(media_env.wait_for(Function() CInt(prop("progress")) >= 10))
        run("pause")
        Assert.True(CBool(prop("is_pause")))
        run("pause")
        Assert.True(CBool(prop("is_playing")))
        run("set_progress_purcent", "100")
        Assert.True(media_env.wait_for(Function() CBool(prop("is_stop"))))
        Assert.True(media_env.wait_for(Function() listed("progress\progress_seen\").Contains(l_film)))
        run("play_file", Path.Combine(l_dir, "missing.avi"))
        Assert.Contains(dialog.infos, Function(i) i.Contains("missing.avi"))
        File.WriteAllText(Path.Combine(l_dir, "text.avi"), "pas un film")
        run("play_file", Path.Combine(l_dir, "text.avi"))
        Assert.Contains(dialog.infos, Function(i) i.Contains("text.avi"))
    End Sub

    <Fact>
    Public Sub mpc_player_set_to_its_folder_shows_the_film_in_its_window_until_stopped()
        choose_player(2)
        dialog.yes_no.Enqueue(True)
        dialog.directories.Enqueue(Path.Combine(Application.StartupPath, "mpc") & "/")
        run("configure_video_player")
        Dim l_film As String = media_env.make_film(test_env.new_temp_dir, "mpc.avi", 60, 5)
        run("play_file", l_film)
        Assert.True(media_env.wait_for(Function() DomotixTools.cls_api.FindWindow(Nothing, "mpc.avi - Media Player Classic") <> IntPtr.Zero))
        Assert.True(CBool(prop("is_playing")))
        run("stop")
        Assert.True(media_env.wait_for(Function() DomotixTools.cls_api.FindWindow(Nothing, "mpc.avi - Media Player Classic") = IntPtr.Zero))
        ' another player chosen: the MPC player's control is released
        Dim l_player As Control = CType(prop("video_ctrl"), Control)
        choose_player(0)
        Assert.True(l_player.IsDisposed)
    End Sub

    <Fact>
    Public Sub chosen_player_is_kept_shown_and_configured()
        choose_player(1)
        Assert.Equal("vlc", prop("video_player_type"))
        Assert.Equal("DalsaZa.LansaVan.cls_video_player_vlc", prop("video_ctrl").GetType.FullName)
        run("configure_video_player")
        Assert.Contains("Ce lecteur n'a pas de réglage", dialog.infos)
        choose_player(-1)
        Assert.Equal("vlc", prop("video_player_type"))
        choose_player(0)
        Assert.Equal("DalsaZa.LansaVan.cls_video_player_dx", prop("video_ctrl").GetType.FullName)
    End Sub

    <Fact>
    Public Sub film_information_is_edited_and_searched_again()
        Dim l_dir As String = test_env.new_temp_dir
        Dim l_film As String = media_env.make_film(l_dir, "Alien.avi", 1, 25)
        media_env.make_ant_catalog(l_dir)
        dialog.choices.Enqueue(New Func(Of ArrayList, Object)(Function(l) l.IndexOf("(libre)")))
        dialog.directories.Enqueue(l_dir)
        run("set_directories")
        Assert.True(media_env.wait_for(Function() "Alien".Equals(edited(l_film, "title"))))

        dialog.keyboard.Enqueue("Le Huitième Passager")
        run("update_movie_title")
        dialog.keyboard.Enqueue("")
        run("update_movie_actors")
        dialog.keyboard.Enqueue("1h 20min")
        run("update_movie_duration")
        Assert.Equal("Le Huitième Passager", edited(l_film, "title"))
        Assert.Equal("Sigourney Weaver, Tom Skerritt, John Hurt", edited(l_film, "actors"))
        Assert.Equal("1h 20min", edited(l_film, "duration"))

        dialog.searched_image = New Drawing.Bitmap(30, 40)
        run("update_movie_cover_from_internet")
        Assert.Equal(40, CType(edited(l_film, "image"), Drawing.Image).Height)
        dialog.images.Enqueue(Path.Combine(l_dir, "cover.png"))
        run("update_movie_cover")
        Assert.Equal(12, CType(edited(l_film, "image"), Drawing.Image).Height)

        dialog.choices.Enqueue(1)
        run("update_movie_information")
        Assert.True(media_env.wait_for(Function() "James Cameron".Equals(edited(l_film, "realisator"))))
        Assert.Equal("Le Huitième Passager", edited(l_film, "title"))
    End Sub

    <Fact>
    Public Sub ant_catalog_is_imported_and_a_missing_file_imports_nothing()
        Dim l_dir As String = test_env.new_temp_dir
        dialog.files.Enqueue(media_env.make_ant_catalog(l_dir))
        run("import_movie_ant")

        Assert.Equal("Jean-Pierre Melville", edited("K7 Le Cercle rouge", "realisator"))
        Assert.Equal(1970, edited("K7 Le Cercle rouge", "year"))
        Assert.Equal("Un truand s'évade.", edited("K7 Le Cercle rouge", "synopsis"))
        Assert.Equal(12, CType(edited("K7 Le Cercle rouge", "image"), Drawing.Image).Height)
        Assert.Contains("Import Movie Ant réalisé avec succès", dialog.infos)

        dialog.infos.Clear()
        dialog.files.Enqueue(Path.Combine(l_dir, "none.xml"))
        run("import_movie_ant")
        Assert.DoesNotContain("Import Movie Ant réalisé avec succès", dialog.infos)
    End Sub

    <Fact>
    Public Sub playlist_plays_its_films_in_order_then_stops()
        choose_player(1)
        Dim l_dir As String = test_env.new_temp_dir
        Dim l_first As String = media_env.make_film(l_dir, "first.avi", 1, 25)
        Dim l_second As String = media_env.make_film(l_dir, "second.avi", 1, 25)
        Dim l_count As Integer = listed("playlist").Count
        run("add_item_in_playlist", l_first)
        run("add_item_in_playlist", l_second)
        run("add_item_in_playlist", l_second)
        run("clear_item_in_playlist", l_count + 2)
        Assert.Equal({l_first, l_second}, listed("playlist").Skip(l_count))

        run("validate_playlist", l_count)
        Assert.Equal("first", prop("current_title"))
        Assert.True(media_env.wait_for(Function() "second".Equals(prop("current_title"))))
        Assert.True(media_env.wait_for(Function() CBool(prop("is_stop"))))
        Assert.True(media_env.wait_for(Function() listed("progress\progress_seen\").Contains(l_second)))
    End Sub

End Class

''' <summary>
''' What the media tests share: the plug-ins loaded as the program loads them (from a clean
''' preferences folder), the program's window thread, films made on the fly.
''' </summary>
Public Class media_env
    Private Shared form As Form

    Public Shared Sub load_plugins(ByVal e_module As String)
        If Not cls_binder.h_modules.does_module_exist(e_module) Then
            cls_binder.discover_modules(Application.StartupPath & "\plugins")
        End If
        If Not cls_binder.h_modules.get_item_by_name(e_module).is_loaded Then
            Dim l_pref As String = Path.Combine(Application.StartupPath, "pref")
            If Directory.Exists(Path.Combine(l_pref, e_module)) Then Directory.Delete(Path.Combine(l_pref, e_module), True)
            File.Delete(Path.Combine(l_pref, "pref_video_player.xml"))
        End If
    End Sub

    ''' <summary>
    ''' Runs e_action on the window thread, whose message loop runs the players' timers, as the
    ''' skin runs the module's methods.
    ''' </summary>
    Public Shared Sub run(ByVal e_action As Action)
        If IsNothing(form) Then
            Dim l_ready As New Threading.ManualResetEvent(False)
            Dim l_thread As New Threading.Thread(Sub()
                                                     form = New Form
                                                     Dim l_handle As IntPtr = form.Handle
                                                     l_ready.Set()
                                                     Application.Run()
                                                 End Sub)
            l_thread.IsBackground = True
            l_thread.Start()
            l_ready.WaitOne()
        End If
        form.Invoke(e_action)
    End Sub

    Public Shared Function wait_for(ByVal e_condition As Func(Of Boolean), Optional ByVal e_seconds As Integer = 60) As Boolean
        Return test_env.wait_for(e_condition, e_seconds)
    End Function

    ''' <summary>
    ''' A grey 16x16 film (YUV4MPEG2, which VLC reads whatever its extension) of e_seconds.
    ''' </summary>
    Public Shared Function make_film(ByVal e_dir As String, ByVal e_name As String, ByVal e_seconds As Integer, ByVal e_fps As Integer) As String
        Dim l_path As String = Path.Combine(e_dir, e_name)
        Using l_file As New BinaryWriter(File.Create(l_path))
            l_file.Write(Text.Encoding.ASCII.GetBytes("YUV4MPEG2 W16 H16 F" & e_fps & ":1 Ip A1:1 C420jpeg" & vbLf))
            Dim l_frame(16 * 16 * 3 \ 2 - 1) As Byte
            For l_index As Integer = 1 To e_seconds * e_fps
                l_file.Write(Text.Encoding.ASCII.GetBytes("FRAME" & vbLf))
                l_file.Write(l_frame)
            Next
        End Using
        Return l_path
    End Function

    ''' <summary>
    ''' An Ant Movie Catalog XML file of two films, with a 10x12 picture.
    ''' </summary>
    Public Shared Function make_ant_catalog(ByVal e_dir As String, Optional ByVal e_label As String = "K") As String
        Using l_picture As New Drawing.Bitmap(10, 12)
            l_picture.Save(Path.Combine(e_dir, "cover.png"), Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim l_path As String = Path.Combine(e_dir, "catalog.xml")
        File.WriteAllText(l_path, "<AntMovieCatalog><Catalog><Properties/><Contents>" & _
            "<Movie TranslatedTitle=""Le Cercle rouge"" MediaLabel=""" & e_label & "7"" Director=""Jean-Pierre Melville"" Category=""Polar"" Actors=""Alain Delon"" Year=""1970"" Description=""Un truand s'évade."" Picture=""cover.png""/>" & _
            "<Movie TranslatedTitle=""Playtime"" MediaLabel=""" & e_label & "8"" Director=""Jacques Tati"" Category=""Comédie"" Year=""1967""/>" & _
            "</Contents></Catalog></AntMovieCatalog>")
        Return l_path
    End Function
End Class
