Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The file manager plug-in (DomotixMiscellaneous domotix_file_manager) on a folder of its own, bin/apps_fm.
''' </summary>
Public Class apps_file_manager_tests
    Implements IDisposable

    Private dialog As test_dialog
    Private root As String

    Public Sub New()
        dialog = apps_env.init("domotix_file_manager")
        root = Path.Combine(Application.StartupPath, "apps_fm") & "/"
        If Directory.Exists(root) Then Directory.Delete(root, True)
        Directory.CreateDirectory(root & "src/sub")
        Directory.CreateDirectory(root & "dest")
        File.WriteAllText(root & "src/a.txt", "a")
        File.WriteAllText(root & "src/sub/b.txt", "b")
    End Sub

    Private Function list(ByVal e_path As String) As col_listview_data
        Dim l_target As New test_target
        Dim l_params As New DomotixTools.col_sh_data
        If e_path <> "" Then l_params.add("current_path", e_path)
        cls_binder.bind_property_to_src("domotix_file_manager.list_explorer", l_target, l_params)
        Return CType(l_target.values("domotix_file_manager.list_explorer"), col_listview_data)
    End Function

    <Fact>
    Public Sub browse_lists_the_drives_then_a_folder()
        Dim l_roots As col_listview_data = list("")
        Assert.NotEmpty(l_roots)
        Assert.All(l_roots.Cast(Of cls_listview_data), Sub(l_item) Assert.Equal("root", l_item.t_info("list_item_type")))

        Dim l_items As New List(Of String)
        For Each l_item As cls_listview_data In list(root & "src/")
            l_items.Add(l_item.t_info("list_item_type") & " " & Path.GetFileName(CStr(l_item.t_info("list_item_path")).TrimEnd("\"c)))
        Next
        Assert.Equal(New String() {"back back", "folder sub", "file a.txt"}, l_items.ToArray)
    End Sub

    <Fact>
    Public Sub copy_cut_paste_rename_and_delete()
        cls_binder.execute("domotix_file_manager.copy", root & "src/a.txt", Nothing)
        cls_binder.execute("domotix_file_manager.paste", root & "dest/", Nothing)
        cls_binder.execute("domotix_file_manager.copy", root & "src/sub/", Nothing)
        cls_binder.execute("domotix_file_manager.paste", root & "dest/", Nothing)
        Assert.Equal("a", File.ReadAllText(root & "dest/a.txt"))
        Assert.Equal("b", File.ReadAllText(root & "dest/sub/b.txt"))
        Assert.True(File.Exists(root & "src/a.txt"))

        dialog.answers.Enqueue(True)
        cls_binder.execute("domotix_file_manager.cut", root & "src/sub/", Nothing)
        cls_binder.execute("domotix_file_manager.paste", root & "dest/sub/", Nothing)
        Assert.True(File.Exists(root & "dest/sub/sub/b.txt"))
        Assert.False(Directory.Exists(root & "src/sub"))

        dialog.answers.Enqueue("c.txt")
        cls_binder.execute("domotix_file_manager.rename", root & "dest\a.txt", Nothing)
        Assert.True(File.Exists(root & "dest/c.txt"))

        dialog.answers.Enqueue(False)
        cls_binder.execute("domotix_file_manager.delete", root & "dest/c.txt", Nothing)
        Assert.True(File.Exists(root & "dest/c.txt"))
        dialog.answers.Enqueue(True)
        cls_binder.execute("domotix_file_manager.delete", root & "dest/c.txt", Nothing)
        Assert.False(File.Exists(root & "dest/c.txt"))
        Assert.DoesNotContain(dialog.infos, Function(l_msg) l_msg.StartsWith("Impossible"))

        cls_binder.execute("domotix_file_manager.copy", root & "src/a.txt", Nothing)
        cls_binder.execute("domotix_file_manager.paste", root & "dest/", Nothing)
        dialog.yes_no.Enqueue(True)
        cls_binder.execute("domotix_file_manager.cut", root & "src/a.txt", Nothing)
        cls_binder.execute("domotix_file_manager.paste", root & "dest/", Nothing)
        Assert.True(File.Exists(root & "src/a.txt"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

End Class
