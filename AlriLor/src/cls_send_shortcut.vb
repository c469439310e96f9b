Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

''' <summary>
''' Module "shortcut": sends a key shortcut (SendKeys form, such as "^S" or "+{F5}", as
''' dialog_shortcut builds it) to the window in front, with the keyboard remote paused meanwhile.
''' </summary>
Public Class cls_send_shortcut
    Inherits cls_module

    Public Sub New()
        MyBase.New("shortcut", "", "")
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        e_methods.add("send", AddressOf send, "Envoyer un raccourci clavier", "Raccourci (ex: ^S)")
    End Sub

    Public Sub send(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(e_param) OrElse e_param.ToString = "" Then Exit Sub
        Dim l_state As Boolean = MimeTec.cls_keyboard_remote.enable_keyboard_event
        MimeTec.cls_keyboard_remote.enable_keyboard_event = False
        SendKeys.SendWait(e_param.ToString)
        MimeTec.cls_keyboard_remote.enable_keyboard_event = l_state
    End Sub
End Class
