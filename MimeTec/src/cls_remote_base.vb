''' <summary>
''' Base of the remote drivers: each turns its device's buttons into enum_action_commands and hands
''' them on through launch_evt_action_received.
''' </summary>
Public MustInherit Class cls_remote_base

    Public name As String

    Public Shared Event evt_action_received(ByVal e_action As enum_action_commands)

    Public MustOverride Sub init()
    Public MustOverride Sub finish()
    Public MustOverride Sub configure()
    Public MustOverride Function enable_keyboard_control() As Boolean

    ''' <summary>
    ''' Raises evt_action_received and forwards the action, by its enum name, to the handlers of
    ''' cls_main_remote.
    ''' </summary>
    Public Shared Sub launch_evt_action_received(ByVal e_action As enum_action_commands)
        RaiseEvent evt_action_received(e_action)
        cls_main_remote.action_received(e_action.ToString)
    End Sub

End Class
