Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The TV jobs (MimeLor with its sources and guide), the plug-in loaded by the started program and
''' its methods run on the program's thread as the skin runs them; the sources reach the web
''' stand-in, the program-driven ones read the files in stubs/tv_programs.
''' </summary>
Public Class tv_tests
    Implements IDisposable

    Private programs_dir As String
    Private dialog As New test_dialog

    Public Sub New()
        test_env.init()
        test_env.start_web()
        programs_dir = Path.GetFullPath(Path.Combine(Application.StartupPath, "../stubs/tv_programs")) & "/"
        ' Pouchin TV keeps its channels in the user's application data folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", programs_dir)
        test_env.start_program()
        If Not cls_binder.h_modules.get_item_by_name("tv").is_loaded AndAlso Directory.Exists(Path.Combine(Application.StartupPath, "pref/tv")) Then
            Directory.Delete(Path.Combine(Application.StartupPath, "pref/tv"), True)
        End If
        dialog.install()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

    ''' <summary>
    ''' Runs tv.e_method on the program's thread, the dialogs it opens answered in turn by
    ''' e_answers.
    ''' </summary>
    Private Sub run(ByVal e_method As String, ByVal e_param As Object, ByVal ParamArray e_answers As Object())
        For Each l_answer As Object In e_answers
            dialog.answers.Enqueue(l_answer)
        Next
        AlriLor.cls_navigator.main_form.Invoke(Sub() cls_binder.execute("tv." & e_method, e_param, Nothing))
        Assert.Empty(dialog.answers)
    End Sub

    Private Shared Function prop(ByVal e_name As String) As Object
        Return CObj(cls_binder.get_property("tv", e_name)).value
    End Function

    Private Shared Function channels() As List(Of Hashtable)
        Return CType(prop("list_channel"), col_listview_data).Cast(Of cls_listview_data).Select(Function(l) l.t_info).ToList
    End Function

    Private Shared Function names() As String
        Return String.Join(",", channels.Select(Function(c) c("list_item_name").ToString & If(CBool(c("list_item_activated")), "", "-")))
    End Function

    ''' <summary>
    ''' Chooses the source named e_source in the source dialog.
    ''' </summary>
    Private Sub select_source(ByVal e_source As String)
        run("select_tv_source", Nothing, New Func(Of ArrayList, Object)(Function(l) l.IndexOf(e_source)))
        Assert.Equal(e_source, prop("current_source_name"))
        run("reinit_source_channels", Nothing, True)
    End Sub

    <Fact>
    Public Sub neuf_source_chosen_and_configured_lists_its_channels_with_their_logos()
        select_source("NeufTV")
        Assert.Equal("TV Un,TV Deux,TV Trois", names)
        Assert.True(CBool(prop("is_tv_source_selected")))
        Assert.Equal("uc_source_control", prop("tv_ctrl").GetType.Name)
        Assert.NotNull(channels(0)("list_item_image"))
        Assert.True(File.Exists(Path.Combine(Application.StartupPath, "pref/tv/channel_logo/tvun.gif")))

        ' A channel hidden, then the playlist synchronised again: the rebuilt list shows it, and a
        ' later change keeps it so.
        run("channel_toggle_activated", channels(0)("list_item_code"))
        Assert.Equal("TV Un-,TV Deux,TV Trois", names)
        run("configure_current_source", Nothing, 0)
        Assert.Equal("TV Un,TV Deux,TV Trois", names)
        run("channel_toggle_activated", channels(2)("list_item_code"))
        Assert.Equal("TV Un,TV Deux,TV Trois-", names)
        run("reinit_source_channels", Nothing, True)
        Assert.Equal("TV Un,TV Deux,TV Trois", names)
    End Sub

    <Fact>
    Public Sub channels_are_watched_by_number_list_and_previous_then_stopped()
        select_source("NeufTV")
        run("send_number", "2")
        Assert.Equal("TV Deux", prop("current_author"))
        Assert.True(CBool(prop("is_playing")))
        ' Digits typed in a row make one number: 2 then 1 is channel 21, which does not exist.
        run("send_number", "1")
        Assert.Equal("TV Deux", prop("current_author"))
        run("show_channel", channels(2)("list_item_code"))
        Assert.Equal("TV Trois", prop("current_author"))
        Assert.Equal("3", prop("current_channel_index"))
        Assert.Equal(channels(2)("list_item_code"), CType(prop("current_program"), Hashtable)("list_item_code"))
        run("show_previous_channel", Nothing)
        Assert.Equal("TV Deux", prop("current_author"))
        run("show_channel", "http://unknown.example/x")
        Assert.Equal("TV Deux", prop("current_author"))
        run("stop", Nothing)
        Assert.True(CBool(prop("is_stop")))
        Assert.False(CBool(prop("is_playing")))
    End Sub

    <Fact>
    Public Sub channels_are_ordered_and_given_a_logo()
        select_source("NeufTV")
        run("manage_channels", Nothing, 1, New Func(Of ArrayList, Object)(Function(l)
                                                                              l.Reverse()
                                                                              Return l
                                                                          End Function))
        Assert.Equal("TV Trois,TV Deux,TV Un", names)
        Assert.Equal(1, CInt(channels(0)("list_item_index")))

        Dim l_logo As New Drawing.Bitmap(8, 8)
        l_logo.SetPixel(1, 1, Drawing.Color.Red)
        run("channel_change_logo", channels(0)("list_item_code"), l_logo)
        Assert.True(CType(channels(0)("list_item_image"), Drawing.Bitmap).GetPixel(1, 1).R > 200)
        run("manage_channels", Nothing, 3)
        Assert.Equal("TV Un,TV Deux,TV Trois", names)
    End Sub

    <Fact>
    Public Sub keys_reach_the_channels_screen_left_from_the_tv_screen()
        select_source("NeufTV")
        Dim l_form As AlriLor.frm_main = AlriLor.cls_navigator.main_form
        cls_binder.execute("navigator.show_screen", "tv", Nothing)
        ' The window is the active one and the tv control has the keys, as once the user has clicked
        ' the picture.
        DomotixTools.cls_api.SetForegroundWindow(CType(l_form.Invoke(Function() l_form.Handle), IntPtr))
        Assert.True(test_env.wait_for(Function() CBool(l_form.Invoke(Function() l_form.Controls.Cast(Of Control).First(Function(l_ctrl) Not "special".Equals(l_ctrl.Tag)).Focus()))))
        cls_binder.execute("navigator.show_screen", "tv_channels", Nothing)
        Assert.True(CBool(l_form.Invoke(Function() l_form.Focused)))
        cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
    End Sub

    <Fact>
    Public Sub manual_record_of_the_channel_shown_is_listed_then_deleted()
        Dim l_dir As String = test_env.new_temp_dir & "\" ' as the folder dialog gives it
        select_source("NeufTV")
        run("set_records_directory", Nothing, True, l_dir)
        run("stop", Nothing)
        run("toggle_record", Nothing)
        Assert.Contains(dialog.calls, Function(m) m.Contains("regardez d'abord une chaine"))

        run("show_channel", channels(0)("list_item_code"))
        run("toggle_record", Nothing)
        Assert.True(CBool(prop("is_recording")))
        Dim l_record As Hashtable = CType(prop("list_records"), col_listview_data).Cast(Of cls_listview_data).Last.t_info
        Assert.True(test_env.wait_for(Function() File.Exists(l_record("list_item_path").ToString)))
        dialog.answers.Enqueue(False)
        Assert.False(cls_binder.h_modules.get_item_by_name("tv").objet.allow_to_quit)

        run("toggle_record", Nothing)
        Assert.False(CBool(prop("is_recording")))
        l_record = CType(prop("list_records"), col_listview_data).Cast(Of cls_listview_data).Last.t_info
        Assert.Equal("manual", l_record("list_item_record_type").ToString)
        Assert.Equal("recorded", l_record("list_item_record_state").ToString)
        Assert.StartsWith(l_dir & "TV Un - ", l_record("list_item_path").ToString)
        Assert.True(New FileInfo(l_record("list_item_path").ToString).Length > 0)
        Assert.True(cls_binder.h_modules.get_item_by_name("tv").objet.allow_to_quit)

        Dim l_count As Integer = CType(prop("list_records"), col_listview_data).Count
        run("delete_record", l_record("list_item_num"))
        Assert.Equal(l_count - 1, CType(prop("list_records"), col_listview_data).Count)
    End Sub

    <Fact>
    Public Sub free_source_lists_the_box_playlist()
        select_source("FreeTv")
        Assert.Equal("TV Un,TV Deux,TV Trois", names)
        Assert.StartsWith("rtsp://mafreebox.freebox.fr/", channels(0)("list_item_code").ToString)
    End Sub

    <Fact>
    Public Sub guide_is_loaded_and_lists_each_channel_from_its_current_programme_then_a_later_one_is_recorded()
        run("update_guide", Nothing)
        Assert.Equal("", prop("generation_progress"))
        select_source("NeufTV")
        run("fill_guide", Nothing)
        Dim l_programs As List(Of Hashtable) = CType(prop("list_programs"), col_listview_data).Cast(Of cls_listview_data).Select(Function(l) l.t_info).ToList
        Assert.Equal("TV Un,TV Deux,TV Trois", String.Join(",", l_programs.Select(Function(p) p("list_item_channel")).Distinct))
        Dim l_two As List(Of Hashtable) = l_programs.Where(Function(p) p("list_item_channel").ToString = "TV Deux").ToList
        Assert.InRange(Now, CDate(l_two(0)("list_item_start")), CDate(l_two(0)("list_item_stop")))

        ' The programme on air has begun: the next one is recorded.
        run("record_program", l_two(1)("list_item_num"))
        Dim l_record As Hashtable = CType(prop("list_records"), col_listview_data).Cast(Of cls_listview_data).Last.t_info
        Assert.Equal("scheduled", l_record("list_item_record_type").ToString)
        Assert.Equal("TV Deux", l_record("list_item_channel_name").ToString)
        Assert.Contains(l_two(1)("list_item_title").ToString, File.ReadAllText(Path.Combine(Application.StartupPath, "pref/tv/records.xml")))

        ' OK on it again: it overlaps the record, and only the refusal is shown.
        dialog.calls.Clear()
        run("record_program", l_two(1)("list_item_num"))
        Assert.Equal({"info:Impossible de programmer l'enregistrement : il en chevauche un autre."}, dialog.calls)

        ' The record made six hours longer holds the programme after it, which it refuses too.
        Dim l_file As String = Path.Combine(Application.StartupPath, "pref/tv/records.xml")
        Dim l_stop As String = "<rec_time_stop>" & CDate(l_two(1)("list_item_stop")).ToString("s")
        test_env.restart("tv")
        File.WriteAllText(l_file, File.ReadAllText(l_file).Replace(l_stop, "<rec_time_stop>" & CDate(l_two(1)("list_item_stop")).AddHours(6).ToString("s")))
        AlriLor.cls_navigator.main_form.Invoke(Sub() cls_binder.h_modules.get_item_by_name("tv").objet.ToString())
        dialog.calls.Clear()
        run("record_program", l_two(2)("list_item_num"))
        Assert.Equal({"info:Impossible de programmer l'enregistrement : il en chevauche un autre."}, dialog.calls)
    End Sub

    <Fact>
    Public Sub guide_grid_draws_a_programme_on_air_from_before_its_first_hour_until_exactly_its_last()
        run("update_guide", Nothing)
        select_source("NeufTV")
        cls_binder.execute("navigator.show_screen", "tv_guide", Nothing)
        run("fill_guide", Nothing)
        Dim l_grid As AlriLor.cls_control = AlriLor.cls_navigator.get_screen_by_name("tv_guide").controls.get_control_by_name("grid")
        Assert.True(test_env.wait_for(Function() CInt(test_env.field(l_grid, "channel_count")) = 3))
        Dim l_hours As Integer = CInt(test_env.field(l_grid, "hour_count"))
        Dim l_night As Hashtable = CType(prop("list_programs"), col_listview_data).Cast(Of cls_listview_data).Select(Function(l) l.t_info).First(Function(p) CDate(p("list_item_stop")) >= CDate(p("list_item_start")).AddHours(l_hours))

        ' The grid's hours end exactly when the programme does.
        AlriLor.cls_navigator.main_form.Invoke(Sub() l_grid.GetType.GetProperty("hour_start", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(l_grid, CDate(l_night("list_item_stop")).AddHours(-l_hours)))
        Assert.Contains(l_night, CType(test_env.field(l_grid, "displayed_programs_list"), col_listview_data).Cast(Of cls_listview_data).Select(Function(l) l.t_info))
        ' From an hour after it starts, a longer one runs past the grid's last hour: its block fills the grid's width.
        Dim l_long As Hashtable = CType(prop("list_programs"), col_listview_data).Cast(Of cls_listview_data).Select(Function(l) l.t_info).First(Function(p) CDate(p("list_item_stop")) > CDate(p("list_item_start")).AddHours(l_hours + 1))
        Dim l_width As Integer = CInt(AlriLor.cls_navigator.main_form.Invoke(Function()
                                                                                l_grid.GetType.GetProperty("hour_start", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(l_grid, CDate(l_long("list_item_start")).AddHours(1))
                                                                                Using l_bitmap As New Drawing.Bitmap(l_grid.size.Width, l_grid.size.Height), l_g As Drawing.Graphics = Drawing.Graphics.FromImage(l_bitmap)
                                                                                    l_grid.draw(l_g, New Drawing.Rectangle(Drawing.Point.Empty, l_grid.size))
                                                                                End Using
                                                                                Return CType(test_env.field(l_grid, "t_areas"), Hashtable).Cast(Of DictionaryEntry).Single(Function(a) CType(a.Key, cls_listview_data).t_info Is l_long).Value.Width
                                                                            End Function))
        Assert.Equal(l_grid.size.Width - CInt(test_env.field(l_grid, "channel_width")) - 10, l_width)
        ' A programme of the last row whose channel is named without its spaces keeps its block on that row, and the pointer on it makes that row current.
        Dim l_blocks As Object() = CType(AlriLor.cls_navigator.main_form.Invoke(Function()
                                                                                  Dim l_draw As Func(Of Hashtable) = Function()
                                                                                                                         Using l_bitmap As New Drawing.Bitmap(l_grid.size.Width, l_grid.size.Height), l_g As Drawing.Graphics = Drawing.Graphics.FromImage(l_bitmap)
                                                                                                                             l_grid.draw(l_g, New Drawing.Rectangle(Drawing.Point.Empty, l_grid.size))
                                                                                                                         End Using
                                                                                                                         Return CType(test_env.field(l_grid, "t_areas"), Hashtable)
                                                                                                                     End Function
                                                                                  Dim l_three As DictionaryEntry = l_draw().Cast(Of DictionaryEntry).First(Function(a) "TV Trois".Equals(CType(a.Key, cls_listview_data).t_info("list_item_channel")))
                                                                                  CType(l_three.Key, cls_listview_data).t_info("list_item_channel") = "TVTrois"
                                                                                  Dim l_block As Drawing.Rectangle = CType(l_draw()(l_three.Key), Drawing.Rectangle)
                                                                                  l_grid.mouse_move(l_block.Location + New Drawing.Size(1, 1))
                                                                                  Return New Object() {l_three.Value, l_block}
                                                                              End Function), Object())
        Assert.Equal(l_blocks(0), l_blocks(1))
        Assert.Equal(2, CInt(test_env.field(l_grid, "_current_channel")))
        ' Scrolled down to the last of 20 channels, the grid draws taller; scrolled down again, it
        ' takes a guide of one channel and the down key before it draws again.
        Dim l_guide As Func(Of Integer, col_listview_data) = Function(e_count)
                                                                 Dim l_list As New col_listview_data
                                                                 For l_i As Integer = 1 To e_count
                                                                     l_list.add(New cls_listview_data With {.t_info = New Hashtable From {{"list_item_channel_index", l_i}, {"list_item_channel", "c" & l_i}, {"list_item_start", Now}, {"list_item_stop", Now.AddHours(1)}, {"list_item_num", l_i}}})
                                                                 Next
                                                                 Return l_list
                                                             End Function
        AlriLor.cls_navigator.main_form.Invoke(Sub()
                                                   Dim l_draw As Action(Of Integer) = Sub(e_height)
                                                                                          Using l_bitmap As New Drawing.Bitmap(l_grid.size.Width, e_height), l_g As Drawing.Graphics = Drawing.Graphics.FromImage(l_bitmap)
                                                                                              l_grid.draw(l_g, New Drawing.Rectangle(0, 0, l_grid.size.Width, e_height))
                                                                                          End Using
                                                                                      End Sub
                                                   Dim l_last As Action = Sub() l_grid.GetType.GetProperty("current_channel", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(l_grid, 19)
                                                   l_grid.update_my_information("", l_guide(20))
                                                   l_draw(l_grid.size.Height)
                                                   l_last()
                                                   l_draw(l_grid.size.Height * 2)
                                                   l_draw(l_grid.size.Height)
                                                   l_last()
                                                   l_grid.update_my_information("", l_guide(1))
                                                   CType(l_grid, AlriLor.cls_control_program_grid).down(Nothing, Nothing)
                                                   l_draw(l_grid.size.Height)
                                               End Sub)
        Assert.Equal(1, CType(test_env.field(l_grid, "displayed_programs_list"), col_listview_data).Count)
        cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
    End Sub

    <Fact>
    Public Sub a_kept_notification_asks_when_its_programme_starts_then_switches_to_its_channel()
        select_source("NeufTV")
        Dim l_code As String = channels(1)("list_item_code").ToString
        test_env.restart("tv")
        File.WriteAllText(Path.Combine(Application.StartupPath, "pref/tv/notifications.xml"), "<ds_notifications><tbl_notifications><not_num>1</not_num><not_channel>" & l_code & "</not_channel><not_title>Journal</not_title><not_time_start>" & Now.AddMinutes(-1).ToString("s") & "</not_time_start><not_time_stop>" & Now.AddHours(1).ToString("s") & "</not_time_stop></tbl_notifications></ds_notifications>")
        dialog.yes_no.Enqueue(True)
        AlriLor.cls_navigator.main_form.Invoke(Sub() cls_binder.h_modules.get_item_by_name("tv").objet.ToString())
        Assert.True(test_env.wait_for(Function() "TV Deux".Equals(prop("current_author"))))
        Assert.True(dialog.has_call("yes_no:Journal commence à"))
        Assert.Equal("tv", AlriLor.cls_navigator.current_screen.name)
        run("stop", Nothing)
    End Sub

    <Theory>
    <InlineData("K!TV", "TV Un,TV Deux,TV Trois", "1,2,4")>
    <InlineData("ProgDVB", "TV Un,TV Deux,Radio Une,TV Trois", "1,2,3,4")>
    <InlineData("PouchinTV", "TV Un,TV Deux,TV Trois", "1,2,3")>
    Public Sub program_driven_source_configured_lists_the_channels_of_its_files(ByVal e_source As String, ByVal e_names As String, ByVal e_codes As String)
        select_source(e_source)
        If e_source <> "PouchinTV" Then
            run("configure_current_source", Nothing, 0, True, programs_dir & e_source & "/")
        End If
        Assert.Equal(e_names, names)
        Assert.Equal(e_codes, String.Join(",", channels.Select(Function(c) c("list_item_code"))))
    End Sub

    ''' <summary>
    ''' Each viewer, started from the folder its Configurer dialog chose, shows its window (found by
    ''' its title) inside the TV screen until stopped; ProgDVB, asked by /CH:, shows the channel's
    ''' name there. K!TV and PouchinTV are asked by SendKeys, which reaches no other program here.
    ''' </summary>
    <Theory>
    <InlineData("K!TV", "K!TV", False)>
    <InlineData("ProgDVB", "ProgDVB", True)>
    <InlineData("PouchinTV", "Pouchin TV Mod", False)>
    Public Sub program_driven_source_shows_its_viewer_inside_the_tv_screen_until_stopped(ByVal e_source As String, ByVal e_title As String, ByVal e_shows_channel As Boolean)
        select_source(e_source)
        run("configure_current_source", Nothing, 0, True, programs_dir & If(e_source = "PouchinTV", e_title, e_source) & "/")
        AlriLor.cls_navigator.main_form.Invoke(Sub() cls_binder.execute("navigator.show_screen", "tv", Nothing))
        run("show_channel", channels(1)("list_item_code"))
        Assert.True(test_env.wait_for(Function() DomotixTools.cls_api.FindWindow(Nothing, e_title) <> IntPtr.Zero))
        If e_shows_channel Then Assert.True(test_env.wait_for(Function() screen_has_text(CType(prop("tv_ctrl"), Control))))
        ' The guide has no programme for ProgDVB's radio channel: the programme shown says so.
        If e_source = "ProgDVB" Then
            run("show_channel", channels(2)("list_item_code"))
            Assert.Equal("Pas d'information", CType(prop("current_program"), Hashtable)("title"))
        End If
        run("stop", Nothing)
        Assert.True(test_env.wait_for(Function() DomotixTools.cls_api.FindWindow(Nothing, e_title) = IntPtr.Zero))
        cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
    End Sub

    ''' <summary>
    ''' Whether white text is drawn on the screen inside e_ctrl (the part on the screen).
    ''' </summary>
    Private Shared Function screen_has_text(ByVal e_ctrl As Control) As Boolean
        Dim l_rect As Drawing.Rectangle = Drawing.Rectangle.Intersect(Screen.PrimaryScreen.Bounds, CType(e_ctrl.Invoke(Function() e_ctrl.RectangleToScreen(e_ctrl.ClientRectangle)), Drawing.Rectangle))
        Using l_shot As New Drawing.Bitmap(l_rect.Width, l_rect.Height)
            Drawing.Graphics.FromImage(l_shot).CopyFromScreen(l_rect.Location, Drawing.Point.Empty, l_rect.Size)
            For l_x As Integer = 0 To l_rect.Width - 1 Step 2
                For l_y As Integer = l_rect.Height \ 4 To l_rect.Height * 3 \ 4 Step 2
                    If l_shot.GetPixel(l_x, l_y).GetBrightness > 0.9 Then Return True
                Next
            Next
        End Using
        Return False
    End Function

End Class
