Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The update plug-in (DomotixMiscellaneous domotix_update) against the update service of the web stand-in, which
''' offers the running version as stable and 2.10.0.1 as beta; and the updater (DomotixUpdator) it starts.
''' The update quits the program: this class runs (by its name) before any class starts it.
''' </summary>
Public Class apps_download_update_tests
    Implements IDisposable

    Private dialog As test_dialog

    Public Sub New()
        dialog = apps_env.init("domotix_update")
        test_env.start_web()
        cls_binder.add_module("binder_module", GetType(cls_binder_module), New cls_binder_module, True)
    End Sub

    Private Function update_available() As Boolean
        Return CType(apps_env.prop("domotix_update", "update_available"), cls_property_boolean).value
    End Function

    Private Sub check(ByVal e_beta As Boolean)
        cls_binder.execute("domotix_update.enable_beta_update.set_to_" & e_beta.ToString.ToLower, Nothing, Nothing)
        cls_binder.execute("domotix_update.check_update", Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub check_finds_the_beta_only_when_enabled_and_the_setting_is_kept()
        check(False)
        Threading.Thread.Sleep(2000)
        Assert.False(update_available)

        check(True)
        Assert.True(test_env.wait_for(AddressOf update_available))
        Assert.Equal("2.10.0.1 (beta)", CType(apps_env.prop("domotix_update", "update_version"), cls_property_string).value)
        Assert.Equal("Bêta : calendrier et courrier revus", CType(apps_env.prop("domotix_update", "update_description"), cls_property_string).value)

        test_env.restart("domotix_update")
        Assert.True(CType(apps_env.prop("domotix_update", "enable_beta_update"), cls_property_boolean).value)
        Assert.True(CType(apps_env.prop("domotix_update", "enable_stable_update"), cls_property_boolean).value)
    End Sub

    <Fact>
    Public Sub update_downloads_and_unzips_the_version_then_starts_the_updater()
        Dim l_folder As String = Path.Combine(Application.StartupPath, "update") & "/"
        check(True)
        Assert.True(test_env.wait_for(AddressOf update_available))

        cls_binder.execute("domotix_update.update", Nothing, Nothing)

        Assert.False(dialog.waiting)
        Assert.Equal("Domotix 2.10.0.1 (beta)" & vbLf, File.ReadAllText(l_folder & "files/update_note.txt"))
        Assert.True(test_env.wait_for(Function() File.Exists(l_folder & "update_log.txt")))
        For Each l_process As String In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(l_process & "/cmdline").Replace("\", "/").Contains(l_folder & "DomotixUpdator.exe") Then Process.GetProcessById(CInt(Path.GetFileName(l_process))).Kill()
            Catch ex As Exception
            End Try
        Next

        ' An updater whose files folder is missing logs the error and ends.
        Dim l_alone As String = test_env.new_temp_dir
        File.Copy(l_folder & "DomotixUpdator.exe", Path.Combine(l_alone, "DomotixUpdator.exe"))
        Assert.True(Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(l_alone, "DomotixUpdator.exe") & """") With {.UseShellExecute = False}).WaitForExit(60000))
        Assert.Contains("Erreur lors de la mise à jour", File.ReadAllText(Path.Combine(l_alone, "update_log.txt")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

End Class
