Imports ZalviVo

Public Class apps_env

    ''' <summary>
    ''' Finds the plug-ins as the program does (once), answers the dialogs with a new test_dialog,
    ''' and, the first time a module is asked for, drops its prefs so that it starts empty.
    ''' </summary>
    Public Shared Function init(ByVal ParamArray e_modules As String()) As test_dialog
        test_env.init()
        For Each l_module As String In e_modules
            If Not cls_binder.h_modules.does_module_exist(l_module) Then
                cls_binder.discover_modules(Application.StartupPath & "\plugins")
            End If
            Dim l_pref As String = Path.Combine(Application.StartupPath, "pref/" & l_module)
            If Not cls_binder.h_modules.get_item_by_name(l_module).is_loaded AndAlso Directory.Exists(l_pref) Then Directory.Delete(l_pref, True)
        Next
        Dim l_dialog As New test_dialog With {.strict = True}
        l_dialog.install()
        Return l_dialog
    End Function

    Public Shared Function prop(ByVal e_module As String, ByVal e_name As String) As Object
        Return cls_binder.get_property(e_module, e_name)
    End Function
End Class
