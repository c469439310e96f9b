Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports AlriLor

''' <summary>
''' Outside programs: the programs plug-in (DomotixPrograms), its waiter (DomotixProgramsWaiter) and the skin's program control
''' (AlriLor program_ctrl), with xclock as the outside program and the user32 stand-in answering from the
''' X display.
''' </summary>
Public Class apps_programs_tests
    Implements IDisposable

    Private dialog As test_dialog
    Private folder As String

    Public Sub New()
        test_env.start_program()
        dialog = apps_env.init("programs")
        folder = Path.Combine(Application.StartupPath, "apps_programs") & "/"
        Directory.CreateDirectory(folder)
        script("clock.sh", "exec xclock -title apps_clock")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

    Private Sub script(ByVal e_name As String, ByVal e_line As String)
        File.WriteAllText(folder & e_name, "#!/bin/sh" & vbLf & e_line & vbLf)
        Process.Start("chmod", "+x " & folder & e_name).WaitForExit()
    End Sub

    Private Shared Function window(ByVal e_title As String) As IntPtr
        Return DomotixTools.cls_api.FindWindow(Nothing, e_title)
    End Function

    ''' <summary>
    ''' Creates a program entry as the user does: name, category, path, typed window name, no quit,
    ''' keyboard hook, and Ctrl+P for the remote's play button.
    ''' </summary>
    Private Sub create(ByVal e_name As String)
        For Each l_answer As Object In New Object() {e_name, "Outils", folder & "clock.sh", 1, "apps_clock", False, True, "^p"}
            dialog.answers.Enqueue(l_answer)
        Next
        For Each l_method As String In New String() {"create_new_program", "set_program_category", "set_program_path", "set_program_window_name", "set_program_quit", "set_program_hook"}
            cls_binder.execute("programs." & l_method, Nothing, Nothing)
        Next
        cls_binder.execute("programs.set_program_shortcut", "remote_btn_play", Nothing)
    End Sub

    Private Function catalogue(ByVal e_path As String) As List(Of String)
        Dim l_target As New test_target
        Dim l_params As New DomotixTools.col_sh_data
        If e_path <> "" Then l_params.add("current_path", e_path)
        cls_binder.bind_property_to_src("programs.programs_explorer", l_target, l_params)
        Dim r_names As New List(Of String)
        For Each l_item As cls_listview_data In CType(l_target.values("programs.programs_explorer"), col_listview_data)
            If CStr(l_item.t_info("list_item_type")) <> "back" Then r_names.Add(CStr(l_item.t_info("list_item_text")))
        Next
        Return r_names
    End Function

    <Fact>
    Public Sub entry_is_edited_kept_listed_by_category_and_deleted()
        create("Horloge")

        test_env.restart("programs")
        Assert.Equal(New String() {"Tous les programmes", "Outils"}, catalogue("").ToArray)
        Assert.Equal(New String() {"Horloge"}, catalogue("Outils").ToArray)
        Dim l_xml As New Xml.XmlDocument
        l_xml.Load(Application.StartupPath & "/pref/programs/programs/Horloge.xml")
        Assert.Equal("apps_clock|1|0|^p", String.Join("|", New String() {l_xml.SelectSingleNode("/program/window_name").InnerText, l_xml.SelectSingleNode("/program/hook_keyboard").InnerText, l_xml.SelectSingleNode("/program/quit_domotix").InnerText, l_xml.SelectSingleNode("/program/commands/command[@value='remote_btn_play']/@shortcut").Value}))

        dialog.answers.Enqueue("Horloge")
        cls_binder.execute("programs.create_new_program", Nothing, Nothing)
        Assert.Equal(New String() {"Horloge"}, catalogue("Tous les programmes").ToArray)
        l_xml.Load(Application.StartupPath & "/pref/programs/programs/Horloge.xml")
        Assert.Equal("apps_clock", l_xml.SelectSingleNode("/program/window_name").InnerText)
        dialog.answers.Enqueue(True)
        cls_binder.execute("programs.delete_program", "Horloge", Nothing)
        Assert.Empty(catalogue("Tous les programmes"))
        Assert.False(File.Exists(Application.StartupPath & "/pref/programs/programs/Horloge.xml"))
    End Sub

    <Fact>
    Public Sub launch_waits_for_the_program_and_sends_it_the_remote()
        create("Horloge2")
        Dim l_launch As IAsyncResult = cls_navigator.main_form.BeginInvoke(New Action(Sub() cls_binder.execute("programs.launch_program", "Horloge2", Nothing)))
        Assert.True(test_env.wait_for(Function() Not window("apps_clock").Equals(IntPtr.Zero)))
        Threading.Thread.Sleep(500)
        Assert.False(l_launch.IsCompleted)

        DomotixTools.cls_api.SetForegroundWindow(cls_navigator.main_form.Handle)
        cls_navigator.main_form.Invoke(New Action(Sub() GetType(MimeTec.cls_main_remote).GetMethod("action_received", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, New Object() {"remote_btn_play"})))
        Assert.Equal(window("apps_clock"), DomotixTools.cls_api.GetForegroundWindow)

        kill_all("apps_clock")
        Assert.True(l_launch.AsyncWaitHandle.WaitOne(60000))
        Assert.False(MimeTec.cls_main_remote.action_received_handler.ContainsKey("prog"))
    End Sub

    <Fact>
    Public Sub waiter_starts_domotix_again_once_the_window_is_gone()
        Dim l_marker As String = folder & "restarted"
        If File.Exists(l_marker) Then File.Delete(l_marker)
        script("domotix.sh", "touch " & l_marker)
        Using l_clock As Process = Process.Start("xclock", "-title apps_wait")
            Assert.True(test_env.wait_for(Function() Not window("apps_wait").Equals(IntPtr.Zero)))
            Process.Start("mono", """" & Application.StartupPath & "/plugins/DomotixPrograms/DomotixProgramsWaiter.exe"" apps_wait """ & folder & "domotix.sh""")
            Threading.Thread.Sleep(2000)
            Assert.False(File.Exists(l_marker))
            l_clock.Kill()
        End Using
        Assert.True(test_env.wait_for(Function() File.Exists(l_marker)))
    End Sub

    <Fact>
    Public Sub program_control_runs_its_program_inside_the_screen()
        cls_binder.execute("navigator.show_screen", "programs_embedded", Nothing)
        cls_navigator.main_form.Invoke(New Action(Sub() cls_navigator.execute_screen_function("screen.programs_embedded.prog.start", "", "")))
        Dim l_panel As IntPtr = CType(cls_navigator.current_screen.controls.get_control_by_name("prog"), cls_control_windows).get_control.Handle
        Dim l_root, l_parent, l_children As IntPtr
        XQueryTree(XOpenDisplay(IntPtr.Zero), window("xclock"), l_root, l_parent, l_children, 0)
        Assert.Equal(l_panel, l_parent)

        cls_navigator.main_form.Invoke(New Action(Sub() cls_navigator.execute_screen_function("screen.programs_embedded.prog.stop", "", "")))
        Assert.True(test_env.wait_for(Function() window("xclock").Equals(IntPtr.Zero)))
        cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
    End Sub

    <Fact>
    Public Sub keys_come_back_after_a_shortcut_sent_to_the_program_control()
        cls_binder.execute("navigator.show_screen", "programs_embedded", Nothing)
        For Each l_function As String In New String() {"send_shortcut", "start", "send_shortcut", "stop"}
            cls_navigator.main_form.Invoke(New Action(Sub() cls_navigator.execute_screen_function("screen.programs_embedded.prog." & l_function, "^q", "")))
            Assert.True(MimeTec.cls_keyboard_remote.enable_keyboard_event, l_function)
            Assert.Equal(window(cls_navigator.main_form.Text), DomotixTools.cls_api.GetForegroundWindow)
        Next
        Assert.True(test_env.wait_for(Function() window("xclock").Equals(IntPtr.Zero)))
        cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
    End Sub

    <Theory>
    <InlineData("exec xclock -title apps_found", "Domotix a trouvé la fenêtre apps_found", "apps_found")>
    <InlineData("exec sleep 30", "Impossible de trouver le nom de la fenêtre", "apps_clock")>
    Public Sub window_name_is_found_by_starting_the_program(ByVal e_line As String, ByVal e_info As String, ByVal e_name As String)
        create("Horloge3")
        script("found.sh", e_line)
        dialog.answer_with(folder & "found.sh", 0)
        cls_binder.execute("programs.set_program_path", Nothing, Nothing)
        cls_binder.execute("programs.set_program_window_name", Nothing, Nothing)
        Assert.Equal(e_info, dialog.infos.Last)
        Dim l_xml As New Xml.XmlDocument
        l_xml.Load(Application.StartupPath & "/pref/programs/programs/Horloge3.xml")
        Assert.Equal(e_name, l_xml.SelectSingleNode("/program/window_name").InnerText)
        dialog.answer_with(True)
        cls_binder.execute("programs.delete_program", "Horloge3", Nothing)
    End Sub

    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XOpenDisplay(ByVal e_name As IntPtr) As IntPtr
    End Function
    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XQueryTree(ByVal e_display As IntPtr, ByVal e_window As IntPtr, ByRef e_root As IntPtr, ByRef e_parent As IntPtr, ByRef e_children As IntPtr, ByRef e_count As Integer) As Integer
    End Function

    ''' <summary>
    ''' Ends the outside programs this test started, found by the title on their command line.
    ''' </summary>
    Private Shared Sub kill_all(ByVal e_title As String)
        For Each l_process As String In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(l_process & "/cmdline").Contains(e_title) Then Process.GetProcessById(CInt(Path.GetFileName(l_process))).Kill()
            Catch ex As Exception
            End Try
        Next
    End Sub

End Class
