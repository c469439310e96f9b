''' <summary>
''' The remote in use: select_remote starts its driver, and every action it receives goes, by name
''' (such as "remote_btn_ok"), to the handlers registered under an id.
''' </summary>
Public Class cls_main_remote

    Public Delegate Sub dlg_action_received(ByVal e_action As String)

    Public Shared action_received_handler As New Hashtable
    Public Shared Event evt_char_typed(ByVal e_char As Char)
    Private Shared current_remote As cls_remote_base

    ''' <summary>
    ''' "mce", "hauppauge" or "usbuirt"; any other name selects the keyboard. The driver in use
    ''' before is finished first.
    ''' </summary>
    Public Shared Sub select_remote(ByVal e_remote_name As String)
        If Not IsNothing(current_remote) Then current_remote.finish()
        Select Case LCase(e_remote_name)
            Case "mce"
                current_remote = New cls_mce_remote
            Case "hauppauge"
                current_remote = New cls_hauppauge45
            Case "usbuirt"
                current_remote = New cls_usbuirt
            Case Else
                current_remote = New cls_keyboard_remote
        End Select
        current_remote.init()
    End Sub

    Public Shared Sub add_action_received_handler(ByVal e_id As String, ByVal e_handler As dlg_action_received)
        action_received_handler.Item(e_id) = e_handler
    End Sub

    Friend Shared Sub action_received(ByVal e_action As String)
        For Each l_handler As dlg_action_received In New ArrayList(action_received_handler.Values)
            l_handler.Invoke(e_action)
        Next
    End Sub

    ''' <summary>
    ''' A key pressed or released in a Domotix window, handed to the keyboard remote as its hook
    ''' hands it; True when the key became an action.
    ''' </summary>
    Public Shared Function key_event(ByVal e_key_code As Integer) As Boolean
        If TypeOf current_remote Is cls_keyboard_remote Then Return CType(current_remote, cls_keyboard_remote).IsHooked(e_key_code)
        Return False
    End Function

    ''' <summary>
    ''' A character typed: raises evt_char_typed, then the remote_btn_char action.
    ''' </summary>
    Public Shared Sub char_typed(ByVal e_char As Char)
        RaiseEvent evt_char_typed(e_char)
        action_received(enum_action_commands.remote_btn_char.ToString)
    End Sub

    ''' <summary>
    ''' Opens the settings of the remote in use (for the USB-UIRT, the form that learns its codes).
    ''' </summary>
    Public Shared Sub configure()
        If Not IsNothing(current_remote) Then current_remote.configure()
    End Sub

End Class
