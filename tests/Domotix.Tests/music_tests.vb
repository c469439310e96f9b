Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The music plug-in (TalreVel module music, WellaVik player): music folders, browsing, playing, playlists.
''' </summary>
Public Class music_tests
    Inherits music_test_base
    Private Shared folder As String

    ''' <summary>
    ''' Once: a music folder of three songs is chosen in the first slot, then a choice of folder for
    ''' the second is cancelled, which ends the choosing; the folder is indexed.
    ''' </summary>
    Public Sub New()
        If Not IsNothing(folder) Then Exit Sub
        folder = test_env.new_temp_dir
        Directory.CreateDirectory(Path.Combine(folder, "rock"))
        music_test_env.write_mp3(Path.Combine(folder, "a.mp3"), "Night Walk", "Blue Quartet", "Blue Nights", "Jazz", 8)
        music_test_env.write_mp3(Path.Combine(folder, "b.mp3"), "Slow Rain", "Lena Marsh", "Rain", "Jazz", 3)
        music_test_env.write_mp3(Path.Combine(folder, "rock", "c.mp3"), "Amplified", "The Loud Ones", "Loud", "(17)", 3)
        dialog.answer_with(0, folder, 1, "")
        cls_binder.execute("music.set_directories", Nothing, Nothing)
        Assert.True(test_env.wait_for(Function() explorer.get_folder_list("artist").Count = 3))
    End Sub

    Private Shared Function explorer() As i_explorer
        Return CType(music_test_env.prop("music", "music_explorer"), cls_property_explorer).value
    End Function

    Private Shared Function song(ByVal e_file As String) As String
        Return Path.Combine(folder, e_file)
    End Function

    <Fact>
    Public Sub music_folder_is_indexed_browsed_by_genre_artist_search_and_takes_new_files()
        Assert.Equal({"Jazz", "Rock"}, music_test_env.texts(explorer.get_folder_list("genre")))
        Assert.Equal({"Blue Quartet", "Lena Marsh"}, music_test_env.texts(explorer.get_folder_list("genre\Jazz")))
        Assert.Equal({"Amplified"}, music_test_env.texts(explorer.get_file_list("artist\The Loud Ones\Loud")))
        Assert.Equal(2, explorer.get_file_list("disk\" & folder).Count)
        dialog.answer_with("RAIN")
        Assert.Equal({"Slow Rain"}, music_test_env.texts(explorer.get_file_list("search")))

        Dim l_watched As String = test_env.new_temp_dir
        music_test_env.write_mp3(Path.Combine(l_watched, "d.mp3"), "Last Call", "Blue Quartet", "Blue Nights", "(80)", 3)
        dialog.answer_with(1, l_watched & "\", -1)
        cls_binder.execute("music.set_directories", Nothing, Nothing)
        Assert.True(test_env.wait_for(Function() dialog.has_call("alert:1 ")))
        Assert.Equal({"Blue Quartet"}, music_test_env.texts(explorer.get_folder_list("genre\Folk")))
        Dim l_new As String = Path.Combine(test_env.new_temp_dir, "e.mp3")
        music_test_env.write_mp3(l_new, "First Call", "Blue Quartet", "Blue Nights", "Jazz", 3)
        File.Move(l_new, Path.Combine(l_watched, "e.mp3"))
        Assert.True(test_env.wait_for(Function() explorer.get_file_list("artist\Blue Quartet").Count = 3))
    End Sub

    <Fact>
    Public Sub a_song_plays_with_now_playing_then_pause_seek_next_previous_and_the_next_at_its_end()
        cls_binder.execute("music.clear_playlist", Nothing, Nothing)
        cls_binder.execute("music.add_item_in_playlist", song("a.mp3"), Nothing)
        cls_binder.execute("music.add_item_in_playlist", "disk\" & song("b.mp3"), Nothing)

        cls_binder.execute("music.play", Nothing, Nothing)
        Assert.Equal("Night Walk", music_test_env.text("music", "current_title"))
        Assert.Equal("Blue Quartet", music_test_env.text("current_playing", "artist"))
        Assert.True(music_test_env.flag("music", "is_playing"))
        Assert.True(test_env.wait_for(Function() music_test_env.text("current_playing", "total_time") = "00:08"))

        cls_binder.execute("music.pause", Nothing, Nothing)
        Assert.True(music_test_env.flag("current_playing", "is_paused"))
        cls_binder.execute("music.set_current_progress", 50, Nothing)
        cls_binder.execute("music.pause", Nothing, Nothing)
        Assert.True(test_env.wait_for(Function() music_test_env.text("music", "elapsed_time") = "00:04" AndAlso music_test_env.text("music", "remaining_time") = "00:03"))

        cls_binder.execute("music.next", Nothing, Nothing)
        Assert.Equal("Slow Rain", music_test_env.text("current_playing", "title"))
        cls_binder.execute("music.previous", Nothing, Nothing)
        Assert.Equal("Night Walk", music_test_env.text("music", "current_title"))
        cls_binder.execute("music.set_current_progress", 90, Nothing)
        Assert.True(test_env.wait_for(Function() music_test_env.text("music", "current_title") = "Slow Rain"))

        cls_binder.execute("music.stop", Nothing, Nothing)
        Assert.True(music_test_env.flag("current_playing", "is_stopped"))
    End Sub

    <Fact>
    Public Sub playlist_is_edited_saved_loaded_generated_and_kept_across_a_restart()
        cls_binder.execute("music.clear_playlist", Nothing, Nothing)
        ' A folder adds its files of an allowed type, whatever the case of the extension.
        Dim l_folder As String = test_env.new_temp_dir
        music_test_env.write_mp3(Path.Combine(l_folder, "x.MP3"), "Upper", "Lena Marsh", "Rain", "Jazz", 3)
        File.WriteAllText(Path.Combine(l_folder, "x.p3"), "")
        For Each l_method As String In {"add_item_in_playlist", "create_from_folder", "create_playlist_from_directory"}
            cls_binder.execute("music.clear_playlist", Nothing, Nothing)
            cls_binder.execute("music." & l_method, l_folder, Nothing)
            Assert.Equal({"Upper"}, music_test_env.list("music", "list_playlist"))
        Next
        cls_binder.execute("music.clear_playlist", Nothing, Nothing)
        cls_binder.execute("music.add_item_in_playlist", song("a.mp3"), Nothing)
        cls_binder.execute("music.add_item_in_playlist", song("b.mp3"), Nothing)
        cls_binder.execute("music.add_item_in_playlist", song("none.mp3"), Nothing)
        cls_binder.execute("music.list_playlist.select_from_criteria", "list_item_title=Night Walk", Nothing)
        cls_binder.execute("music.delete_current_item", Nothing, Nothing)
        Assert.Equal({"Slow Rain"}, music_test_env.list("music", "list_playlist"))

        dialog.answer_with("")
        cls_binder.execute("music.save_playlist_to_m3u", Nothing, Nothing)
        dialog.answer_with("test list")
        cls_binder.execute("music.save_playlist_to_m3u", Nothing, Nothing)
        Assert.Contains("test list", music_test_env.list("music", "list_saved_playlists"))
        cls_binder.execute("music.add_item_in_playlist", song("a.mp3"), Nothing)
        cls_binder.execute("music.clear_playlist", Nothing, Nothing)
        Dim l_m3u As String = Application.StartupPath & "\plugins\TalreVel\playlist\test list.m3u"
        cls_binder.execute("music.add_item_in_playlist", l_m3u, Nothing)
        Assert.Equal({"Slow Rain"}, music_test_env.list("music", "list_playlist"))

        dialog.answer_with(-1)
        cls_binder.execute("music.generate_playlist", Nothing, Nothing)
        Assert.Equal({"Slow Rain"}, music_test_env.list("music", "list_playlist"))
        dialog.answer_with(2, New ArrayList({"Rock"}))
        cls_binder.execute("music.generate_playlist", Nothing, Nothing)
        Assert.Equal({"Amplified"}, music_test_env.list("music", "list_playlist"))
        dialog.answer_with(1, Path.Combine(folder, "rock"))
        cls_binder.execute("music.generate_playlist", Nothing, Nothing)
        Assert.Contains("Amplified", music_test_env.list("music", "list_playlist"))
        Assert.DoesNotContain("Slow Rain", music_test_env.list("music", "list_playlist"))
        dialog.answer_with(0)
        cls_binder.execute("music.generate_playlist", Nothing, Nothing)
        Assert.Subset(New HashSet(Of String)(music_test_env.list("music", "list_playlist")), New HashSet(Of String)({"Night Walk", "Slow Rain", "Amplified"}))
        Dim l_before As List(Of String) = music_test_env.list("music", "list_playlist")

        test_env.restart("music")
        Assert.Equal(l_before, music_test_env.list("music", "list_playlist"))
    End Sub

End Class

''' <summary>
''' The audio CD plug-in (TalreVel module cdaudio) with the CD drive stand-in and the CDDB server of the
''' web stand-in: a disc inserted and removed, played, ripped.
''' </summary>
Public Class cdaudio_tests
    Inherits music_test_base

    Public Sub New()
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("TEMP")) Then Environment.SetEnvironmentVariable("TEMP", Path.GetTempPath)
    End Sub

    Private Shared Sub drive(ByVal e_arguments As String)
        Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Application.StartupPath, "stub_cd.exe") & """ " & e_arguments) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Private Shared Sub insert_disc()
        Assert.NotNull(cls_binder.h_modules.get_item_by_name("cdaudio").objet)
        drive("insert """ & Path.Combine(Application.StartupPath, "web_data", "freedb", "misc", "05001e03") & """")
        Assert.True(test_env.wait_for(Function() music_test_env.flag("cdaudio", "cd_audio_inserted") AndAlso music_test_env.list("cdaudio", "list_tracks").Contains("Closing in E")))
    End Sub

    <Fact>
    Public Sub an_inserted_disc_lists_its_tracks_with_cddb_titles_and_durations_and_its_removal_empties_the_list()
        drive("eject")
        insert_disc()
        Dim l_tracks As cls_property_list = CType(music_test_env.prop("cdaudio", "list_tracks"), cls_property_list)
        Assert.Equal({"Opening in A", "Middle in C", "Closing in E"}, music_test_env.list("cdaudio", "list_tracks"))
        Assert.Equal("00:10", l_tracks.value(1).t_info("list_item_duration"))
        Assert.Equal("The Test Tones", music_test_env.text("cdaudio", "current_author"))
        Assert.True(test_env.wait_for(Function() Not IsNothing(CType(music_test_env.prop("cdaudio", "current_cover"), cls_property_image).value)))

        drive("eject")
        Assert.True(test_env.wait_for(Function() Not music_test_env.flag("cdaudio", "cd_audio_inserted") AndAlso l_tracks.value.Count = 0))
    End Sub

    <Fact>
    Public Sub a_long_disc_is_listed_whole_once_inserted()
        Assert.NotNull(cls_binder.h_modules.get_item_by_name("cdaudio").objet)
        drive("eject")
        Dim l_entry As String = Path.Combine(test_env.new_temp_dir, "long")
        File.WriteAllText(l_entry, "#" & vbTab & "150" & vbLf & "#" & vbTab & "45150" & vbLf & "# Disc length: 1200 seconds" & vbLf)
        drive("insert """ & l_entry & """")
        Assert.True(test_env.wait_for(Function() music_test_env.flag("cdaudio", "cd_audio_inserted") AndAlso music_test_env.list("cdaudio", "list_tracks").Count = 2, 15))
        drive("eject")
        Assert.True(test_env.wait_for(Function() Not music_test_env.flag("cdaudio", "cd_audio_inserted"), 15))
    End Sub

    <Fact>
    Public Sub a_track_plays_pauses_resumes_seeks_goes_to_next_and_previous_and_stops()
        insert_disc()
        CType(music_test_env.prop("cdaudio", "list_tracks"), cls_property_list).value.selected_index = 0
        cls_binder.execute("webradio.play_url", "http://streams.webradio-service.example/jazz_lounge", Nothing)
        cls_binder.execute("cdaudio.play", Nothing, Nothing)
        Assert.Equal("Opening in A", music_test_env.text("current_playing", "title"))
        Assert.True(music_test_env.flag("current_playing", "is_playing"))
        Assert.True(test_env.wait_for(Function() music_test_env.text("cdaudio", "total_time") = "00:08"))

        cls_binder.execute("cdaudio.pause", Nothing, Nothing)
        Assert.True(music_test_env.flag("cdaudio", "is_pause"))
        cls_binder.execute("cdaudio.set_current_progress", 50, Nothing)
        cls_binder.execute("cdaudio.play", Nothing, Nothing)
        Assert.True(music_test_env.flag("cdaudio", "is_playing"))
        Assert.True(test_env.wait_for(Function() music_test_env.text("cdaudio", "elapsed_time").CompareTo("00:04") >= 0))

        cls_binder.execute("cdaudio.next", Nothing, Nothing)
        Assert.Equal("Middle in C", music_test_env.text("cdaudio", "current_title"))
        cls_binder.execute("cdaudio.previous", Nothing, Nothing)
        Assert.Equal("Opening in A", music_test_env.text("cdaudio", "current_title"))
        cls_binder.execute("cdaudio.stop", Nothing, Nothing)
        Assert.True(music_test_env.flag("current_playing", "is_stopped"))
    End Sub

    <Fact>
    Public Sub the_disc_is_ripped_to_tagged_mp3_at_the_chosen_bitrate_and_a_cancelled_folder_rips_nothing()
        insert_disc()
        Dim l_folder As String = test_env.new_temp_dir
        dialog.answer_with(True, "")
        cls_binder.execute("cdaudio.rip_cd", Nothing, Nothing)
        Assert.Contains("Aucun dossier choisi : rien n'est extrait.", dialog.infos)

        dialog.answer_with(True, l_folder, 1)
        cls_binder.execute("cdaudio.rip_cd", Nothing, Nothing)
        Dim l_files As String() = Directory.GetFiles(Path.Combine(l_folder, "The Test Tones - Three Short Pieces"), "*.mp3")
        Assert.Equal(3, l_files.Length)
        Dim l_mp3 As Byte() = File.ReadAllBytes(Path.Combine(l_folder, "The Test Tones - Three Short Pieces", "The Test Tones - Middle in C.mp3"))
        Assert.Equal(9, l_mp3(2) >> 4)
        Dim l_tag As String = System.Text.Encoding.ASCII.GetString(l_mp3, l_mp3.Length - 128, 128)
        Assert.StartsWith("TAGMiddle in C", l_tag)
        Assert.Equal({2, 32}, {l_mp3(l_mp3.Length - 2), l_mp3(l_mp3.Length - 1)})
        Assert.Equal(DomotixTools.cls_translation.get_translation("music", "cd_rip_successfully"), music_test_env.text("cdaudio", "rip_progress"))
    End Sub
End Class
