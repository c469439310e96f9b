Imports ZalviVo
Imports AlriLor

''' <summary>
''' The main program's jobs (AlriLor), with the program started as AlriLor.exe starts it and driven
''' through its modules as the skin and the remote drive them.
''' </summary>
Public Class main_program_tests

    Public Sub New()
        test_env.start_program()
        If Not IsNothing(cls_navigator.current_dialog) Then cls_navigator.close_dialog(Nothing, Nothing)
        cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
    End Sub

    ''' <summary>
    ''' Runs a dialog call on the program's thread as the skin's functions do, answers it there with
    ''' e_answer once the dialog screen is open, and returns what the call returned.
    ''' </summary>
    Private Function answer(Of T)(ByVal e_show As Func(Of T), ByVal e_dialog As String, ByVal e_answer As Action) As T
        Dim l_call As IAsyncResult = cls_navigator.main_form.BeginInvoke(e_show)
        Assert.True(test_env.wait_for(Function() Not IsNothing(cls_navigator.current_dialog) AndAlso cls_navigator.current_dialog.name = e_dialog), e_dialog & " not opened")
        Threading.Thread.Sleep(300)
        cls_navigator.main_form.Invoke(e_answer)
        Assert.True(l_call.AsyncWaitHandle.WaitOne(60000), e_dialog & " not answered")
        Assert.True(test_env.wait_for(Function() IsNothing(cls_navigator.current_dialog)))
        Return CType(cls_navigator.main_form.EndInvoke(l_call), T)
    End Function

    ''' <summary>
    ''' The user's answer to a dialog: module methods run in order, each "module.method|param".
    ''' </summary>
    Private Shared Function calls(ByVal ParamArray e_calls As String()) As Action
        Return Sub()
                   For Each l_call As String In e_calls
                       cls_binder.execute(l_call.Substring(0, l_call.IndexOf("|"c)), l_call.Substring(l_call.IndexOf("|"c) + 1), Nothing)
                   Next
               End Sub
    End Function

    <Fact>
    Public Sub start_shows_home_menu_with_the_modules_loaded()
        Assert.Equal("home_menu", cls_navigator.current_screen.name)
        For Each l_module As String In New String() {"navigator", "window", "parameter", "skins", "binder_module", "current_playing", "shortcut", "communication_module", "dialog_yes_no"}
            Assert.True(cls_binder.h_modules.does_module_exist(l_module), l_module)
        Next
        Assert.IsType(Of cls_dialog)(cls_binder.dialog_manager)
    End Sub

    <Fact>
    Public Sub navigation_between_screens_controls_and_remote_commands()
        cls_binder.execute("navigator.show_screen", "parameters", Nothing)
        Assert.Equal("parameters", cls_navigator.current_screen.name)
        Dim l_first As AlriLor.cls_control = cls_navigator.current_screen.controls.active_control
        MimeTec.cls_remote_base.launch_evt_action_received(MimeTec.enum_action_commands.remote_btn_bottom)
        Assert.NotSame(l_first, cls_navigator.current_screen.controls.active_control)
        cls_binder.execute("navigator.show_previous_screen", "", Nothing)
        Assert.Equal("home_menu", cls_navigator.current_screen.name)
        ' Left and Right move by place, between home_menu's columns.
        cls_binder.execute("navigator.select_control_by_name", "parameters", Nothing)
        MimeTec.cls_remote_base.launch_evt_action_received(MimeTec.enum_action_commands.remote_btn_right)
        Assert.Equal("autoshutdown", cls_navigator.current_screen.controls.active_control.name)
        MimeTec.cls_remote_base.launch_evt_action_received(MimeTec.enum_action_commands.remote_btn_left)
        Assert.Equal("parameters", cls_navigator.current_screen.controls.active_control.name)

        ' events.xml runs navigator.reset_idletime when binder_module raises dmtx_start.
        cls_navigator.last_function_time.value = "0"
        cls_binder.h_modules.get_item_by_name("binder_module").objet.raise_event("dmtx_start", "")
        Assert.NotEqual("0", cls_navigator.last_function_time.value)

        ' A screen's timer event (each second) whose handler outlasts the 100 ms poll runs again a
        ' second after it ends, not at once for each poll that waited for it.
        If Not cls_binder.h_modules.does_module_exist("test_module") Then cls_binder.discover_modules(Application.StartupPath & "\test_plugins")
        Dim l_doc As New Xml.XmlDocument
        l_doc.LoadXml("<function value='test_module.add' param='1'/>")
        Dim l_timer As New cls_screen_event With {.name = "timer", .param = "10"}
        l_timer.functions.add(cls_function.create_from_node(l_doc.DocumentElement, ""))
        Dim l_runs As New List(Of Integer)
        Dim l_slow As cls_binder.evt_event_raisedEventHandler = Sub(e_event, e_param)
                                                                   If e_event.[module] <> "test_module" Then Exit Sub
                                                                   l_runs.Add(Environment.TickCount)
                                                                   Threading.Thread.Sleep(500)
                                                               End Sub
        cls_navigator.get_screen_by_name("parameters").events.add(l_timer)
        AddHandler cls_binder.evt_event_raised, l_slow
        Try
            cls_binder.execute("navigator.show_screen", "parameters", Nothing)
            Assert.True(test_env.wait_for(Function() l_runs.Count >= 2))
        Finally
            cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
            RemoveHandler cls_binder.evt_event_raised, l_slow
            CType(cls_navigator.get_screen_by_name("parameters").events, IList).Remove(l_timer)
        End Try
        Assert.True(l_runs(1) - l_runs(0) >= 1000, "timer runs " & (l_runs(1) - l_runs(0)) & " ms apart")
    End Sub

    <Fact>
    Public Sub each_dialog_returns_what_the_user_chose()
        Dim l_dialog As i_dialog = cls_binder.dialog_manager
        Assert.True(answer(Function() l_dialog.show_yes_no("?"), "dialog_yes_no", calls("dialog_yes_no.do_yes|")))
        Assert.Equal(2, answer(Function() l_dialog.show_choice("?", New ArrayList({"a", "b", "c"})), "dialog_choice", calls("dialog_choice.validate|2")))
        Assert.Equal(57, answer(Function() l_dialog.show_numeric("?", 0, 100, 5, "%", 1), "dialog_numeric", calls("dialog_numeric.add_number|7", "dialog_numeric.add_number|8", "navigator.execute_param|navigator.select_control_by_name@delete|navigator.current_control_validate", "dialog_numeric.validate|")))
        ' A step past the maximum stops at the maximum.
        Assert.Equal(100, answer(Function() l_dialog.show_numeric("?", 0, 100, 95, "%", 10), "dialog_numeric", calls("dialog_numeric.increase_value|", "dialog_numeric.validate|")))
        Assert.Equal("ab", answer(Function() l_dialog.show_keyboard("?", "a"), "dialog_keyboard", calls("dialog_keyboard.add_char|b", "dialog_keyboard.validate|")))
        ' A key pressed again at once after its letter was deleted starts a new letter.
        Assert.Equal("a", answer(Function() l_dialog.show_keyboard("?", ""), "dialog_keyboard", calls("dialog_keyboard.do_number|2", "dialog_keyboard.delete|", "dialog_keyboard.do_number|2", "dialog_keyboard.validate|")))
        Assert.Equal("xd", answer(Function() l_dialog.show_keyboard("?", "x"), "dialog_keyboard", calls("dialog_keyboard.do_number|3", "dialog_keyboard.delete|", "dialog_keyboard.do_number|3", "dialog_keyboard.validate|")))
        Assert.Equal(Now.Date.AddDays(1), answer(Function() l_dialog.show_date("?", Now), "dialog_date", calls("dialog_date.validate|101")))
        ' A default date three days ahead, at midnight, is the list's entry 103, as validate reads it.
        Dim l_date As cls_dialog_date = CType(cls_binder.h_modules.get_item_by_name("dialog_date").objet, cls_dialog_date)
        l_date.value.value = Now.Date.AddDays(3)
        l_date.update_selected_index_from_value()
        Assert.Equal(103, l_date.list_date.value.selected_index)
        Assert.Equal(Now.Date.AddHours(7).AddMinutes(5), answer(Function() l_dialog.show_hour("?", Now), "dialog_hour", calls("navigator.execute_param|screen.dialog_hour.hour.select_index@7|screen.dialog_hour.minute.select_index@5|dialog_hour.validate")))
        ' 00:00 chosen is told apart from a cancel, which gives Date.MinValue.
        Assert.Equal(Now.Date, answer(Function() l_dialog.show_hour("?", Now), "dialog_hour", calls("navigator.execute_param|screen.dialog_hour.hour.select_index@0|screen.dialog_hour.minute.select_index@0|dialog_hour.validate")))
        Assert.Equal(Date.MinValue, answer(Function() l_dialog.show_hour("?", Now), "dialog_hour", calls("dialog_hour.cancel|")))
        Assert.Equal(New Object() {"a"}, answer(Function() l_dialog.show_selector("?", New ArrayList({"a", "b"})), "dialog_selector", calls("dialog_selector.toggle_selected_item|", "dialog_selector.validate|")).ToArray)
        Assert.Equal(New Object() {"x", "y"}, answer(Function() l_dialog.show_sorter("?", New ArrayList({"x", "y"})), "dialog_sorter", calls("dialog_sorter.validate|")).ToArray)
        ' x activated, the list shown again from a copy of its items, then the selection moved down:
        ' x and y change places in the list shown.
        Dim l_sorted As String = Nothing
        answer(Function() l_dialog.show_sorter("?", New ArrayList({"x", "y", "z"})), "dialog_sorter",
               Sub()
                   calls("dialog_sorter.activate|0", "navigator.execute_param|screen.dialog_sorter.list.clear_filter|screen.dialog_sorter.list.select_next").Invoke()
                   l_sorted = String.Join(",", CType(test_env.field(cls_navigator.current_dialog.controls.get_control_by_name("list"), "displayed_data"), ZalviVo.DomotixProperties.col_listview_data).Cast(Of ZalviVo.DomotixProperties.cls_listview_data).Select(Function(d) d.t_info("list_item_text")))
                   calls("dialog_sorter.validate|").Invoke()
               End Sub)
        Assert.Equal("y,x,z", l_sorted)
        Assert.Equal("/tmp", answer(Function() l_dialog.show_directory_selector("?"), "dialog_directory_selector", calls("dialog_directory_selector.validate|/tmp")))
        Assert.Equal("", answer(Function() l_dialog.show_file_selector("?"), "dialog_file_selector", calls("dialog_file_selector.cancel|")))
        Assert.Equal("/tmp/a.png", answer(Function() l_dialog.show_image_selector("?"), "dialog_image_selector", calls("dialog_image_selector.validate|/tmp/a.png")))
        ' The shortcut dialog opens on its default, and with none on Aucun and A, not on the last choice.
        Assert.Equal("^C", answer(Function() l_dialog.show_shortcut("?", "^C"), "dialog_shortcut", calls("dialog_shortcut.validate|")))
        Assert.Equal("A", answer(Function() l_dialog.show_shortcut("?", ""), "dialog_shortcut", calls("dialog_shortcut.validate|")))
        answer(Function() As Boolean
                   l_dialog.show_info("!")
                   Return True
               End Function, "dialog_info", calls("dialog_info.validate|"))

        cls_navigator.main_form.Invoke(Sub() l_dialog.show_wait("..."))
        Assert.Equal("dialog_wait", cls_navigator.current_dialog.name)
        cls_navigator.main_form.Invoke(Sub() l_dialog.close_wait())
        Assert.Null(cls_navigator.current_dialog)

        cls_navigator.main_form.Invoke(Sub() l_dialog.show_alert(Nothing, "alerte", 1))
        Assert.True(test_env.wait_for(Function() cls_navigator.main_form.Controls("Uc_alert").Visible))
        Assert.True(test_env.wait_for(Function() Not cls_navigator.main_form.Controls("Uc_alert").Visible))
    End Sub

    <Fact>
    Public Sub folder_dialog_stays_open_with_the_listing_of_a_long_folder()
        Dim l_folder As String = test_env.new_temp_dir()
        For l_index As Integer = 1 To 150
            Directory.CreateDirectory(Path.Combine(l_folder, "d" & l_index))
        Next
        Dim l_shown As String = Nothing
        Dim l_listed As Integer
        Assert.Equal(l_folder, answer(Function() cls_binder.dialog_manager.show_directory_selector("?"), "dialog_directory_selector",
                                      Sub()
                                          Dim l_list As Object = cls_navigator.current_dialog.controls.get_control_by_name("list")
                                          cls_binder.execute("navigator.execute_param", "screen.dialog_directory_selector.list.goto@" & l_folder, Nothing)
                                          If cls_navigator.dialog_form.Visible AndAlso Not IsNothing(cls_navigator.current_dialog) Then l_shown = cls_navigator.current_dialog.name
                                          l_listed = CType(test_env.field(l_list, "displayed_data"), ZalviVo.DomotixProperties.col_listview_data).Count
                                          cls_binder.execute("dialog_directory_selector.validate", l_folder, Nothing)
                                      End Sub))
        Assert.Equal("dialog_directory_selector", l_shown)
        Assert.Equal(151, l_listed)
    End Sub

    <Fact>
    Public Sub main_window_full_screen_reload_and_osd()
        ' On the program's thread, as the skin's button runs it: resized and painted from the test's
        ' thread, the window sometimes stopped painting for the rest of the run.
        cls_navigator.main_form.Invoke(Sub() cls_binder.execute("window.toggle_fullscreen", "", Nothing))
        Assert.True(cls_navigator.main_form.is_fullscreen)
        cls_navigator.main_form.Invoke(Sub() cls_binder.execute("window.toggle_fullscreen", "", Nothing))
        Assert.False(cls_navigator.main_form.is_fullscreen)

        Dim l_control As AlriLor.cls_control = cls_navigator.current_screen.controls.active_control
        cls_navigator.main_form.Invoke(Sub() cls_navigator.main_form.Form1_KeyDown(Nothing, New KeyEventArgs(Keys.F5)))
        Assert.NotSame(l_control, cls_navigator.current_screen.controls.get_control_by_name(l_control.name))

        cls_binder.execute("navigator.show_osd", "osd;1", Nothing)
        Assert.True(test_env.wait_for(Function() cls_navigator.main_form.Uc_osd.Visible))
        Assert.True(test_env.wait_for(Function() Not cls_navigator.main_form.Uc_osd.Visible))
    End Sub

    <Fact>
    Public Sub parameters_and_window_place_are_kept_in_pref()
        Dim l_param As cls_parameter = CType(cls_binder.h_modules.get_item_by_name("parameter").objet, cls_parameter)
        Dim l_priority As Boolean = l_param.is_launch_high_priority.value
        cls_binder.execute("parameter.toggle_high_priority", "", Nothing)
        cls_binder.execute("parameter.select_remote", "keyboard", Nothing)
        Dim l_bounds As Drawing.Rectangle = CType(cls_navigator.main_form.Invoke(Function() cls_navigator.main_form.Bounds), Drawing.Rectangle)
        cls_navigator.main_form.Invoke(Sub()
                                           cls_navigator.main_form.Bounds = New Drawing.Rectangle(10, 20, 800, 600)
                                           l_param.store_form_position(cls_navigator.main_form)
                                       End Sub)

        Dim l_pref As New DomotixTools.cls_pref(Path.Combine(Application.StartupPath, "pref/parameter/pref_parameter.xml"))
        Assert.Equal((Not l_priority).ToString, l_pref.get_param("is_launch_high_priority"))
        Assert.Equal("keyboard", l_pref.get_param("current_remote"))
        Assert.Equal("10;20;800;600", l_pref.get_param("window_bounds"))
        cls_binder.execute("parameter.toggle_high_priority", "", Nothing)

        ' The next start's window, placed as main does before it loads, keeps the size kept.
        Assert.Equal(New Drawing.Size(800, 600), next_start_window(l_param)(0))
        ' The window is given back its place, which the last test keeps for the next start.
        cls_navigator.main_form.Invoke(Sub() cls_navigator.main_form.Bounds = l_bounds)
    End Sub

    ''' <summary>
    ''' The next start's window, placed as main does before it loads: its size, then its client size.
    ''' </summary>
    Private Shared Function next_start_window(ByVal e_param As cls_parameter) As Drawing.Size()
        Return CType(cls_navigator.main_form.Invoke(Function()
                                                        Dim l_form As New frm_main
                                                        RemoveHandler cls_navigator.evt_current_screen_has_changed, AddressOf l_form.handler_current_screen_has_changed
                                                        e_param.set_main_form_position(l_form)
                                                        l_form.Show()
                                                        l_form.stop_draw()
                                                        Dim l_sizes As Drawing.Size() = {l_form.Size, l_form.ClientSize}
                                                        l_form.Dispose()
                                                        Return l_sizes
                                                    End Function), Drawing.Size())
    End Function

    <Fact>
    Public Sub first_start_window_opens_at_its_designed_size()
        Dim l_param As cls_parameter = CType(cls_binder.h_modules.get_item_by_name("parameter").objet, cls_parameter)
        Dim l_pref As DomotixTools.cls_pref = CType(test_env.field(l_param, "pref"), DomotixTools.cls_pref)
        Dim l_bounds As String = l_pref.get_param("window_bounds")
        ' No bounds kept yet, as on the first start; main places the window before it loads.
        l_pref.set_param("window_bounds", "")
        Try
            Assert.Equal(New Drawing.Size(1092, 786), next_start_window(l_param)(1))
        Finally
            l_pref.set_param("window_bounds", l_bounds)
        End Try
    End Sub

    <Fact>
    Public Sub mce_remote_is_chosen_hooked_and_started_again_as_the_next_start_does()
        Try
            cls_binder.execute("parameter.select_remote", "mce", Nothing)
            Assert.NotEqual(0, MimeTec.cls_mce_remote.hHook)
            ' main's apply_parameters at the next start, with the remote kept in pref.
            ZalviVo.cls_control.select_remote(New DomotixTools.cls_pref(Path.Combine(Application.StartupPath, "pref/parameter/pref_parameter.xml")).get_param("current_remote"))
            Assert.NotEqual(0, MimeTec.cls_mce_remote.hHook)
        Finally
            cls_binder.execute("parameter.select_remote", "keyboard", Nothing)
        End Try
        Assert.Equal(0, MimeTec.cls_mce_remote.hHook)
    End Sub

    <Fact>
    Public Sub restarter_starts_domotix_once_the_old_one_has_ended()
        Dim l_dir As String = test_env.new_temp_dir()
        File.Copy(Path.Combine(Application.StartupPath, "DomotixRestarter.exe"), Path.Combine(l_dir, "DomotixRestarter.exe"))
        Dim l_started As String = Path.Combine(l_dir, "started")
        Using l_old As Process = Process.Start("sleep", "2")
            ' The Domotix it starts tells whether the old one still runs.
            File.WriteAllText(Path.Combine(l_dir, "AlriLor.exe"), "#!/bin/sh" & vbLf & "if kill -0 " & l_old.Id & "; then echo running; else echo ended; fi > " & l_started & vbLf)
            Process.Start("chmod", "+x " & Path.Combine(l_dir, "AlriLor.exe")).WaitForExit()
            Process.Start("mono", """" & Path.Combine(l_dir, "DomotixRestarter.exe") & """ " & l_old.Id)
            Assert.True(test_env.wait_for(Function() File.Exists(l_started) AndAlso File.ReadAllText(l_started) <> ""))
        End Using
        Assert.Equal("ended", File.ReadAllText(l_started).Trim)
    End Sub

    <Fact>
    Public Sub system_log_shows_its_last_lines_and_scrolls()
        cls_binder.execute("navigator.show_screen", "system", Nothing)
        Dim l_log As cls_control_textarea = CType(cls_navigator.current_screen.controls.get_control_by_name("log"), cls_control_textarea)
        cls_navigator.main_form.Invoke(Sub() cls_log.log(cls_log.enum_log_criticity.info, "system log end"))
        ' The lines the area shows: as many as fit, from the first one displayed.
        Dim l_shown As Func(Of String()) = Function() CStr(test_env.field(l_log, "displayed_text")).Split(New String() {vbCrLf}, StringSplitOptions.None).Take(l_log.displayed_item_count.value).Select(Function(e_line) e_line.Trim).ToArray
        ' The log's newest line is shown.
        Assert.True(test_env.wait_for(Function() l_shown().Contains(l_log.text.TrimEnd.Split(vbLf(0)).Last.Trim)))

        ' Haut brings the line above the top one into view, Bas takes it out again (tried again when a
        ' new log line has taken the view back to the end meanwhile).
        Dim l_scrolls As Func(Of String, Integer, Integer, Boolean) = Function(e_function, e_from, e_to)
                                                                           Dim l_line As String = l_shown().ElementAtOrDefault(e_from)
                                                                           cls_navigator.main_form.Invoke(Sub() cls_navigator.execute_screen_function("screen.system.log." & e_function, "", ""))
                                                                           Return test_env.wait_for(Function() l_line <> "" AndAlso l_shown().ElementAtOrDefault(e_to) = l_line, 5)
                                                                       End Function
        Assert.True(Enumerable.Range(0, 5).Any(Function(e_try) l_scrolls("scroll_up", 0, 1)))
        Assert.True(Enumerable.Range(0, 5).Any(Function(e_try) l_scrolls("scroll_down", 1, 0)))
        cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
    End Sub

    <Fact>
    Public Sub function_parameters_conditions_and_list_filters()
        Dim l_doc As New Xml.XmlDocument
        l_doc.LoadXml("<function value='m.f' param='$mypath\x {parameter.current_remote} {list_item_text}'><conditions><condition expression='{parameter.current_remote}' equal='mce'/></conditions></function>")
        Dim l_function As cls_function = cls_function.create_from_node(l_doc.DocumentElement, "/skin")
        Assert.Equal("/skin\x keyboard {list_item_text}", l_function.get_param_value())
        Assert.False(l_function.conditions.condition_is_satisfied)

        Dim l_filter As New col_filter("type = file; genre=rock")
        Assert.Equal(2, l_filter.Count)
        Assert.True(l_filter.test_item(New Hashtable From {{"type", "file"}, {"genre", "rock"}}))
        Assert.False(l_filter.test_item(New Hashtable From {{"type", "file"}}))

        Assert.Equal(0, DomotixTools.cls_calc.compute(Nothing, 600, 800))
        Assert.Equal(350, DomotixTools.cls_calc.compute("(mywidth - 100) / 2", 600, 800))
        Assert.Equal(585, DomotixTools.cls_calc.compute("myheight-(10+5)", 600, 800))
        Assert.Throws(Of FormatException)(Function() DomotixTools.cls_calc.compute("mywidth+", 600, 800))

        ' A transition of no duration, stepped in the tick it starts in, lands on its end at once.
        Dim l_transition As New cls_transition(cls_navigator.get_screen_by_name("home_menu")) With {.control_name = "parameters", .duration = 0}
        cls_navigator.main_form.Invoke(Sub()
                                           For l_try As Integer = 1 To 5
                                               l_transition.start()
                                               l_transition.next_step()
                                           Next
                                       End Sub)
        Assert.False(l_transition.enabled)
        ' Skin controls read from their nodes and drawn.
        Dim l_red As New Drawing.Bitmap(20, 10)
        Drawing.Graphics.FromImage(l_red).Clear(Drawing.Color.Red)
        Dim l_bitmap As New Drawing.Bitmap(200, 100)
        Dim l_g As Drawing.Graphics = Drawing.Graphics.FromImage(l_bitmap)
        ' With neither img_hover nor stretching, the image is drawn at its own size.
        l_doc.LoadXml("<c text='x' stretch_image='0' ch_top='0' ch_left='0' ch_width='5' ch_height='5'/>")
        For Each l_button As cls_control_button In New cls_control_button() {New cls_control_button("s", "b", Nothing), New cls_control_checkbox("s", "c", Nothing)}
            l_button.init_from_node(l_doc.DocumentElement, "/skin")
            l_button.font = New Drawing.Font("arial", 10)
            l_button.img = l_red
            If TypeOf l_button Is cls_control_checkbox Then CType(l_button, cls_control_checkbox).img_unchecked = l_red
            l_button.on_resize()
            l_g.Clear(Drawing.Color.White)
            l_button.draw(l_g, New Drawing.Rectangle(0, 0, 100, 40))
            Assert.Equal(Drawing.Color.Red.ToArgb, l_bitmap.GetPixel(19, 9).ToArgb)
            Assert.Equal(Drawing.Color.White.ToArgb, l_bitmap.GetPixel(25, 15).ToArgb)
        Next

        ' A left-aligned text that fits beside the logo is drawn whole after it.
        Dim l_logo_button As New cls_control_button("s", "l", Nothing)
        l_doc.LoadXml("<c text='Domotix' text_align='left'/>")
        l_logo_button.init_from_node(l_doc.DocumentElement, "/skin")
        l_logo_button.font = New Drawing.Font("arial", 10)
        l_logo_button.img_logo = l_red
        Dim l_size As Drawing.SizeF = l_g.MeasureString("Domotix", l_logo_button.font)
        l_g.Clear(Drawing.Color.White)
        l_logo_button.draw(l_g, New Drawing.Rectangle(0, 0, CInt(l_size.Width) + 45, 40))
        Dim l_expected As New Drawing.Bitmap(200, 100)
        Dim l_expected_g As Drawing.Graphics = Drawing.Graphics.FromImage(l_expected)
        l_expected_g.Clear(Drawing.Color.White)
        l_expected_g.DrawImage(l_red, New Drawing.Rectangle(5, 5, 30, 30))
        l_expected_g.DrawString("Domotix", l_logo_button.font, New Drawing.SolidBrush(Drawing.Color.Black), 35, CInt((40 - l_size.Height) / 2))
        Assert.True(Enumerable.Range(0, 200 * 100).All(Function(e_i) l_bitmap.GetPixel(e_i Mod 200, e_i \ 200) = l_expected.GetPixel(e_i Mod 200, e_i \ 200)))
        ' A right-aligned checkbox text that fits is drawn whole, ending at the right edge.
        Dim l_checkbox As New cls_control_checkbox("s", "r", Nothing)
        l_doc.LoadXml("<c text='Domotix' text_align='right'/>")
        l_checkbox.init_from_node(l_doc.DocumentElement, "/skin")
        l_checkbox.font = l_logo_button.font
        l_checkbox.img_unchecked = l_red
        l_g.Clear(Drawing.Color.White)
        l_checkbox.draw(l_g, New Drawing.Rectangle(0, 0, 150, 40))
        l_expected_g.Clear(Drawing.Color.White)
        l_expected_g.DrawString("Domotix", l_checkbox.font, New Drawing.SolidBrush(Drawing.Color.Black), CInt(150 - l_size.Width), CInt((40 - l_size.Height) / 2))
        Assert.True(Enumerable.Range(0, 200 * 100).All(Function(e_i) l_bitmap.GetPixel(e_i Mod 200, e_i \ 200) = l_expected.GetPixel(e_i Mod 200, e_i \ 200)))

        ' A scrollbar without back_img still places its cursor.
        l_doc.LoadXml("<c><position_source value='{p}'/><count_source value='{c}'/><displayed_item_count_source value='{d}'/></c>")
        Dim l_scrollbar As New cls_control_scrollbar("s", "sb", Nothing)
        l_scrollbar.init_from_node(l_doc.DocumentElement, "/skin")
        l_scrollbar.h_sources.item("p").value = 0
        l_scrollbar.h_sources.item("c").value = 10
        l_scrollbar.h_sources.item("d").value = 3
        l_scrollbar.draw(l_g, New Drawing.Rectangle(0, 0, 10, 100))
        Assert.Equal(30, CInt(test_env.field(l_scrollbar, "curseur_height")))

        ' A bound text that translation changes keeps its scroll offset while its source stays the same.
        l_doc.LoadXml("<c><domotix_source value='{v}'/></c>")
        Dim l_text As New cls_control_text("s", "t", Nothing)
        l_text.init_from_node(l_doc.DocumentElement, "/skin")
        l_text.update_my_information("v", "#Domotix#")
        Dim l_offset As Reflection.FieldInfo = GetType(cls_control_text).GetField("offset", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        l_offset.SetValue(l_text, 40)
        l_text.update_my_information("v", "#Domotix#")
        Assert.Equal(40, CInt(l_offset.GetValue(l_text)))

        ' A condition read before the control's source still hides the control while it is unmet.
        l_doc.LoadXml("<c><conditions><condition expression='{parameter.current_remote}' equal='mce'/></conditions><domotix_source value='{v}'/></c>")
        Dim l_hidden As New cls_control_text("s", "h", Nothing)
        l_hidden.init_from_node(l_doc.DocumentElement, "/skin")
        cls_binder.bind_control_to_src(l_hidden)
        Assert.False(l_hidden.conditions.condition_is_satisfied)
        ' A condition on a missing value, unmet once by a text, is met when its source is null again.
        Dim l_conditions As New col_condition
        l_conditions.add(New cls_condition("{v}", "nothing"))
        Dim l_sources As New col_source
        l_sources.add("v", "x")
        Assert.False(l_conditions.evaluate_conditions(l_sources))
        l_sources.item("v").value = Nothing
        Assert.True(l_conditions.evaluate_conditions(l_sources))

        ' "back" at the initial path, before any goto, goes to the top level.
        l_doc.LoadXml("<c enable_explorer='1' initial_path='/tmp'><domotix_source value='{v}'/></c>")
        Dim l_list As New cls_control_listview("s", "l", Nothing)
        l_list.init_from_node(l_doc.DocumentElement, "/skin")
        l_list.back(Nothing, Nothing)
        Assert.Equal("", CType(test_env.field(l_list, "current_path"), ZalviVo.DomotixProperties.cls_property_string).value)
        ' Sorted, the key 2 selects the item shown first with an a, and the next page, when less than
        ' a page follows, goes to the last item.
        l_doc.LoadXml("<c enable_sort='1' sort_property='list_item_text' sort_order='ascending'><content>" & String.Concat("dbac".Select(Function(e_c) "<i><info type='text' name='text' value='" & e_c & "'/></i>")) & "</content></c>")
        l_list = New cls_control_listview("s", "m", Nothing)
        l_list.init_from_node(l_doc.DocumentElement, "/skin")
        l_list.do_number("2", Nothing)
        Assert.Equal(0, l_list.current_index)
        CType(test_env.field(l_list, "_displayed_item_count"), ZalviVo.DomotixProperties.cls_property_integer).value = 3
        l_list.current_index = 2
        l_list.select_next_page(Nothing, Nothing)
        Assert.Equal(3, l_list.current_index)
    End Sub

End Class
