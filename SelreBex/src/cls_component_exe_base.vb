''' <summary>
''' Runs a stored shell command line for a component: the on, off and ok actions of the concrete
''' class all read the same "cmd" entry from the component manager and hand it to the shared execute
''' routine of the abstract base. configure_component lets the user edit that entry with the
''' on-screen keyboard, and execute catches any launch failure, so a bad command only produces an
''' alert and a log entry.
''' </summary>
Public Class cls_comp_exe_action : Inherits cls_component_exe_base

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Sub do_on()

        MyBase.do_on()
        ' On, off and ok run the identical command, so the command itself cannot tell which action
        ' triggered it; the base handler runs first.
        execute(obj_component_manager.get_component_data(Me, "cmd"))

    End Sub

    Public Overrides Sub do_off()

        MyBase.do_off()
        execute(obj_component_manager.get_component_data(Me, "cmd"))

    End Sub

    Public Overrides Sub do_ok()

        MyBase.do_ok()
        execute(obj_component_manager.get_component_data(Me, "cmd"))

    End Sub

    Public Overrides Function get_nature() As cls_component_base.enum_component_nature

        Return enum_component_nature.action

    End Function

    Public Overrides Function dimmer_management() As Boolean
        Return False
    End Function

    Public Overrides Function get_type() As String
        Return "EXE ACTION"
    End Function

    Public Overrides Function configure_component() As Boolean

        Dim txt_res As String

        txt_res = ZalviVo.cls_binder.dialog_manager.show_keyboard("Commande", obj_component_manager.get_component_data(Me, "cmd"))
        ' An empty answer keeps the stored command and leaves the result at its default False, so
        ' True is returned only when a new command was saved.
        If txt_res <> "" Then
            obj_component_manager.set_component_data(Me, "cmd", txt_res)
            configure_component = True
        End If

    End Function

    Public Overrides Function get_state() As Integer

        Return 0

    End Function

End Class

Public MustInherit Class cls_component_exe_base : Inherits cls_component_base

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Sub execute(ByVal e_cmd As String)

        Try

            ' Starts the command with a hidden window and waits for it to finish for at most 30000
            ' ms, so the calling action blocks for up to 30 seconds.
            Shell(e_cmd, AppWinStyle.Hide, True, 30000)

        Catch ex As Exception

            ZalviVo.cls_binder.dialog_manager.show_alert(Nothing, "Erreur...", 3)
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur lors de l'execution de la commande " & e_cmd & " : " & ex.Message)

        End Try

    End Sub

End Class
