Imports ZalviVo
Imports AlriLor

''' <summary>
''' The main program's network jobs and catalogues, against the web stand-in.
''' </summary>
Public Class main_web_tests

    Public Sub New()
        test_env.start_program()
    End Sub

    <Fact>
    Public Sub connection_log_and_unlog_reach_the_log_service()
        Dim l_calls As String = Path.Combine(Application.StartupPath, "web_data/ws_log/calls.txt")
        If File.Exists(l_calls) Then File.Delete(l_calls)

        cls_binder.log_connexion()
        cls_binder.unlog_connexion()

        Assert.True(test_env.wait_for(Function() File.Exists(l_calls) AndAlso File.ReadAllText(l_calls).Contains(" log") AndAlso File.ReadAllText(l_calls).Contains(" unlog")))
    End Sub

    <Fact>
    Public Sub catalogue_skin_is_listed_then_downloaded_and_unzipped_into_skin()
        Dim l_skins As cls_skin_manager = CType(cls_binder.h_modules.get_item_by_name("skins").objet, cls_skin_manager)
        Assert.True(test_env.wait_for(Function() Not IsNothing(l_skins.skins.get_item_by_name("dark"))))
        Dim l_dark As cls_skin = l_skins.skins.get_item_by_name("dark")
        ' A local skin older than the catalogue's, met before the start has chosen the skin, is
        ' marked for update.
        Dim l_current As cls_skin = cls_skin_manager.current_skin
        Dim l_version As String = l_dark.version
        l_dark.version = "0.9"
        l_dark.newer_version_available = False
        cls_skin_manager.current_skin = Nothing
        Try
            l_skins.load_skins_from_internet()
        Finally
            cls_skin_manager.current_skin = l_current
            l_dark.version = l_version
        End Try
        Assert.True(l_dark.newer_version_available)
        Dim l_folder As String = Path.Combine(Application.StartupPath, "skin/dark")
        If Directory.Exists(l_folder) Then Directory.Delete(l_folder, True)

        Assert.True(CBool(cls_navigator.main_form.Invoke(Function() l_dark.install(l_skins.skins_folder))))

        Assert.True(File.Exists(Path.Combine(l_folder, "skin_info.xml")))
        Assert.True(File.Exists(Path.Combine(l_folder, "home_menu.xml")))
    End Sub

    <Fact>
    Public Sub skins_service_down_or_a_zip_that_is_not_a_skin_changes_nothing()
        Dim l_skins As cls_skin_manager = CType(cls_binder.h_modules.get_item_by_name("skins").objet, cls_skin_manager)
        Dim l_count As Integer = l_skins.skins.Count
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:1")
        Try
            l_skins.load_skins_from_internet()
        Finally
            Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & test_env.web_port)
        End Try
        Assert.Equal(l_count, l_skins.skins.Count)

        Dim l_bad As New cls_skin
        l_bad.name = "bad"
        l_bad.zip_url = "http://images.google.fr/images?q=x"
        Dim l_call As IAsyncResult = cls_navigator.main_form.BeginInvoke(Function() l_bad.install(l_skins.skins_folder))
        Assert.True(test_env.wait_for(Function() Not IsNothing(cls_navigator.current_dialog) AndAlso cls_navigator.current_dialog.name = "dialog_info"))
        cls_navigator.main_form.Invoke(Sub() cls_binder.execute("dialog_info.validate", "", Nothing))
        Assert.False(CBool(cls_navigator.main_form.EndInvoke(l_call)))
        Assert.False(Directory.Exists(Path.Combine(l_skins.skins_folder, "bad")))
    End Sub

    <Fact>
    Public Sub binder_module_shows_version_and_log_and_loads_a_module_by_name()
        Assert.Equal("2.8.2.3", CType(cls_binder.get_property("binder_module", "version"), DomotixProperties.cls_property_string).value)
        cls_log.log(cls_log.enum_log_criticity.info, "binder module test line")
        Assert.Contains("binder module test line", CType(cls_binder.get_property("binder_module", "log"), DomotixProperties.cls_property_string).value)

        If Not cls_binder.h_modules.does_module_exist("test_module") Then cls_binder.discover_modules(Application.StartupPath & "\test_plugins")
        Dim l_referer As New DomotixModules.cls_module_referer
        l_referer.name = "binder_test_module"
        l_referer.module_class = cls_binder.h_modules.get_item_by_name("test_module").module_class
        l_referer.module_directory = ""
        l_referer.pref_directory = ""
        cls_binder.h_modules.add(l_referer)

        cls_binder.execute("binder_module.load_module", "binder_test_module", Nothing)

        Assert.True(l_referer.is_loaded)
    End Sub

    <Fact>
    Public Sub image_search_returns_the_chosen_picture()
        Dim l_call As IAsyncResult = cls_navigator.main_form.BeginInvoke(Function() cls_binder.dialog_manager.show_image_searcher("?", "tulipe"))
        Assert.True(test_env.wait_for(Function() Not IsNothing(cls_navigator.current_dialog) AndAlso cls_navigator.current_dialog.name = "dialog_image_searcher"))
        Threading.Thread.Sleep(300)
        cls_navigator.main_form.Invoke(Sub() cls_binder.execute("dialog_image_searcher.validate", "", Nothing))

        Assert.True(l_call.AsyncWaitHandle.WaitOne(60000))
        Assert.Equal(200, CType(cls_navigator.main_form.EndInvoke(l_call), Drawing.Image).Width)
    End Sub

End Class
