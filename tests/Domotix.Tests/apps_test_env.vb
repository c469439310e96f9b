Imports ZalviVo

''' <summary>
''' The dialogs of the main program as the apps tests answer them: each show_* takes the next
''' queued answer; what is shown is kept in shown.
''' </summary>
Public Class apps_dialog
    Implements i_dialog, IDisposable

    Public answers As New Queue(Of Object)
    Private previous As i_dialog = cls_binder.dialog_manager

    ''' <summary>
    ''' Gives the dialogs back to the one answering before (the main program's, once started).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If cls_binder.dialog_manager Is Me Then cls_binder.dialog_manager = previous
    End Sub
    Public shown As New List(Of String)

    Private Function answer(ByVal e_msg As String) As Object
        SyncLock shown
            shown.Add(e_msg)
        End SyncLock
        Return answers.Dequeue
    End Function

    Public Function show_yes_no(ByVal e_msg As String) As Boolean Implements i_dialog.show_yes_no
        Return CBool(answer(e_msg))
    End Function
    Public waiting As Boolean
    Public Sub show_wait(ByVal e_msg As String) Implements i_dialog.show_wait
        waiting = True
    End Sub
    Public Sub close_wait() Implements i_dialog.close_wait
        waiting = False
    End Sub
    Public Function show_choice(ByVal e_msg As String, ByVal e_choices As ArrayList) As Integer Implements i_dialog.show_choice
        Return CInt(answer(e_msg))
    End Function
    Public Function show_numeric(ByVal e_msg As String, ByVal e_min As Integer, ByVal e_max As Integer, ByVal e_default_value As Integer, ByVal e_unity As String, ByVal e_step As Integer) As Integer Implements i_dialog.show_numeric
        Return Math.Min(e_max, CInt(answer(e_msg)))
    End Function
    Public Sub show_info(ByVal e_msg As String) Implements i_dialog.show_info
        SyncLock shown
            shown.Add(e_msg)
        End SyncLock
    End Sub
    Public Function show_keyboard(ByVal e_msg As String, ByVal e_default_value As String) As String Implements i_dialog.show_keyboard
        Return CStr(answer(e_msg))
    End Function
    Public Sub show_alert(ByVal e_img As Drawing.Image, ByVal e_msg As String, ByVal e_delay As Integer) Implements i_dialog.show_alert
        show_info(e_msg)
    End Sub
    Public Function show_date(ByVal e_msg As String, ByVal e_default_value As Date) As Date Implements i_dialog.show_date
        Return CDate(answer(e_msg))
    End Function
    Public Function show_hour(ByVal e_msg As String, ByVal e_default_value As Date) As Date Implements i_dialog.show_hour
        Return CDate(answer(e_msg))
    End Function
    Public Function show_selector(ByVal e_msg As String, ByVal e_choices As ArrayList, Optional ByVal e_selected_items As ArrayList = Nothing) As ArrayList Implements i_dialog.show_selector
        Return CType(answer(e_msg), ArrayList)
    End Function
    Public Function show_directory_selector(ByVal e_msg As String) As String Implements i_dialog.show_directory_selector
        Return CStr(answer(e_msg))
    End Function
    Public Function show_file_selector(ByVal e_msg As String) As String Implements i_dialog.show_file_selector
        Return CStr(answer(e_msg))
    End Function
    Public Function show_image_selector(ByVal e_msg As String) As String Implements i_dialog.show_image_selector
        Return CStr(answer(e_msg))
    End Function
    Public Function show_shortcut(ByVal e_msg As String, ByVal e_default_shortcut As String) As String Implements i_dialog.show_shortcut
        Return CStr(answer(e_msg))
    End Function
    Public Sub show_sound() Implements i_dialog.show_sound
    End Sub
    Public Function show_sorter(ByVal e_msg As String, ByVal e_values As ArrayList) As ArrayList Implements i_dialog.show_sorter
        Return e_values
    End Function
    Public Function show_image_searcher(ByVal e_msg As String, ByVal e_keyword As String) As Drawing.Image Implements i_dialog.show_image_searcher
        Return Nothing
    End Function
End Class

Public Class apps_env

    ''' <summary>
    ''' Finds the plug-ins as the program does (once), answers the dialogs with a new apps_dialog,
    ''' and, the first time a module is asked for, drops its prefs so that it starts empty.
    ''' </summary>
    Public Shared Function init(ByVal ParamArray e_modules As String()) As apps_dialog
        test_env.init()
        For Each l_module As String In e_modules
            If Not cls_binder.h_modules.does_module_exist(l_module) Then
                cls_binder.discover_modules(Application.StartupPath & "\plugins")
            End If
            Dim l_pref As String = Path.Combine(Application.StartupPath, "pref/" & l_module)
            If Not cls_binder.h_modules.get_item_by_name(l_module).is_loaded AndAlso Directory.Exists(l_pref) Then Directory.Delete(l_pref, True)
        Next
        Dim l_dialog As New apps_dialog
        cls_binder.dialog_manager = l_dialog
        Return l_dialog
    End Function

    ''' <summary>
    ''' Drops the module as the program does when it quits; the next use creates it again from its
    ''' files, as a new start of the program does.
    ''' </summary>
    Public Shared Sub restart(ByVal e_module As String)
        Dim l_referer = cls_binder.h_modules.get_item_by_name(e_module)
        l_referer.objet.Dispose()
        l_referer.objet = Nothing
    End Sub

    Public Shared Function prop(ByVal e_module As String, ByVal e_name As String) As Object
        Return cls_binder.get_property(e_module, e_name)
    End Function

    ''' <summary>
    ''' Waits up to 10 s for a condition met by another thread.
    ''' </summary>
    Public Shared Function wait_for(ByVal e_condition As Func(Of Boolean)) As Boolean
        For l_try As Integer = 0 To 100
            If e_condition() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return e_condition()
    End Function
End Class
