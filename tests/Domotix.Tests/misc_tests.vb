Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' Stands for the navigator while the program must not quit: its idle clock and quit_domotix.
''' </summary>
Public Class misc_navigator
    Inherits DomotixModules.cls_module
    Public quit_calls As Integer
    Public Sub New()
        MyBase.New("navigator", "", "")
    End Sub
    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        e_methods.add("quit_domotix", Sub(p1, p2) quit_calls += 1, "", "")
    End Sub
    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        e_properties.add(New cls_property_string("last_function_time", module_name) With {.value = Environment.TickCount.ToString})
    End Sub
End Class

Public Class misc_env
    Public Shared dialog As New test_dialog

    ''' <summary>
    ''' The plug-in module as the started program found it under plugins/, with its preferences
    ''' cleared (then seeded by e_seed) before it is loaded, and the answering dialog manager in
    ''' place until restore.
    ''' </summary>
    Public Shared Function load_plugin(ByVal e_name As String, Optional ByVal e_seed As Action(Of String) = Nothing) As Object
        test_env.init()
        If Not cls_binder.h_modules.does_module_exist(e_name) OrElse Not cls_binder.h_modules.get_item_by_name(e_name).is_loaded Then
            Dim l_pref As String = Path.Combine(Application.StartupPath, "pref", e_name)
            If Directory.Exists(l_pref) Then Directory.Delete(l_pref, True)
            If Not IsNothing(e_seed) Then e_seed(Directory.CreateDirectory(l_pref).FullName)
        End If
        test_env.start_program()
        dialog.install()
        dialog.answers.Clear()
        dialog.calls.Clear()
        Return cls_binder.h_modules.get_item_by_name(e_name).objet
    End Function

    Public Shared Sub restore()
        dialog.Dispose()
    End Sub

    ''' <summary>
    ''' A second instance of a loaded module over the same folders, as after a restart.
    ''' </summary>
    Public Shared Function reload(ByVal e_name As String) As Object
        Dim l_referer = cls_binder.h_modules.get_item_by_name(e_name)
        Return Activator.CreateInstance(l_referer.module_class, New Object() {l_referer.module_directory, l_referer.pref_directory})
    End Function

    Public Shared Function prop(ByVal e_module As String, ByVal e_name As String) As Object
        Return CObj(cls_binder.get_property(e_module, e_name)).value
    End Function
End Class

''' <summary>
''' The autoshutdown plug-in (DomotixAutoShutdown) with the built-in domotix_computer module; the clock is driven
''' by firing the module's own timer at once.
''' </summary>
Public Class autoshutdown_tests
    Implements IDisposable
    Private ReadOnly dialog As test_dialog = misc_env.dialog
    Private ReadOnly power_file As String

    Public Sub New()
        misc_env.load_plugin("autoshutdown")
        power_file = Path.Combine(Application.StartupPath, "power_requests.txt")
        File.Delete(power_file)
    End Sub

    ''' <summary>
    ''' Fires the module's timer now, with no later period, and waits for e_condition.
    ''' </summary>
    Private Shared Function tick(ByVal e_condition As Func(Of Boolean), Optional ByVal e_module As Object = Nothing) As Boolean
        If IsNothing(e_module) Then e_module = cls_binder.h_modules.get_item_by_name("autoshutdown").objet
        Dim l_timer As Threading.Timer = test_env.field(e_module, "tim")
        l_timer.Change(0, Threading.Timeout.Infinite)
        Return test_env.wait_for(e_condition, 5)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        misc_env.restore()
    End Sub

    Private Function power_requests() As String
        Return If(File.Exists(power_file), File.ReadAllText(power_file), "")
    End Function

    Private Shared Sub set_idle_minutes(ByVal e_minutes As Integer)
        CType(cls_binder.get_property("navigator", "last_function_time"), cls_property_string).value = (Environment.TickCount - e_minutes * 60000).ToString
    End Sub

    <Fact>
    Public Sub scheduled_action_warns_then_runs_at_zero()
        dialog.answers.Enqueue(5)
        cls_binder.execute("autoshutdown.set_remaining_minutes", "", Nothing)
        dialog.answers.Enqueue(1)
        cls_binder.execute("autoshutdown.set_action_to_perform", "", Nothing)
        dialog.answers.Enqueue(True)
        cls_binder.execute("autoshutdown.toggle_enable", "", Nothing)
        Assert.True(misc_env.prop("autoshutdown", "is_enabled"))
        Assert.Equal("Mettre en veille l'ordinateur", misc_env.prop("autoshutdown", "action_to_perform"))

        Assert.True(tick(Function() dialog.has_call("alert:Mise en veille du PC dans ")))
        Assert.Equal("", power_requests)

        CType(cls_binder.get_property("autoshutdown", "shutdown_date"), cls_property_date).value = Now.AddSeconds(-1)
        Assert.True(tick(Function() power_requests() <> ""))
        Assert.Equal("SetSuspendState hibernate=0" & vbLf, power_requests)
        Assert.False(misc_env.prop("autoshutdown", "is_enabled"))

        ' Enabled with no countdown and the minutes dialog cancelled, the plan stays off.
        dialog.answers.Enqueue(True)
        dialog.answers.Enqueue(-1)
        cls_binder.execute("autoshutdown.toggle_enable", "", Nothing)
        Assert.False(misc_env.prop("autoshutdown", "is_enabled"))
    End Sub

    <Fact>
    Public Sub computer_is_shut_down_only_after_the_idle_delay()
        Dim l_referer = cls_binder.h_modules.get_item_by_name("navigator")
        Dim l_program_navigator = l_referer.objet
        Dim l_navigator As New misc_navigator
        dialog.answers.Enqueue(True)
        cls_binder.execute("autoshutdown.toggle_enable_autoshutdown", "", Nothing)
        dialog.answers.Enqueue(10)
        cls_binder.execute("autoshutdown.specify_auto_shutdown_delay", "", Nothing)
        l_referer.objet = l_navigator
        Try
            set_idle_minutes(9)
            tick(Function() False, Nothing)
            Assert.Equal("", power_requests)

            set_idle_minutes(11)
            Assert.True(tick(Function() power_requests() <> ""))
            Assert.StartsWith("ExitWindowsEx", power_requests)
            Assert.Equal(1, l_navigator.quit_calls)
        Finally
            l_referer.objet = l_program_navigator
            dialog.answers.Enqueue(False)
            cls_binder.execute("autoshutdown.toggle_enable_autoshutdown", "", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub screensaver_starts_after_the_idle_delay_unless_playing_forbids_sleep()
        Dim l_events As New List(Of String)
        Dim l_handler As cls_binder.evt_event_raisedEventHandler = Sub(e_event, e_param) l_events.Add(e_event.module & "." & e_event.code)
        AddHandler cls_binder.evt_event_raised, l_handler
        cls_binder.execute("autoshutdown.enable_screensaver.set_to_true", "", Nothing)
        dialog.answers.Enqueue(5)
        cls_binder.execute("autoshutdown.specify_screensaver_delay", "", Nothing)
        Try
            set_idle_minutes(6)
            cls_current_playing.enable_sleep.value = False
            tick(Function() False)
            Assert.DoesNotContain("autoshutdown.start_screensaver", l_events)

            cls_current_playing.enable_sleep.value = True
            Assert.True(tick(Function() l_events.Contains("autoshutdown.start_screensaver")))
        Finally
            RemoveHandler cls_binder.evt_event_raised, l_handler
            cls_binder.execute("autoshutdown.enable_screensaver.set_to_false", "", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub chosen_action_and_delays_are_kept_across_a_restart()
        dialog.answers.Enqueue(1)
        cls_binder.execute("autoshutdown.set_action_to_perform", "", Nothing)
        dialog.answers.Enqueue(15)
        cls_binder.execute("autoshutdown.specify_auto_shutdown_delay", "", Nothing)

        Dim l_again As Object = misc_env.reload("autoshutdown")
        Try
            Assert.Equal("Mettre en veille l'ordinateur", l_again.properties.get_item_from_name("action_to_perform").value)
            Assert.Equal(15, l_again.properties.get_item_from_name("auto_shutdown_delay").value)
            CType(l_again.properties.get_item_from_name("is_enabled"), cls_property_boolean).value = True
            Assert.True(tick(Function() power_requests() <> "", l_again))
            Assert.StartsWith("SetSuspendState", power_requests)
        Finally
            l_again.Dispose()
        End Try
    End Sub
End Class

''' <summary>
''' The start-up optimiser (DomotixStarterOptimizer): with no ngen.exe in the framework folder here, each command it
''' runs is seen in the log.
''' </summary>
Public Class starter_optimizer_tests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        misc_env.restore()
    End Sub
    <Fact>
    Public Sub ngen_runs_for_each_assembly_of_the_program_behind_the_wait_dialog()
        misc_env.load_plugin("domotix_starter_optimizer")
        Dim l_log As New Text.StringBuilder
        Dim l_length As Integer = -1
        Dim l_handler As cls_log.evt_log_has_changeEventHandler = Sub(e_log)
                                                                      If l_length >= 0 Then l_log.Append(e_log.Substring(l_length))
                                                                      l_length = e_log.Length
                                                                  End Sub
        Dim l_files As Integer = Directory.GetFiles(Application.StartupPath, "*.dll", SearchOption.AllDirectories).Length + Directory.GetFiles(Application.StartupPath, "*.exe", SearchOption.AllDirectories).Length
        AddHandler cls_log.evt_log_has_change, l_handler
        Try
            cls_log.log(cls_log.enum_log_criticity.info, "test")
            cls_binder.execute("domotix_starter_optimizer.apply_optimization", "", Nothing)
            Dim l_applied As String = l_log.ToString
            l_log.Length = 0
            cls_binder.execute("domotix_starter_optimizer.remove_optimization", "", Nothing)

            Dim l_ngen As String = "debug : /usr/lib/mono/4.5/ngen.exe "
            Assert.Equal(l_files, Text.RegularExpressions.Regex.Matches(l_applied, l_ngen & " /delete """).Count)
            Assert.Contains(l_ngen & " /delete """ & Path.Combine(Application.StartupPath, "Bass.Net") & """", l_applied)
            Assert.Equal(l_files, Text.RegularExpressions.Regex.Matches(l_applied, l_ngen & """" & Application.StartupPath).Count)
            Assert.Equal(l_files, Text.RegularExpressions.Regex.Matches(l_log.ToString, l_ngen & " /delete """).Count)
            Assert.Equal(0, Text.RegularExpressions.Regex.Matches(l_log.ToString, l_ngen & """").Count)
        Finally
            RemoveHandler cls_log.evt_log_has_change, l_handler
        End Try
        Assert.Equal(New String() {"wait:Optimisation des composants...", "close_wait", "wait:Suppression des optimisations...", "close_wait"}, misc_env.dialog.calls.ToArray)
    End Sub
End Class

''' <summary>
''' The speech plug-in (DomotixTextToSpeach): espeak-ng speaks into bin/speech_output.wav, measured with sox.
''' </summary>
Public Class text_to_speach_tests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        misc_env.restore()
    End Sub
    Private ReadOnly speech As Object = misc_env.load_plugin("text_to_speach")

    ''' <summary>
    ''' Speaks e_text, lets it be heard for e_stop_after seconds (all of it when 0) and returns
    ''' how long the sound heard lasts.
    ''' </summary>
    Private Function speak(ByVal e_text As String, Optional ByVal e_stop_after As Integer = 0) As Double
        Dim l_wave As String = Path.Combine(Application.StartupPath, "speech_output.wav")
        File.Delete(l_wave)
        cls_binder.execute("text_to_speach.speak", e_text, Nothing)
        Dim l_thread As Threading.Thread = test_env.field(speech, "t")
        If e_stop_after > 0 AndAlso Not l_thread.Join(e_stop_after * 1000) Then cls_binder.execute("text_to_speach.stop", "", Nothing)
        Assert.True(l_thread.Join(60000))
        Dim l_sox As Process = Process.Start(New ProcessStartInfo("soxi", "-D """ & l_wave & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Return Double.Parse(l_sox.StandardOutput.ReadToEnd, Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub text_is_spoken_and_stop_cuts_it_short()
        Assert.InRange(speak("Bonjour, le film commence."), 1.0, 5.0)
        Assert.InRange(speak(String.Join(", ", Linq.Enumerable.Repeat("le film commence dans une minute", 20)), 2), 1.5, 4.0)
    End Sub

    <Fact>
    Public Sub chosen_speed_and_voice_apply_and_are_kept_across_a_restart()
        misc_env.dialog.answers.Enqueue(4)
        cls_binder.execute("text_to_speach.select_speed", "", Nothing)
        Dim l_fast As Double = speak("Bonjour, le film commence.")
        misc_env.dialog.answers.Enqueue(0)
        cls_binder.execute("text_to_speach.select_speed", "", Nothing)
        misc_env.dialog.answers.Enqueue(2)
        cls_binder.execute("text_to_speach.select_voice", "", Nothing)
        Assert.True(speak("Bonjour, le film commence.") > l_fast * 1.5)

        Dim l_again As Object = misc_env.reload("text_to_speach")
        Assert.Equal("Très lent", l_again.properties.get_item_from_name("speed").value)
        Assert.Equal(misc_env.prop("text_to_speach", "voice"), l_again.properties.get_item_from_name("voice").value)
        Assert.NotEqual("", misc_env.prop("text_to_speach", "voice"))
    End Sub

    <Fact>
    Public Sub speak_dialog_switch_is_on_first_and_kept_across_a_restart()
        Assert.True(misc_env.prop("text_to_speach", "speak_dialog"))
        cls_binder.execute("text_to_speach.speak_dialog.toggle_value", "", Nothing)

        Assert.False(misc_env.reload("text_to_speach").properties.get_item_from_name("speak_dialog").value)
    End Sub
End Class

''' <summary>
''' The photo plug-in (BrilaDor) over a folder of small pictures made here: a.jpg and b.png of March
''' 2021, c.jpg and sub/d.jpg of July 2022.
''' </summary>
Public Class photo_tests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        misc_env.restore()
    End Sub
    Private Shared folder As String
    Private ReadOnly explorer As i_explorer

    Public Sub New()
        misc_env.load_plugin("photo")
        explorer = misc_env.prop("photo", "photo_explorer")
        If Not IsNothing(folder) Then Exit Sub
        folder = test_env.new_temp_dir
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        For Each l_picture As String In New String() {"a.jpg 2021-03-10", "b.png 2021-03-20", "c.jpg 2022-07-01", "sub/d.jpg 2022-07-02"}
            Dim l_file As String = Path.Combine(folder, l_picture.Split(" "c)(0))
            Using l_image As New Drawing.Bitmap(40, 20)
                l_image.Save(l_file, If(l_file.EndsWith("png"), Drawing.Imaging.ImageFormat.Png, Drawing.Imaging.ImageFormat.Jpeg))
            End Using
            File.SetLastWriteTime(l_file, Date.Parse(l_picture.Split(" "c)(1), Globalization.CultureInfo.InvariantCulture))
        Next
        misc_env.dialog.answers.Enqueue(0)
        misc_env.dialog.answers.Enqueue(folder)
        ' a second slot whose folder choice is cancelled: the first slot is still applied
        misc_env.dialog.answers.Enqueue(1)
        misc_env.dialog.answers.Enqueue("")
        cls_binder.execute("photo.set_directories", "", Nothing)
        Assert.True(test_env.wait_for(Function() misc_env.dialog.has_call("alert:4 nouveau(x) fichier(s) photo indexé(s)")))
    End Sub

    Private Function names(ByVal e_items As col_explorer_item) As String
        Dim l_names As New List(Of String)
        For Each l_item As cls_explorer_item In e_items
            l_names.Add(Path.GetFileNameWithoutExtension(l_item.path))
        Next
        l_names.Sort()
        Return String.Join(",", l_names)
    End Function

    <Fact>
    Public Sub chosen_folder_is_indexed_and_browsed_by_folder_and_by_month()
        Assert.Equal("disk,month", String.Join(",", Linq.Enumerable.Select(explorer.root_folders.Cast(Of cls_explorer_item), Function(i) i.path)))
        Dim l_root As cls_explorer_item = explorer.get_folder_list("disk")(0)
        Assert.Equal("a,b,c", names(explorer.get_file_list(l_root.path)))
        Assert.Equal("d", names(explorer.get_file_list(explorer.get_folder_list(l_root.path)(0).path)))

        Dim l_months As col_explorer_item = explorer.get_folder_list("month")
        Assert.Equal(New String() {"month\2022-07-01", "month\2021-03-01"}, Linq.Enumerable.Select(l_months.Cast(Of cls_explorer_item), Function(i) i.path).Take(2).ToArray)
        Assert.Equal("2021 - " & MonthName(3) & " (2)", l_months(1).text)
        Assert.Equal("a,b", names(explorer.get_file_list(l_months(1).path)))
    End Sub

    <Fact>
    Public Sub pictures_of_a_month_come_with_their_thumbnails_read_back_from_the_database()
        Dim l_items As col_explorer_item = explorer.get_file_list("month\2021-03-01")
        Assert.Equal(New Drawing.Size(110, 80), CType(l_items(0).image, Drawing.Image).Size)
        Assert.True(File.Exists(Path.Combine(Application.StartupPath, "pref/photo/picture_thumb.mdb")))
    End Sub

    <Fact>
    Public Sub photo_list_draws_each_picture_beside_its_thumbnail()
        cls_binder.execute("navigator.show_screen", "photo", Nothing)
        Dim l_list As AlriLor.cls_control_listview = AlriLor.cls_navigator.get_screen_by_name("photo").controls.get_control_by_name("list")
        AlriLor.cls_navigator.main_form.Invoke(Sub() l_list.goto("month\2021-03-01", Nothing))
        Dim l_thumb As AlriLor.cls_control_image = l_list.layouts.get_current_layout.controls_normal.controls.get_control_by_name("i")
        Assert.True(test_env.wait_for(Function() Not IsNothing(l_thumb.image) AndAlso l_thumb.image.Size = New Drawing.Size(110, 80)))
        cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
    End Sub

    ''' <summary>
    ''' The height of the picture shown, 0 while none is (the module disposes the last one first).
    ''' </summary>
    Private Shared Function picture_height() As Integer
        Try
            Return misc_env.prop("photo", "current_picture").Height
        Catch ex As Exception
            Return 0
        End Try
    End Function

    <Fact>
    Public Sub picture_is_shown_then_rotated_on_disk()
        Dim l_file As String = Path.Combine(folder, "sub/d.jpg")
        cls_binder.execute("photo.show_picture", l_file, Nothing)
        Assert.True(test_env.wait_for(Function() Not IsNothing(misc_env.prop("photo", "current_picture"))))
        cls_binder.execute("photo.set_picture_for_rotation", "", Nothing)
        Dim l_previews As col_listview_data = CType(cls_binder.get_property("photo", "list_rotation"), cls_property_list).value
        Assert.Equal(4, l_previews.Count)
        Assert.Equal("90", l_previews(1).t_info("list_item_angle"))

        cls_binder.execute("photo.apply_rotation", "90", Nothing)

        Using l_image As Drawing.Image = Drawing.Image.FromFile(l_file)
            Assert.Equal(New Drawing.Size(20, 40), l_image.Size)
        End Using
        Assert.True(test_env.wait_for(Function() picture_height() = 40))
        Assert.Equal("close_wait", misc_env.dialog.calls.Last)

        ' Shown through a transition in mode stretch or scaled_zoom, the next picture takes the
        ' place of the one on screen.
        cls_binder.execute("navigator.show_screen", "photo_view", Nothing)
        Dim l_screen As AlriLor.cls_screen = AlriLor.cls_navigator.get_screen_by_name("photo_view")
        Dim l_picture As AlriLor.cls_control_image = l_screen.controls.get_control_by_name("picture")
        Try
            For Each l_mode As String In New String() {"stretch", "scaled_zoom"}
                Dim l_node As New Xml.XmlDocument
                l_node.LoadXml("<image mode='" & l_mode & "' transition='fade'/>")
                AlriLor.cls_navigator.main_form.Invoke(Sub()
                                                           l_picture.init_from_node(l_node.DocumentElement, "")
                                                           l_picture.image = New Drawing.Bitmap(40, 20)
                                                           l_picture.image = New Drawing.Bitmap(20, 40)
                                                       End Sub)
            Next
        Finally
            cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
            AlriLor.cls_navigator.main_form.Invoke(Sub() l_screen.recreate_from_xml())
        End Try
    End Sub

    <Fact>
    Public Sub reset_db_indexes_the_folders_again()
        misc_env.dialog.calls.Clear()
        misc_env.dialog.answers.Enqueue(True)
        cls_binder.execute("photo.reset_db", "", Nothing)

        Assert.True(test_env.wait_for(Function() misc_env.dialog.has_call("alert:4 nouveau(x) fichier(s) photo indexé(s)")))
        Assert.Equal("a,b", names(explorer.get_file_list("month\2021-03-01")))
    End Sub
End Class

''' <summary>
''' The Deezer player plug-in (DomotixDeezer2), with a playlist saved by an earlier run and the song library
''' of its deezer.zip.
''' </summary>
Public Class deezer_tests
    Implements IDisposable

    Public Sub New()
        misc_env.load_plugin("deezer", Sub(e_dir) File.WriteAllText(Path.Combine(e_dir, "playlist.xml"), "<ds_playlist>" & _
            "<tbl_playlist><title>Vent du nord</title><artist>Les Marmottes</artist><album>Sommets</album><id>11</id></tbl_playlist>" & _
            "<tbl_playlist><title>Minuit</title><artist>Clara Nuit</artist><album>Lune rousse</album><id>12</id></tbl_playlist>" & _
            "<tbl_playlist><title>Vagues</title><artist>Trio Azur</artist><album>Sur la plage</album><id>13</id></tbl_playlist></ds_playlist>"))
        test_env.start_web()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cls_binder.execute("deezer.stop", "", Nothing)
        misc_env.restore()
    End Sub

    <Fact>
    Public Sub songs_of_the_playlist_play_in_the_player_page_with_next_previous_and_stop()
        Dim l_player As Object = misc_env.prop("deezer", "deezer_ctrl")
        cls_binder.execute("deezer.play_from_playlist", "1", Nothing)
        Assert.Equal("Minuit", misc_env.prop("deezer", "current_title"))
        Assert.Equal("Clara Nuit", misc_env.prop("deezer", "current_author"))
        Assert.True(misc_env.prop("deezer", "is_playing"))
        Assert.EndsWith("deezer.html", l_player.get_current_url())
        Assert.Contains("idSong=12&", l_player.Document.html)

        cls_binder.execute("deezer.next", "", Nothing)
        Assert.Equal("Vagues", misc_env.prop("deezer", "current_title"))
        cls_binder.execute("deezer.next", "", Nothing)
        Assert.Equal("Vent du nord", misc_env.prop("deezer", "current_title"))
        cls_binder.execute("deezer.previous", "", Nothing)
        Assert.Equal("Vagues", misc_env.prop("deezer", "current_title"))

        cls_binder.execute("deezer.stop", "", Nothing)
        Assert.True(misc_env.prop("deezer", "is_stop"))
        Assert.False(misc_env.prop("deezer", "is_playing"))
        Assert.EndsWith("nopage.html", l_player.get_current_url())
    End Sub

    <Fact>
    Public Sub songs_found_by_title_or_artist_are_added_to_the_playlist()
        misc_env.dialog.answers.Enqueue("nuit")
        cls_binder.execute("deezer.search", "", Nothing)
        Dim l_found As List(Of Hashtable) = CType(cls_binder.get_property("deezer", "list_search"), cls_property_list).value.Cast(Of cls_listview_data).Select(Function(l) l.t_info).ToList
        Assert.Equal("Minuit,Étoile filante", String.Join(",", l_found.Select(Function(l) l("list_item_title"))))

        cls_binder.execute("deezer.add_to_playlist", l_found(1)("list_item_id"), Nothing)
        Dim l_playlist As col_listview_data = CType(cls_binder.get_property("deezer", "playlist"), cls_property_list).value
        Assert.Equal("Clara Nuit", l_playlist(3).t_info("list_item_artist"))
        Assert.Equal("Étoile filante", l_playlist(3).t_info("list_item_title"))
        cls_binder.execute("deezer.playlist.remove_item", "3", Nothing)
    End Sub

    <Fact>
    Public Sub cover_of_the_song_played_comes_from_the_shop()
        cls_binder.execute("deezer.play_from_playlist", "0", Nothing)

        Assert.True(test_env.wait_for(Function() Not IsNothing(misc_env.prop("deezer", "current_cover")), 30))
        Assert.Equal(New Drawing.Size(200, 200), misc_env.prop("deezer", "current_cover").Size)
    End Sub
End Class
