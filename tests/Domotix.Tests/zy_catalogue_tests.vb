Imports ZalviVo
Imports AlriLor

''' <summary>
''' The catalogue files, which load every module: run after the other classes, whose tests set up
''' their modules before the first load.
''' </summary>
Public Class zy_catalogue_tests

    Public Sub New()
        test_env.start_program()
    End Sub

    <Fact>
    Public Sub catalogue_files_list_the_modules_and_the_controls()
        For Each l_file As String In New String() {"domotix_methods.xml", "domotix_properties.xml", "domotix_events.xml", "catalog_presentation.xml"}
            File.Delete(Path.Combine(Application.StartupPath, l_file))
        Next
        ' Loading every module for the catalogue may bring up their messages (a missing database
        ' …): the user acknowledges each.
        Dim l_call As IAsyncResult = cls_navigator.main_form.BeginInvoke(Sub() cls_binder.execute("binder_module.create_catalog", "", Nothing))
        While Not l_call.AsyncWaitHandle.WaitOne(200)
            If Not IsNothing(cls_navigator.current_dialog) AndAlso cls_navigator.current_dialog.name = "dialog_info" Then cls_navigator.main_form.Invoke(Sub() cls_binder.execute("dialog_info.validate", "", Nothing))
        End While
        cls_binder.execute("navigator.create_catalog", "", Nothing)

        Assert.Contains("<f_method_name>show_screen</f_method_name>", File.ReadAllText(Path.Combine(Application.StartupPath, "domotix_methods.xml")))
        Assert.Contains("prop_name=""current_skin""", File.ReadAllText(Path.Combine(Application.StartupPath, "domotix_properties.xml")))
        Assert.Contains("<ev_code>dmtx_start</ev_code>", File.ReadAllText(Path.Combine(Application.StartupPath, "domotix_events.xml")))
        Assert.Contains("type=""listview""", File.ReadAllText(Path.Combine(Application.StartupPath, "catalog_presentation.xml")))
    End Sub

End Class
