Imports ZalviVo

''' <summary>
''' The alert: a message (and picture) shown over the screen for a few seconds, without waiting.
''' </summary>
Partial Public Class cls_dialog

    Public Sub show_alert(ByVal e_img As Image, ByVal e_msg As String, ByVal e_delay As Integer) Implements i_dialog.show_alert
        ' Alerts come from socket and timer threads too: the message is set, measured and shown on
        ' the window's thread.
        If main_form.InvokeRequired Then
            main_form.Invoke(Sub() show_alert(e_img, e_msg, e_delay))
            Exit Sub
        End If
        alert.message.value = e_msg
        alert.image.value = e_img
        handler = New dlg_alert(AddressOf main_form.show_alert)
        handler.Invoke()
        ' A new alert restarts the delay of the one still shown.
        If IsNothing(tim_alert) Then
            tim_alert = New Threading.Timer(timerDelegate, Nothing, e_delay * 1000, Threading.Timeout.Infinite)
        Else
            tim_alert.Change(e_delay * 1000, Threading.Timeout.Infinite)
        End If
    End Sub

    Private Sub tim_Tick(ByVal state As Object)
        handler = New dlg_alert(AddressOf main_form.hide_alert)
        main_form.Invoke(handler)
    End Sub
End Class
