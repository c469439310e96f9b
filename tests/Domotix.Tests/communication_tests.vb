Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' Two Domotix linked over TCP on 127.0.0.1 (ZalviVo communication_module over DrariNor): the program's
''' module, set up through its screen's dialogs as a client and restarted as the program's next start
''' does, and a second one started from its own prefs as a server, as a second program would.
''' </summary>
Public Class communication_tests
    Implements IDisposable

    Private Shared server As communication_module
    Private dialog As New test_dialog
    Private linked As Boolean

    Public Sub New()
        test_env.start_program()
        dialog.install()
    End Sub

    ''' <summary>
    ''' Waits for the server to show the last hello, then unlinks the program's module.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If linked Then test_env.wait_for(Function() dialog.has_call("alert:salon connecté"))
        dialog.answers.Enqueue(0)
        cls_binder.execute("communication_module.set_mode_value", "", Nothing)
        restart()
        dialog.Dispose()
    End Sub

    ''' <summary>
    ''' This run's ports, below 10000 as the port dialog takes them.
    ''' </summary>
    Private Shared Function port(ByVal e_offset As Integer) As Integer
        Return 1024 + (test_env.web_port + e_offset) Mod 8000
    End Function

    ''' <summary>
    ''' The user's answers on the communication screen: server address, ports, name, format, mode.
    ''' </summary>
    Private Sub configure(ByVal e_format As Integer, ByVal e_server_port As Integer)
        For Each l_answer As Object In New Object() {"127.0.0.1", e_server_port, port(1), "salon", e_format, 1}
            dialog.answers.Enqueue(l_answer)
        Next
        For Each l_method As String In New String() {"server_ip", "server_port", "client_port", "network_name", "msg_format", "mode"}
            cls_binder.execute("communication_module.set_" & l_method & "_value", "", Nothing)
        Next
        ' The client listens before the module is restarted: a listener stopped before its thread
        ' has opened it stays open and keeps the port.
        Assert.True(test_env.wait_for(Function() test_env.listening(port(1))))
    End Sub

    ''' <summary>
    ''' Unloads the program's module (goodbye) and loads it again from its prefs (hello).
    ''' </summary>
    Private Shared Sub restart()
        Dim l_referer = cls_binder.h_modules.get_item_by_name("communication_module")
        l_referer.objet.Dispose()
        communication_module.instance = Nothing
        l_referer.objet = communication_module.instance
    End Sub

    ''' <summary>
    ''' Starts the server endpoint once, then links the program's module to it as a client (the
    ''' module's restart says goodbye, then hello).
    ''' </summary>
    Private Sub link(ByVal e_format As Integer)
        If IsNothing(server) Then
            Dim l_dir As String = test_env.new_temp_dir & "/"
            Dim l_pref As New DomotixTools.cls_pref(l_dir & "pref_communication_module.xml")
            l_pref.set_param("mode", "server")
            l_pref.set_param("server_port", port(0).ToString)
            l_pref.set_param("client_port", port(1).ToString)
            l_pref.save()
            server = New communication_module("", l_dir)
            Assert.True(test_env.wait_for(Function() test_env.listening(port(0))))
        End If
        configure(e_format, port(0))
        restart()
        ' The server has dropped the bindings of the module's goodbye, and the module listens for the
        ' values the server sends, before it binds.
        Assert.True(test_env.wait_for(Function() dialog.has_call("alert:Déconnexion de salon") AndAlso dialog.has_call("alert:salon connecté") AndAlso test_env.listening(port(1))))
        linked = True
    End Sub

    <Fact>
    Public Sub configuration_is_kept_in_the_prefs()
        configure(1, port(2))
        Dim l_pref As New DomotixTools.cls_pref(Path.Combine(Application.StartupPath, "pref/communication_module/pref_communication_module.xml"))
        For Each l_param As String() In {({"server_ip", "127.0.0.1"}), ({"server_port", port(2).ToString}), ({"client_port", port(1).ToString}), ({"network_name", "salon"}), ({"msg_format", "xml"}), ({"mode", "client"})}
            Assert.Equal(l_param(1), l_pref.get_param(l_param(0)))
        Next

        ' Set to none, the module stops listening.
        dialog.answers.Enqueue(0)
        cls_binder.execute("communication_module.set_mode_value", "", Nothing)
        Assert.True(test_env.wait_for(Function() Not test_env.listening(port(1))))
    End Sub

    <Theory, InlineData(0), InlineData(1)>
    Public Sub client_shows_server_properties_and_their_changes(ByVal e_format As Integer)
        link(e_format)
        Dim l_target As New test_target
        cls_binder.bind_property_to_src("server.parameter.enable_animations", l_target)
        cls_binder.bind_property_to_src("server.skins.list_skin", l_target)
        Assert.True(test_env.wait_for(Function() l_target.values.Count = 2))
        Dim l_list As col_listview_data = l_target.values("server.skins.list_skin")
        Assert.Contains("plain", l_list.Cast(Of cls_listview_data).Select(Function(d) CStr(d.get_info("list_item_name"))))

        ' A change on the server's side (its module in this process) reaches the client.
        Dim l_animations As Boolean = CBool(l_target.values("server.parameter.enable_animations"))
        cls_binder.execute("parameter.toggle_animations", "", Nothing)
        Assert.True(test_env.wait_for(Function() CBool(l_target.values("server.parameter.enable_animations")) <> l_animations))
        cls_binder.execute("parameter.toggle_animations", "", Nothing)
    End Sub

    <Theory, InlineData(0), InlineData(1)>
    Public Sub server_execute_runs_a_method_on_the_server(ByVal e_format As Integer)
        link(e_format)
        If e_format = 0 Then
            ' A binary message holding a type that messages are not made of is dropped; the next runs.
            Dim l_animations As Boolean = AlriLor.cls_parameter.enable_animations.value
            communication_module.instance.obj_communication.send_msg(New DrariNor.cls_tcp_message With {.to = "127.0.0.1", .msg_type = DrariNor.enum_tcp_msg_type.execute_function, .param1 = "navigator.show_screen", .param2 = New Text.StringBuilder("system")})
            cls_binder.execute("communication_module.server_execute", "parameter.toggle_animations", Nothing)
            Assert.True(test_env.wait_for(Function() AlriLor.cls_parameter.enable_animations.value <> l_animations))
            Assert.NotEqual("system", AlriLor.cls_navigator.current_screen.name)
            cls_binder.execute("parameter.toggle_animations", "", Nothing)
        End If
        cls_binder.execute("communication_module.server_execute", "navigator.show_screen|system", Nothing)
        Assert.True(test_env.wait_for(Function() AlriLor.cls_navigator.current_screen.name = "system"))
        cls_binder.execute("navigator.show_previous_screen", "", Nothing)

        ' Only a server runs what it is sent: the client runs nothing of the server's, then shows its goodbye.
        Dim l_enabled As Boolean = AlriLor.cls_parameter.enable_animations.value
        For Each l_type As DrariNor.enum_tcp_msg_type In {DrariNor.enum_tcp_msg_type.execute_function, DrariNor.enum_tcp_msg_type.goodbye}
            server.obj_communication.send_msg(New DrariNor.cls_tcp_message With {.from = "serveur", .to = "127.0.0.1", .msg_type = l_type, .param1 = "parameter.toggle_animations"})
        Next
        Assert.True(test_env.wait_for(Function() dialog.has_call("alert:Déconnexion du serveur serveur")))
        Assert.Equal(l_enabled, AlriLor.cls_parameter.enable_animations.value)
    End Sub

    <Theory, InlineData(0), InlineData(1)>
    Public Sub client_joining_and_leaving_is_shown_on_the_server(ByVal e_format As Integer)
        link(e_format)
        Assert.True(test_env.wait_for(Function() dialog.has_call("alert:salon connecté")), "join")
        SyncLock dialog.calls
            dialog.calls.Clear()
        End SyncLock
        restart()
        Assert.True(test_env.wait_for(Function() dialog.has_call("alert:Déconnexion de salon")), "leave")
    End Sub

    <Fact>
    Public Sub a_server_that_is_not_there_is_told()
        configure(0, port(2))
        restart()
        Assert.True(dialog.has_call("alert:Impossible de joindre le serveur !"))
    End Sub
End Class
