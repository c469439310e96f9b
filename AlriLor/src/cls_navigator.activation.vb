''' <summary>
''' Showing screens and dialogs, and the OSD, built on the navigator's fields and helpers.
''' </summary>
Partial Public Class cls_navigator

    Private Shared dialog_under_wait As cls_screen

    ''' <summary>
    ''' Runs e_sub on the main form's thread, directly while the form has no window yet.
    ''' </summary>
    Private Shared Sub invoke_on_form(ByVal e_sub As dlg_dialog_operations)
        If Not IsNothing(_main_form) AndAlso _main_form.InvokeRequired Then
            _main_form.Invoke(e_sub)
        Else
            e_sub.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Makes a screen the current one: the old one is kept for show_previous_screen (unless it
    ''' hides from history) and deactivated, the new one is laid out on the main window with its
    ''' hosted controls, and first_enter_screen runs the first time it is loaded.
    ''' </summary>
    Public Shared Sub activate_screen(ByVal e_screen_name As String)
        Dim l_screen As cls_screen = get_screen_by_name_without_loading(e_screen_name)
        If IsNothing(l_screen) Then
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "L'écran " & e_screen_name & " n'existe pas dans le skin")
            Exit Sub
        End If
        Dim l_first_load As Boolean = Not l_screen.is_load
        l_screen = get_screen_by_name(e_screen_name)
        If Not IsNothing(current_screen) AndAlso Not current_screen Is l_screen Then
            If Not current_screen.hide_from_history Then previous_screen = current_screen.name
            current_screen.is_active = False
        End If
        current_screen = l_screen
        handler_dialog_operations = AddressOf show_current_screen
        invoke_on_form(handler_dialog_operations)
        current_screen.is_active = True
        If l_first_load Then execute_screen_event("first_enter_screen", current_screen)
        RaiseEvent evt_current_screen_has_changed()
    End Sub

    Private Shared Sub show_current_screen()
        current_screen.on_resize(New Rectangle(0, 0, main_form.ClientSize.Width, main_form.ClientSize.Height))
        For l_index As Integer = main_form.Controls.Count - 1 To 0 Step -1
            If Not "special".Equals(main_form.Controls(l_index).Tag) Then main_form.Controls.RemoveAt(l_index)
        Next
        ' A hosted control removed with the focus (the tv's) leaves the keys to nobody.
        If main_form.Visible Then main_form.Focus()
        current_screen.add_special_controls(main_form)
    End Sub

    ''' <summary>
    ''' Opens the dialog screen named e_param over the main window. A name ending with "**" comes
    ''' from code waiting for the answer: the dialog is locked until that code closes it.
    ''' </summary>
    Public Shared Sub open_dialog(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_name As String = e_param.ToString
        Dim l_locked As Boolean = l_name.EndsWith("**")
        If l_locked Then l_name = l_name.Substring(0, l_name.Length - 2)
        Dim l_dialog As cls_screen = get_screen_by_name(l_name)
        If IsNothing(l_dialog) Then
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Le dialogue " & l_name & " n'existe pas dans le skin")
            Exit Sub
        End If
        If Not IsNothing(current_dialog) Then current_dialog.is_active = False
        ' A wait shown over a dialog whose code waits for its answer (a long folder listing) gives
        ' that dialog back when it closes.
        If locked_dialog AndAlso Not l_locked Then dialog_under_wait = current_dialog
        current_dialog = l_dialog
        locked_dialog = l_locked
        handler_dialog_operations = AddressOf show_current_dialog
        invoke_on_form(handler_dialog_operations)
        current_dialog.is_active = True
    End Sub

    Private Shared Sub show_current_dialog()
        current_dialog.on_resize(New Rectangle(0, 0, main_form.Width, main_form.Height))
        For l_index As Integer = dialog_form.Controls.Count - 1 To 0 Step -1
            dialog_form.Controls.RemoveAt(l_index)
        Next
        current_dialog.add_special_controls(dialog_form)
        If Not dialog_form.Visible Then dialog_form.Show(main_form)
        main_form_move(Nothing, Nothing)
        CType(dialog_form, frm_dialog).handler_current_screen_has_changed()
        dialog_form.BringToFront()
        dialog_form.Focus()
    End Sub

    ''' <summary>
    ''' Closes the open dialog. A locked dialog is closed only by the code that opened it, which
    ''' calls this with no parameter.
    ''' </summary>
    Public Shared Sub close_dialog(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(current_dialog) Then Exit Sub
        If locked_dialog AndAlso Not IsNothing(e_param) Then Exit Sub
        current_dialog.is_active = False
        If Not IsNothing(dialog_under_wait) Then
            open_dialog(dialog_under_wait.name & "**", Nothing)
            dialog_under_wait = Nothing
            Exit Sub
        End If
        current_dialog = Nothing
        locked_dialog = False
        handler_dialog_operations = AddressOf hide_dialog_form
        invoke_on_form(handler_dialog_operations)
    End Sub

    Private Shared Sub hide_dialog_form()
        dialog_form.Hide()
        ' What the dialog changed on the screen under it is drawn again in full.
        main_form.handler_current_screen_has_changed()
        If Not IsNothing(main_form) AndAlso main_form.Visible Then main_form.Focus()
    End Sub

    ''' <summary>
    ''' e_param is "screen;seconds": the screen is shown in the OSD for that long.
    ''' </summary>
    Public Sub show_osd(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_parts As String() = e_param.ToString.Split(";"c)
        param_show_osd(0) = l_parts(0)
        param_show_osd(1) = If(l_parts.Length > 1, CInt(l_parts(1)), 5)
        handler_show_osd = New dlg_show_osd(AddressOf main_form.show_osd)
        main_form.Invoke(handler_show_osd, param_show_osd)
    End Sub

    Public Sub hide_osd(ByVal e_param As Object, ByVal e_param2 As Object)
        handler_hide_osd = New dlg_hide_osd(AddressOf main_form.hide_osd)
        main_form.Invoke(handler_hide_osd)
    End Sub
End Class
