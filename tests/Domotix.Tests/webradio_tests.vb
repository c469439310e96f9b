Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The web radio plug-in (SynoZo module webradio) against the web stand-in: the station list and its
''' logos, streams with their metadata, the station directory and the image search.
''' </summary>
Public Class webradio_tests
    Inherits music_test_base

    Public Sub New()
        Assert.NotNull(cls_binder.h_modules.get_item_by_name("webradio").objet)
        Assert.True(test_env.wait_for(Function() Not music_test_env.flag("webradio", "is_loading_list") AndAlso library.root_folders.Count > 1))
    End Sub

    Private Shared Function library() As i_explorer
        Return CType(music_test_env.prop("webradio", "radio_explorer"), cls_property_explorer).value
    End Function

    Private Shared Function edited(ByVal e_key As String) As Object
        Return CType(music_test_env.prop("webradio", "radio_to_edit"), cls_property_hashtable).value(e_key)
    End Function

    Private Shared Function logo(ByVal e_num As Object) As String
        Return Application.StartupPath & "\pref\webradio\logo\" & e_num.ToString & ".jpg"
    End Function

    <Fact>
    Public Sub the_station_list_is_downloaded_on_first_run_with_its_logos_and_browsed_by_category()
        Dim l_categories As List(Of String) = music_test_env.texts(library.root_folders)
        Assert.Subset(New HashSet(Of String)(l_categories), New HashSet(Of String)({"Info", "Jazz", "Rock", "Toutes"}))
        Assert.Contains("Smooth Jazz Radio", music_test_env.texts(library.get_file_list("JAZZ")))
        Assert.DoesNotContain("Rock One", music_test_env.texts(library.get_file_list("JAZZ")))
        Assert.Contains("Rock One", music_test_env.texts(library.get_file_list("all")))
        Assert.True(File.Exists(logo(1002)))
    End Sub

    <Fact>
    Public Sub a_station_plays_with_the_title_and_artist_of_its_stream_then_stops()
        cls_binder.execute("webradio.play_url", "http://streams.webradio-service.example/jazz_lounge", Nothing)
        Assert.Equal("Jazz Lounge", music_test_env.text("webradio", "current_album"))
        Assert.Equal("Blue Quartet", music_test_env.text("webradio", "current_author"))
        Assert.Equal("Night Walk", music_test_env.text("current_playing", "title"))
        Assert.True(music_test_env.flag("current_playing", "is_playing"))

        cls_binder.execute("webradio.play_url", "http://streams.webradio-service.example/rock_legends.pls", Nothing)
        Assert.Equal("Highway", music_test_env.text("webradio", "current_title"))
        cls_binder.execute("webradio.play_url", "http://streams.webradio-service.example/Alto_FM.pls", Nothing)
        Assert.Equal("Open Window", music_test_env.text("webradio", "current_title"))
        ' The directory's playlist ends its lines with CR LF: the player opens the address alone.
        Dim l_stream As Integer
        Dim l_info As New Un4seen.Bass.BASS_CHANNELINFO
        Assert.True(New WellaVik.cls_audio_player(3).open("http://www.shoutcast.com/sbin/shoutcast-playlist.pls?rn=rock_legends&file=filename.pls", l_stream))
        Un4seen.Bass.Bass.BASS_ChannelGetInfo(l_stream, l_info)
        Un4seen.Bass.Bass.BASS_StreamFree(l_stream)
        Assert.Equal("http://streams.webradio-service.example/rock_legends", l_info.filename)
        cls_binder.execute("webradio.play_url", "http://streams.webradio-service.example/Alto_FM.asx", Nothing)
        Assert.Equal("Nina Vale", music_test_env.text("webradio", "current_author"))
        cls_binder.execute("webradio.stop", Nothing, Nothing)
        Assert.Equal("", music_test_env.text("webradio", "current_title"))
        Assert.True(music_test_env.flag("webradio", "is_stop"))
    End Sub

    <Fact>
    Public Sub a_station_found_by_keyword_is_added_to_the_library_with_a_logo_and_plays()
        dialog.answer_with("paris")
        cls_binder.execute("webradio.search", Nothing, Nothing)
        Assert.Equal({"Jazz Club Paris", "Jazz Club Paris"}, music_test_env.list("webradio", "list_search_result"))

        dialog.answer_with(True)
        cls_binder.execute("webradio.add_radio_from_search", 1, Nothing)
        Assert.Equal("Jazz Club Paris", edited("list_item_name"))
        Assert.Equal("Jazz", edited("list_item_category"))
        Assert.Equal(200, Drawing.Image.FromStream(File.OpenRead(logo(edited("list_item_num")))).Width)
        cls_binder.execute("webradio.play_url", edited("list_item_url"), Nothing)
        Assert.Equal("Paris Swing", music_test_env.text("webradio", "current_author"))
        cls_binder.execute("webradio.stop", Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub a_station_is_created_renamed_moved_readdressed_given_images_and_deleted()
        dialog.answer_with("My Radio")
        cls_binder.execute("webradio.create_radio", Nothing, Nothing)
        Dim l_num As Object = edited("list_item_num")
        Assert.Equal("My Radio", edited("list_item_name"))
        dialog.answer_with("")
        cls_binder.execute("webradio.set_radio_name", Nothing, Nothing)
        dialog.answer_with("Our Radio", "Talk", "http://streams.webradio-service.example/info_live")
        cls_binder.execute("webradio.set_radio_name", Nothing, Nothing)
        cls_binder.execute("webradio.set_radio_category", Nothing, Nothing)
        cls_binder.execute("webradio.set_radio_url", Nothing, Nothing)
        Assert.Equal({"Our Radio"}, music_test_env.texts(library.get_file_list("Talk")))
        Assert.Equal("http://streams.webradio-service.example/info_live", edited("list_item_url"))

        Dim l_image As String = Path.Combine(test_env.new_temp_dir, "logo.png")
        Using l_bitmap As New Drawing.Bitmap(20, 10)
            l_bitmap.Save(l_image, Drawing.Imaging.ImageFormat.Png)
        End Using
        dialog.answer_with(l_image)
        cls_binder.execute("webradio.set_radio_image", Nothing, Nothing)
        Assert.Equal(20, CType(edited("list_item_image"), Drawing.Image).Width)
        dialog.answer_with(New Drawing.Bitmap(30, 10))
        cls_binder.execute("webradio.search_radio_image", Nothing, Nothing)
        Assert.Equal(30, CType(edited("list_item_image"), Drawing.Image).Width)

        dialog.answer_with(True)
        cls_binder.execute("webradio.delete_radio", l_num, Nothing)
        Assert.DoesNotContain("Our Radio", music_test_env.texts(library.get_file_list("all")))
    End Sub
End Class
