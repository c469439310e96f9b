' Links this computer to another over TCP, either as a client or as a server, using six properties
' that are saved to prefs. declare_properties loads the prefs, builds the communicator and, in
' client mode, greets the server. Each property-changed handler then pushes its new setting into
' the communicator and saves the prefs. A client subscribes to server properties with
' add_server_property_handler. The server stores the requesting IPs per property and, as a
' bindable target, sends each value change back; the client routes it to its local targets. A
' failed send marks the link as down, and the next success re-sends every client binding.
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods
Imports DrariNor
Imports DomotixTools
Imports MimeTec

''' <summary>
''' Implements i_bindable_target so the server can register itself with cls_binder as the target of
''' properties that clients asked for.
''' </summary>
Public Class communication_module
    Inherits cls_module
    Implements i_bindable_target

    ''' <summary>
    ''' Listening port for the server role; client_port is the one clients listen on. WithEvents
    ''' wires the change handlers further down.
    ''' </summary>
    Public WithEvents server_port As cls_property_integer
    Public WithEvents client_port As cls_property_integer
    ''' <summary>
    ''' Holds "aucun", "client" or "server". Several checks compare without lowercasing, so stored
    ''' values must already be lowercase.
    ''' </summary>
    Public WithEvents mode As cls_property_string
    Public WithEvents server_ip As cls_property_string
    Public WithEvents network_name As cls_property_string
    Public WithEvents msg_format As cls_property_string
    ''' <summary>
    ''' Created inside declare_properties, after load_pref has run; the change handlers test it for
    ''' Nothing so that loading prefs triggers nothing.
    ''' </summary>
    Public WithEvents obj_communication As cls_tcp_communicator

    ''' <summary>
    ''' Client side: property name mapped to the local targets waiting for server values.
    ''' bindings_server maps property name to the client IPs to notify.
    ''' </summary>
    Private bindings_client As col_client_binding
    Private bindings_server As col_server_binding

    ''' <summary>
    ''' Set when a send fails; cleared by any received or successfully sent message.
    ''' </summary>
    Private _communication_impossible As Boolean

    Private Property communication_impossible() As Boolean
        Get
            Return _communication_impossible
        End Get
        Set(ByVal value As Boolean)
            If Not value And _communication_impossible AndAlso mode.value.ToLower = "client" Then
                cls_binder.dialog_manager.show_alert(Nothing, "Connexion restaurée !", 5)
                rebind_properties()
            End If
            _communication_impossible = value
        End Set
    End Property

    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("communication_module", e_module_directory, e_pref_directory)
        ' Runs after the base constructor, so the flag starts False whatever sends happened during
        ' construction.
        _communication_impossible = False
    End Sub

    ''' <summary>
    ''' Registers methods callable by name, each with a description and a parameter description;
    ''' server_execute is the only one that reads its parameter.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        e_methods.add("init", AddressOf init, "Initialise le listener tcp/ip", "Aucun")
        e_methods.add("set_client_port_value", AddressOf set_client_port_value, "Définir le port client", "Aucun")
        e_methods.add("set_server_port_value", AddressOf set_server_port_value, "Définir le port server", "Aucun")
        e_methods.add("set_server_ip_value", AddressOf set_server_ip_value, "Définir l'ip du serveur", "Aucun")
        e_methods.add("set_mode_value", AddressOf set_mode_value, "Définir le mode (client ou serveur)", "Aucun")
        e_methods.add("server_execute", AddressOf server_execute, "Envoi une commande au serveur", "Nom de la fonction | valeur du parametre")
        e_methods.add("set_network_name_value", AddressOf set_network_name_value, "Définir le nom réseau", "Aucun")
        e_methods.add("set_msg_format_value", AddressOf set_msg_format_value, "Définir le format des messages", "Aucun")

    End Sub

    Public Sub init(ByVal e_param As Object, ByVal e_param2 As Object)
    End Sub

    Public Sub set_server_ip_value(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The keyboard is prefilled with the current IP; an empty result is treated as cancel, so
        ' the IP cannot be cleared here.
        Dim res As String = cls_binder.dialog_manager.show_keyboard("Ip Serveur", server_ip.value)
        If res <> "" Then
            server_ip.value = res
        End If

    End Sub

    Public Sub set_client_port_value(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Range is limited to 1–9999; only a positive result is stored.
        Dim res As Integer = cls_binder.dialog_manager.show_numeric("Port Client", 1, 9999, client_port.value, "", 1)
        If res > 0 Then
            client_port.value = res
        End If
    End Sub

    Public Sub set_server_port_value(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim res As Integer = cls_binder.dialog_manager.show_numeric("Port Server", 1, 9999, server_port.value, "", 1)
        If res > 0 Then
            server_port.value = res
        End If
    End Sub

    Public Sub set_mode_value(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim lst As New ArrayList

        lst.Add("Aucun")
        lst.Add("Client")
        lst.Add("Server")

        Dim res As Integer = cls_binder.dialog_manager.show_choice("Mode", lst)
        ' A negative index leaves the mode unchanged.
        If res > -1 Then
            ' Lowercased so "Server" becomes "server", matching the exact comparisons in the
            ' handlers and in declare_properties.
            mode.value = lst(res).ToString.ToLower
        End If
    End Sub

    Public Sub set_network_name_value(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim res As String = cls_binder.dialog_manager.show_keyboard("Nom réseau", network_name.value)
        If res <> "" Then
            network_name.value = res
        End If
    End Sub

    Public Sub set_msg_format_value(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim lst As New ArrayList

        lst.Add("binary")
        lst.Add("xml")

        Dim res As Integer = cls_binder.dialog_manager.show_choice("Format des messages", lst)
        ' A negative index keeps the current format.
        If res > -1 Then
            msg_format.value = lst(res).ToString.ToLower
        End If
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        ' Made here, before the listener starts, as this runs inside the base constructor.
        bindings_client = New col_client_binding
        bindings_server = New col_server_binding
        server_port = New cls_property_integer("server_port", module_name)
        e_properties.add(server_port)
        client_port = New cls_property_integer("client_port", module_name)
        e_properties.add(client_port)
        mode = New cls_property_string("mode", module_name)
        e_properties.add(mode)
        server_ip = New cls_property_string("server_ip", module_name)
        e_properties.add(server_ip)
        network_name = New cls_property_string("network_name", module_name)
        e_properties.add(network_name)
        msg_format = New cls_property_string("msg_format", module_name)
        e_properties.add(msg_format)

        ' Sets all six values while obj_communication is still Nothing, so their change handlers
        ' do nothing.
        load_pref()

        ' Role is decided by exact comparison with "server"; the ports come from prefs (defaults
        ' 666 client, 667 server).
        obj_communication = New cls_tcp_communicator(mode.value = "server", client_port.value, server_port.value)
        ' Called by hand because its handler was skipped during load_pref; it applies the shared
        ' message format and saves prefs.
        msg_format_evt_value_has_changed()


        ' "aucun" means communication is disabled; any other mode resets the communicator before
        ' use.
        If mode.value.ToLower <> "aucun" Then
            obj_communication.reset()
            If mode.value.ToLower = "client" Then
                cls_log.log(cls_log.enum_log_criticity.info, "Envoi du msg hello au serveur (" & server_ip.value & ")")
                Dim msg As New cls_tcp_message
                msg.from = cls_computer.current_ip
                msg.to = server_ip.value
                msg.msg_type = enum_tcp_msg_type.hello
                ' Network name travels as param1; the server shows it as "<name> connecté".
                msg.param1 = network_name.value
                msg.param2 = ""
                obj_communication.send_msg(msg)
            End If
        Else
            obj_communication.disconnect()
        End If
    End Sub

    Public Overrides Sub create_objects()
        MyBase.create_objects()
        ' Declares each pref with its default; network_name defaults to the current IP, mode to
        ' "aucun", msg_format to "binary".
        pref.add_parameter("server_port", "667", cls_pref.enum_parameter_type.[integer], "Port a ecouter pour le serveur", "", False, "", "Tous")
        pref.add_parameter("client_port", "666", cls_pref.enum_parameter_type.[integer], "Port écouté par les clients", "", False, "", "Tous")
        pref.add_parameter("mode", "aucun", cls_pref.enum_parameter_type.[string], "Mode client ou serveur", "", False, "", "Tous")
        pref.add_parameter("server_ip", "", cls_pref.enum_parameter_type.[string], "Adresse IP du serveur", "", False, "", "Tous")
        pref.add_parameter("enable_communication", "false", cls_pref.enum_parameter_type.[boolean], "Activer la communication", "", False, "", "Tous")
        pref.add_parameter("network_name", cls_computer.current_ip, cls_pref.enum_parameter_type.[string], "Nom de l'ordinateur sur le réseau domotix", "", False, "", "Tous")
        pref.add_parameter("msg_format", "binary", cls_pref.enum_parameter_type.[string], "Format des msg echangés", "", False, "", "Tous")
        pref.save()
    End Sub

    ''' <summary>
    ''' Alerts only in client mode, and only when a dialog manager exists.
    ''' </summary>
    Private Sub obj_communication_evt_msg_not_sent(ByVal e_msg As DrariNor.cls_tcp_message) Handles obj_communication.evt_msg_not_sent
        If mode.value = "client" Then

            If Not IsNothing(cls_binder.dialog_manager) Then cls_binder.dialog_manager.show_alert(Nothing, "Impossible de joindre le serveur !", 5)
        End If

        ' Going through the property means the next success will trigger rebind_properties.
        communication_impossible = True
    End Sub

    Private Sub obj_communication_evt_log(ByVal e_log As String) Handles obj_communication.evt_log
        cls_log.log(cls_log.enum_log_criticity.info, e_log)
    End Sub

    Private Sub obj_communication_evt_msg_received(ByVal e_msg As DrariNor.cls_tcp_message) Handles obj_communication.evt_msg_received
        ' Any message, even Nothing, first marks the link as up, which in client mode re-sends all
        ' bindings before this message is handled.
        communication_impossible = False
        If Not IsNothing(e_msg) Then
            Select Case e_msg.msg_type
                Case enum_tcp_msg_type.execute_function
                    ' param2 is replaced with "" when missing so ToString below cannot fail; only
                    ' a server executes, clients ignore these requests.
                    If IsNothing(e_msg.param2) Then e_msg.param2 = ""
                    If Not IsNothing(e_msg.param1) AndAlso mode.value = "server" Then
                        cls_binder.execute(e_msg.param1.ToString, e_msg.param2.ToString, Nothing)
                    End If
                Case enum_tcp_msg_type.bind_to_property
                    ' Records the requesting IP, then binds this module to the named property; the
                    ' client's bind parameters are passed only when they are a col_sh_data.
                    bindings_server.add(e_msg.param1.ToString, e_msg.from)
                    If TypeOf e_msg.param2 Is DomotixTools.col_sh_data Then
                        cls_binder.bind_property_to_src(e_msg.param1.ToString, Me, CType(e_msg.param2, DomotixTools.col_sh_data))
                    Else
                        cls_binder.bind_property_to_src(e_msg.param1.ToString, Me, Nothing)
                    End If
                Case enum_tcp_msg_type.value_has_changes
                    ' A value pushed by the server for a property this client subscribed to.
                    Dim property_name As String = e_msg.param1.ToString
                    Dim binding As cls_client_binding = bindings_client.get_item_by_property_name(property_name)
                    If Not IsNothing(binding) Then
                        ' Walks from last to first so a target that removes itself during its
                        ' update does not shift targets still to be visited; the "server." prefix
                        ' marks the value as remote.
                        For i As Integer = binding.targets.Count - 1 To 0 Step -1
                            binding.targets.Item(i).update_my_information("server." & property_name, e_msg.param2)
                        Next
                    End If
                Case enum_tcp_msg_type.hello
                    cls_binder.dialog_manager.show_alert(Nothing, e_msg.param1.ToString & " connecté", 5)
                Case enum_tcp_msg_type.goodbye
                    ' On the server, removes every binding held for that IP so no further updates
                    ' go there.
                    If mode.value = "server" Then
                        cls_binder.dialog_manager.show_alert(Nothing, "Déconnexion de " & e_msg.param1.ToString, 5)
                        bindings_server.remove_items_for_ip(e_msg.from)
                    Else
                        cls_binder.dialog_manager.show_alert(Nothing, "Déconnexion du serveur " & e_msg.from, 5)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Port prefs are converted to Integer on assignment.
    ''' </summary>
    Private Sub load_pref()
        client_port.value = pref.get_param("client_port")
        server_port.value = pref.get_param("server_port")
        mode.value = pref.get_param("mode")
        server_ip.value = pref.get_param("server_ip")
        network_name.value = pref.get_param("network_name")
        msg_format.value = pref.get_param("msg_format")
    End Sub

    ''' <summary>
    ''' Writes all six values and saves the file; every change handler calls this.
    ''' </summary>
    Private Sub save_pref()
        pref.set_param("client_port", client_port.value.ToString)
        pref.set_param("server_port", server_port.value.ToString)
        pref.set_param("mode", mode.value)
        pref.set_param("server_ip", server_ip.value)
        pref.set_param("network_name", network_name.value)
        pref.set_param("msg_format", msg_format.value)
        pref.save()
    End Sub

    Public Overrides Sub Dispose()
        If mode.value = "client" Then
            cls_log.log(cls_log.enum_log_criticity.info, "Envoi du msg goodbye au serveur (" & server_ip.value & ")")
            Dim msg As New cls_tcp_message
            msg.from = cls_computer.current_ip
            msg.to = server_ip.value
            msg.msg_type = enum_tcp_msg_type.goodbye
            msg.param1 = network_name.value
            msg.param2 = ""
            obj_communication.send_msg(msg)
        End If
        save_pref()
        obj_communication.Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Saves first, then sets the role; "aucun" disconnects, while client or server resets the
    ''' communicator under its new role.
    ''' </summary>
    Private Sub mode_evt_value_has_changed() Handles mode.evt_value_has_changed
        If Not IsNothing(obj_communication) Then
            save_pref()
            obj_communication.is_server = (mode.value = "server")
            Select Case mode.value.ToLower
                Case "aucun"
                    obj_communication.disconnect()
                Case "client"
                    obj_communication.reset()
                Case "server"
                    obj_communication.reset()
            End Select
        End If
    End Sub

    Private Sub client_port_evt_value_has_changed() Handles client_port.evt_value_has_changed
        If Not IsNothing(obj_communication) Then
            ' Port is stored before reset so the reset uses it; in "aucun" mode it is only stored.
            obj_communication.client_port = client_port.value
            save_pref()
            If mode.value.ToLower <> "aucun" Then obj_communication.reset()
        End If
    End Sub

    Private Sub server_port_evt_value_has_changed() Handles server_port.evt_value_has_changed
        If Not IsNothing(obj_communication) Then
            obj_communication.server_port = server_port.value
            save_pref()
            If mode.value.ToLower <> "aucun" Then obj_communication.reset()
        End If
    End Sub

    Private Sub server_ip_evt_value_has_changed() Handles server_ip.evt_value_has_changed
        If Not IsNothing(obj_communication) Then save_pref()
    End Sub

    Private Sub network_name_evt_value_has_changed() Handles network_name.evt_value_has_changed
        If Not IsNothing(obj_communication) Then save_pref()
    End Sub

    Private Sub msg_format_evt_value_has_changed() Handles msg_format.evt_value_has_changed
        If Not IsNothing(obj_communication) Then
            ' Writes a shared field, so it affects every communicator; anything but exactly "xml",
            ' for example "XML", selects binary.
            Select Case msg_format.value
                Case "xml"
                    DrariNor.cls_tcp_communicator.msg_format = DrariNor.enum_msg_format.xml
                Case Else
                    DrariNor.cls_tcp_communicator.msg_format = DrariNor.enum_msg_format.binary
            End Select
            save_pref()
        End If
    End Sub

    ''' <summary>
    ''' Parameter format is "name|value": "f|1" sends name "f" with param "1". "f" alone sends an
    ''' empty param, and "a|b|c" keeps "a" and "b". An empty name such as "|x" sends nothing.
    ''' </summary>
    Public Sub server_execute(ByVal e_param As Object, ByVal e_param2 As Object)
        If server_ip.value = "" Then
            cls_binder.dialog_manager.show_info("L'adresse IP du serveur n'est pas spécifiée !")
        Else
            Dim method_name As String = ""
            Dim method_param As String = ""

            If e_param.ToString.IndexOf("|") > -1 Then
                Dim tbl() As String = e_param.ToString.Split("|"c)
                method_name = tbl(0)
                method_param = tbl(1)
            Else
                method_name = e_param.ToString
            End If

            If method_name.Length = 0 Then Exit Sub
            Dim msg As New cls_tcp_message
            msg.from = cls_computer.current_ip
            msg.to = server_ip.value
            msg.msg_type = enum_tcp_msg_type.execute_function
            msg.param1 = method_name
            msg.param2 = method_param
            obj_communication.send_msg(msg)
        End If
    End Sub

    ''' <summary>
    ''' Client side: the server answers with value_has_changes messages routed through
    ''' bindings_client.
    ''' </summary>
    Public Sub add_server_property_handler(ByVal e_property_name As String, ByRef e_target As i_bindable_target)
        Dim msg As New cls_tcp_message
        msg.from = cls_computer.current_ip
        msg.to = server_ip.value
        msg.msg_type = enum_tcp_msg_type.bind_to_property
        msg.param1 = e_property_name
        msg.param2 = e_target.get_bind_parameters
        ' Bound before sending, as the server's first value may come back before send_msg returns.
        bindings_client.add(e_property_name, e_target)
        obj_communication.send_msg(msg)
    End Sub

    ''' <summary>
    ''' Created on first read with an empty module directory and prefs under the startup path; the
    ''' setter can replace it.
    ''' </summary>
    Private Shared _instance As communication_module
    Public Shared Property instance() As communication_module
        Get
            If IsNothing(_instance) Then
                _instance = New communication_module("", Application.StartupPath & "\pref\communication_module\")
            End If
            Return _instance
        End Get
        Set(ByVal value As communication_module)
            _instance = value
        End Set
    End Property

    ''' <summary>
    ''' Sends one request per bound property, using only the first target's bind parameters, so each
    ''' binding must hold at least one target.
    ''' </summary>
    Private Sub rebind_properties()
        For Each binding As cls_client_binding In bindings_client
            Dim msg As New cls_tcp_message
            msg.from = cls_computer.current_ip
            msg.to = server_ip.value
            msg.msg_type = enum_tcp_msg_type.bind_to_property
            msg.param1 = binding.property_name
            msg.param2 = binding.targets.Item(0).get_bind_parameters
            obj_communication.send_msg(msg)
        Next
    End Sub

    Private Sub obj_communication_evt_msg_successfully_send(ByVal e_msg As DrariNor.cls_tcp_message) Handles obj_communication.evt_msg_successfully_send
        ' Only a down-to-up change goes through the setter logic.
        If communication_impossible Then
            communication_impossible = False
        End If
    End Sub

    ''' <summary>
    ''' The server binds itself with empty parameters.
    ''' </summary>
    Public Function get_bind_parameters() As DomotixTools.col_sh_data Implements i_bindable_target.get_bind_parameters
        Return New col_sh_data()
    End Function

    Public Property h_sources() As col_source Implements i_bindable_target.h_sources
        Get
            Return Nothing
        End Get
        Set(ByVal Value As col_source)

        End Set
    End Property

    ''' <summary>
    ''' Called by cls_binder when a property this module is bound to changes on the server; sends
    ''' the new value to every client IP registered under that property name.
    ''' </summary>
    Public Sub update_my_information(ByVal e_property As String, ByRef e_value As Object) Implements i_bindable_target.update_my_information
        Dim binding As cls_server_binding = bindings_server.get_item_by_property_name(e_property)
        If Not IsNothing(binding) Then
            For i As Integer = 0 To binding.client_ip.Count - 1
                Dim msg As New cls_tcp_message
                msg.from = cls_computer.current_ip
                msg.to = binding.client_ip.Item(i).ToString
                msg.msg_type = enum_tcp_msg_type.value_has_changes
                msg.param1 = e_property
                msg.param2 = e_value
                obj_communication.send_msg(msg)

            Next
        End If
    End Sub

    Public ReadOnly Property target_id() As Integer Implements i_bindable_target.target_id
        Get
            Return -1
        End Get
    End Property

End Class
