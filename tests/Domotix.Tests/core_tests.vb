Imports ZalviVo
Imports DomotixTools

''' <summary>
''' The jobs of the core libraries (DomotixTools, DrariNor, MimeTec, ZalviVo), through their own classes.
''' </summary>
Public Class core_tests

    Public Sub New()
        test_env.init()
        If Not cls_binder.h_modules.does_module_exist("test_module") Then
            cls_binder.discover_modules(Application.StartupPath & "\test_plugins")
        End If
    End Sub

    Private Shared Function counter() As Integer
        Return CType(cls_binder.get_property("test_module", "counter"), DomotixProperties.cls_property_integer).value
    End Function

    <Fact>
    Public Sub discovered_plugin_is_created_on_first_use_and_runs_its_method()
        Dim l_referer = cls_binder.h_modules.get_item_by_name("test_module")
        Assert.NotNull(l_referer)
        Dim l_before As Integer = If(l_referer.is_loaded, counter(), 0)

        cls_binder.execute("test_module.add", 5, Nothing)

        Assert.True(l_referer.is_loaded)
        Assert.Equal(l_before + 5, counter())
    End Sub

    <Fact>
    Public Sub bound_target_receives_the_value_then_its_change()
        Dim l_target As New test_target
        cls_binder.bind_property_to_src("test_module.counter", l_target)
        Dim l_value As Integer = CInt(l_target.values("test_module.counter"))

        cls_binder.execute("test_module.add", 2, Nothing)

        Assert.Equal(l_value + 2, CInt(l_target.values("test_module.counter")))
    End Sub

    <Fact>
    Public Sub module_event_reaches_the_binder_listeners_and_the_loaded_modules()
        Dim l_codes As New List(Of String)
        Dim l_handler As cls_binder.evt_event_raisedEventHandler = Sub(e_event, e_param) l_codes.Add(e_event.module & "." & e_event.code)
        AddHandler cls_binder.evt_event_raised, l_handler
        Try
            cls_binder.execute("test_module.add", 1, Nothing)
        Finally
            RemoveHandler cls_binder.evt_event_raised, l_handler
        End Try

        Assert.Contains("test_module.changed", l_codes)
        Dim l_module As Object = cls_binder.h_modules.get_item_by_name("test_module").objet
        Assert.Equal("changed", l_module.last_event.code)
    End Sub

    <Fact>
    Public Sub unknown_module_method_or_malformed_source_changes_nothing()
        Dim l_value As Integer
        cls_binder.execute("test_module.add", 0, Nothing)
        l_value = counter()

        cls_binder.execute("no_such_module.add", 1, Nothing)
        cls_binder.execute("test_module.no_such_method", 1, Nothing)
        cls_binder.execute("test_module", 1, Nothing)
        Dim l_target As New test_target
        cls_binder.bind_property_to_src("counter", l_target)
        cls_binder.bind_property_to_src("no_such_module.counter", l_target)

        Assert.Equal(l_value, counter())
        Assert.Empty(l_target.values)
    End Sub

    <Fact>
    Public Sub pref_keeps_parameters_across_save_and_a_new_load()
        Dim l_file As String = Path.Combine(test_env.new_temp_dir, "pref_x.xml")
        Dim l_pref As New cls_pref(l_file)
        l_pref.add_parameter("city", "Paris", cls_pref.enum_parameter_type.string, "Ville", "", True, "", "Tous")
        l_pref.set_param("city", "Lyon")
        l_pref.save()

        Dim l_reloaded As New cls_pref(l_file)
        l_reloaded.add_parameter("city", "Paris", cls_pref.enum_parameter_type.string, "Ville", "", True, "", "Tous")

        Assert.Equal("Lyon", l_reloaded.get_param("city"))
        Assert.Equal("", l_reloaded.get_param("unknown"))
    End Sub

    <Fact>
    Public Sub translation_is_read_from_its_file_with_parameters()
        Dim l_file As String = Path.Combine(test_env.new_temp_dir, "translation_t.xml")
        File.WriteAllText(l_file, "<translations><translation code='loading'><language lang='francais' value='Chargement de {0}'/><language lang='english' value='Loading {0}'/></translation></translations>")
        cls_translation.register_file("test_tr", l_file)

        Assert.Equal("Chargement de meteo", cls_translation.get_translation("test_tr", "loading", "meteo"))
        Assert.Equal("missing_code", cls_translation.get_translation("test_tr", "missing_code"))
        cls_translation.set_language("english")
        Try
            Assert.Equal("Loading meteo", cls_translation.get_translation("test_tr", "loading", "meteo"))
        Finally
            cls_translation.set_language("francais")
        End Try
    End Sub

    <Fact>
    Public Sub message_goes_from_a_client_to_a_server_communicator()
        Dim l_server As New DrariNor.cls_tcp_communicator(True, test_env.web_port + 1, test_env.web_port + 2)
        Dim l_client As New DrariNor.cls_tcp_communicator(False, test_env.web_port + 1, test_env.web_port + 2)
        Dim l_received As DrariNor.cls_tcp_message = Nothing
        AddHandler l_server.evt_msg_received, Sub(e_msg) l_received = e_msg
        Try
            l_server.connect()
            Assert.True(test_env.wait_for(Function() test_env.listening(test_env.web_port + 2)))
            Dim l_msg As New DrariNor.cls_tcp_message
            l_msg.to = DrariNor.cls_tools.get_current_ip
            l_msg.from = l_msg.to
            l_msg.msg_type = DrariNor.enum_tcp_msg_type.execute_function
            l_msg.param1 = "navigator.show_screen"
            l_msg.param2 = "home_menu"
            Assert.True(l_client.send_msg(l_msg))
            test_env.wait_for(Function() Not IsNothing(l_received))
        Finally
            l_client.Dispose()
            l_server.Dispose()
        End Try

        Assert.NotNull(l_received)
        Assert.Equal(DrariNor.enum_tcp_msg_type.execute_function, l_received.msg_type)
        Assert.Equal("home_menu", l_received.param2)
    End Sub

    <Fact>
    Public Sub a_message_whose_end_comes_in_a_later_read_than_the_one_before_is_received()
        Dim l_port As Integer = test_env.web_port + 3
        Dim l_server As New DrariNor.cls_tcp_communicator(True, test_env.web_port + 1, l_port)
        Dim l_received As New List(Of String)
        AddHandler l_server.evt_msg_received, Sub(e_msg) l_received.Add(CStr(e_msg.param2))
        DrariNor.cls_tcp_communicator.msg_format = DrariNor.enum_msg_format.binary
        Dim l_frames As New IO.MemoryStream
        For Each l_text As String In New String() {"un", "deux"}
            l_frames.Write(DrariNor.globals.start_marker, 0, DrariNor.globals.start_marker.Length)
            Dim l_msg As New DrariNor.cls_tcp_message With {.param1 = "navigator.show_screen", .param2 = l_text}
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(l_frames, l_msg)
            l_frames.Write(DrariNor.globals.end_marker, 0, DrariNor.globals.end_marker.Length)
        Next
        Dim l_bytes As Byte() = l_frames.ToArray
        Dim l_cut As Integer = l_bytes.Length - 10
        Try
            l_server.connect()
            Assert.True(test_env.wait_for(Function() test_env.listening(l_port)))
            Using l_client As New Net.Sockets.TcpClient("127.0.0.1", l_port)
                l_client.GetStream.Write(l_bytes, 0, l_cut)
                Assert.True(test_env.wait_for(Function() l_received.Count = 1))
                l_client.GetStream.Write(l_bytes, l_cut, l_bytes.Length - l_cut)
                Assert.True(test_env.wait_for(Function() l_received.Count = 2))
            End Using
        Finally
            l_server.Dispose()
        End Try
        Assert.Equal("un,deux", String.Join(",", l_received))
    End Sub

    <Fact>
    Public Sub disk_explorer_lists_the_folder_it_was_given()
        Dim l_dir As String = test_env.new_temp_dir
        Directory.CreateDirectory(Path.Combine(l_dir, "albums"))
        File.WriteAllText(Path.Combine(l_dir, "song.mp3"), "x")
        File.WriteAllText(Path.Combine(l_dir, "notes.txt"), "x")
        File.WriteAllText(Path.Combine(l_dir, "notes.p3"), "x")
        Dim l_explorer As New cls_disk_explorer("mp3")
        l_explorer.add_root_folder(l_dir)

        Dim l_files = l_explorer.get_file_list(l_dir)
        Dim l_folders = l_explorer.get_folder_list(l_dir)

        Assert.Equal(1, l_explorer.root_folders.Count)
        Assert.Equal(1, l_files.Count)
        Assert.EndsWith("song.mp3", l_files(0).path)
        Assert.Equal(1, l_folders.Count)

        ' Shown in a list explorer, the root is entered and a file of the folder, long enough to be
        ' kept in the cache, is validated: its path is the list's chosen file.
        For l_track As Integer = 1 To 50
            File.WriteAllText(Path.Combine(l_dir, "track" & l_track & ".mp3"), "x")
        Next
        Dim l_list As New DomotixProperties.cls_property_list_explorer("list_explorer", "test", l_explorer)
        l_list.value.selected_index = 0
        l_list.validate(Nothing, Nothing)
        l_list.value.selected_index = l_list.value.Count - 1
        l_list.validate(Nothing, Nothing)
        Assert.Equal(53, l_list.value.Count)
        Assert.EndsWith(".mp3", l_list.value.selected_file_path)
        Assert.Equal(l_list.current_item.value("list_item_path"), l_list.value.selected_file_path)
    End Sub

    <Fact>
    Public Sub list_selects_at_random_only_an_item_with_the_wanted_value()
        Dim l_list As New DomotixProperties.cls_property_list("list", "test")
        l_list.select_randomly_with_condition("list_item_type", "file")
        Assert.Equal(0, l_list.value.selected_index)

        For Each l_type As String In {"", "folder", "file"}
            Dim l_data As New DomotixProperties.cls_listview_data
            If l_type <> "" Then l_data.add_info("list_item_type", l_type)
            l_list.add_item(l_data, False)
        Next
        l_list.select_randomly_with_condition("list_item_type", "file")
        Assert.Equal(2, l_list.value.selected_index)
        Assert.Equal("file", l_list.current_item.value("list_item_type"))

        ' No item is a "back" row: the selection stays.
        Assert.True(Threading.Tasks.Task.Run(Sub() l_list.select_randomly_with_condition("list_item_type", "back")).Wait(10000))
        Assert.Equal(2, l_list.value.selected_index)

        ' Once the first item is removed, a criteria selects the file where it now stands.
        l_list.remove_item("0", Nothing)
        l_list.select_from_criteria("list_item_type=file", Nothing)
        Assert.Equal(1, l_list.value.selected_index)
    End Sub

    <Fact>
    Public Sub file_indexer_takes_a_folder_added_during_a_scan_at_the_next_scan()
        Dim l_first As String = test_env.new_temp_dir
        Dim l_second As String = test_env.new_temp_dir
        File.WriteAllText(Path.Combine(l_first, "a.mp3"), "x")
        File.WriteAllText(Path.Combine(l_second, "b.mp3"), "x")
        Directory.CreateDirectory(Path.Combine(l_first, "album", "disc"))
        Dim l_pref As String = test_env.new_temp_dir & "/"
        Dim l_indexer As New test_file_indexer(l_pref)
        Dim l_ended As New Threading.AutoResetEvent(False)
        AddHandler l_indexer.evt_indexation_ended_and_new_items_found, Sub() l_ended.Set()

        Using l_dialog As New test_dialog
            l_dialog.install()
            l_indexer.add_root_folder(l_first)
            ' The second folder is added while the first one is being scanned.
            l_indexer.on_file_found = Sub() l_indexer.add_root_folder(l_second)
            l_indexer.analyse()
            Assert.True(l_ended.WaitOne(60000))
            l_indexer.analyse()
            Assert.True(l_ended.WaitOne(60000))
        End Using

        Assert.Equal({"a.mp3", "b.mp3"}, l_indexer.found.ToArray)

        ' A file added two folders down is found by the scan of the next start.
        File.WriteAllText(Path.Combine(l_first, "album", "disc", "c.mp3"), "x")
        Dim l_next As New test_file_indexer(l_pref)
        AddHandler l_next.evt_indexation_ended_and_new_items_found, Sub() l_ended.Set()
        l_next.add_root_folder(l_first)
        Using l_dialog As New test_dialog
            l_dialog.install()
            l_next.analyse()
            Assert.True(l_ended.WaitOne(60000))
        End Using
        Assert.Equal({"c.mp3"}, l_next.found.ToArray)
    End Sub

    <Fact>
    Public Sub data_serializer_gives_back_the_value_it_serialized()
        For Each l_value As Object In {"", "salon", 12}
            Assert.Equal(l_value, cls_data_serializer.unserialize(cls_data_serializer.serialize(l_value)))
        Next
    End Sub

    <Fact>
    Public Sub remote_action_reaches_the_handler_registered_through_cls_control()
        Dim l_actions As New List(Of String)
        ZalviVo.cls_control.add_action_received_handler("test", Sub(e_action) l_actions.Add(e_action))
        Try
            ZalviVo.cls_control.select_remote("keyboard")
            Dim l_remote As New MimeTec.cls_keyboard_remote
            l_remote.init()
            Assert.True(l_remote.IsHooked(13))
            Assert.False(l_remote.IsHooked(65))
            ' The Menu key's shortcut, Ctrl then M, as Mono delivers them.
            l_remote.IsHooked(Keys.ControlKey)
            Assert.True(l_remote.IsHooked(Keys.M))
            l_remote.finish()
        Finally
            ZalviVo.cls_control.remove_action_received_handler("test")
        End Try

        Assert.Equal(New String() {"remote_btn_ok", "remote_btn_menu"}, l_actions.ToArray)
    End Sub

    <Fact>
    Public Sub rss_file_is_read_into_cleaned_feeds()
        Dim l_file As String = Path.Combine(test_env.new_temp_dir, "feed.xml")
        File.WriteAllText(l_file, "<rss version='2.0'><channel><title>t</title><item><title>Orage &amp;amp; pluie</title><description>&lt;b&gt;Alerte&lt;/b&gt; orange</description><link>http://news.example/1</link></item></channel></rss>")
        Dim l_feeds As col_feed = Nothing
        Dim l_done As New Threading.ManualResetEvent(False)
        Dim l_rss As New cls_rss("news", l_file, 3600)
        AddHandler l_rss.evt_new_item, Sub(e_sender, e_feeds)
                                           l_feeds = e_feeds
                                           l_done.Set()
                                       End Sub

        Assert.True(l_done.WaitOne(60000))
        Assert.Equal(1, l_feeds.Count)
        Assert.Equal("Orage & pluie", l_feeds(0).title)
        Assert.Equal("Alerte orange", l_feeds(0).descriptin)
        Assert.Equal("http://news.example/1", l_feeds(0).link)
    End Sub

    <Fact>
    Public Sub zip_round_trip_gives_back_the_files()
        Dim l_src As String = test_env.new_temp_dir
        Dim l_dst As String = test_env.new_temp_dir
        File.WriteAllText(Path.Combine(l_src, "skin_info.xml"), "<skin/>")
        Dim l_zip As String = Path.Combine(test_env.new_temp_dir, "skin.zip")

        Assert.True(cls_zip.zip(l_zip, l_src, ""))
        Assert.True(cls_zip.unzip(l_zip, l_dst))
        Assert.False(cls_zip.unzip(Path.Combine(l_dst, "skin_info.xml"), l_dst))

        Assert.Equal("<skin/>", File.ReadAllText(Path.Combine(l_dst, "skin_info.xml")))
    End Sub

End Class

''' <summary>
''' A file indexer as the music, video and photo ones are: it keeps the name of each new file it is
''' given, then runs on_file_found.
''' </summary>
Public Class test_file_indexer
    Inherits cls_file_indexer_base

    Public found As New List(Of String)
    Public on_file_found As Action

    Public Sub New(ByVal e_pref_directory As String)
        MyBase.New(";mp3;", e_pref_directory, "test")
    End Sub

    Public Overrides Sub new_file_detected(ByVal e_file_path As String)
        found.Add(Path.GetFileName(e_file_path))
        If Not IsNothing(on_file_found) Then on_file_found.Invoke()
    End Sub
End Class
