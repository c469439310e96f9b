''' <summary>
''' Drives components over HTTP: each class reads URLs from the component manager's per-component
''' data and passes them to call_url in the abstract base, which issues the request through the
''' shared HTTP helper. The action class sends one "url" for every button. The lamp sends separate
''' on and off URLs, keeps its own on/off state in the "level" entry, writes it after each request
''' and toggles from it on ok. The store class reuses the lamp unchanged apart from nature and type
''' label. Nothing is read back from the device, so the stored level reflects the last command sent.
''' </summary>
Public Class cls_comp_web_action : Inherits cls_component_web_base

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Sub do_on()

        MyBase.do_on()
        ' On, off and ok all request the same URL after the base handler runs.
        call_url(obj_component_manager.get_component_data(Me, "url"))

    End Sub

    Public Overrides Sub do_off()

        MyBase.do_off()
        call_url(obj_component_manager.get_component_data(Me, "url"))

    End Sub

    Public Overrides Sub do_ok()

        MyBase.do_ok()
        call_url(obj_component_manager.get_component_data(Me, "url"))

    End Sub

    Public Overrides Function get_nature() As cls_component_base.enum_component_nature

        Return enum_component_nature.action

    End Function

    Public Overrides Function dimmer_management() As Boolean
        Return False
    End Function

    Public Overrides Function get_type() As String
        Return "WEB ACTION"
    End Function

    Public Overrides Function configure_component() As Boolean

        Dim txt_res As String

        txt_res = ZalviVo.cls_binder.dialog_manager.show_keyboard("Url", obj_component_manager.get_component_data(Me, "url"))
        ' Empty input leaves the stored URL unchanged and the function returns its default False.
        If txt_res <> "" Then
            obj_component_manager.set_component_data(Me, "url", txt_res)
            configure_component = True
        End If

    End Function

    Public Overrides Function get_state() As Integer

        ' A one-shot action tracks no state, so it reports 0.
        Return 0

    End Function

End Class

Public Class cls_comp_web_lamp : Inherits cls_component_web_base

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Sub do_on()

        MyBase.do_on()
        call_url(obj_component_manager.get_component_data(Me, "url_on"))
        ' The level is written after the request is issued, so it records the last command sent;
        ' do_ok and get_state read it back.
        obj_component_manager.set_component_data(Me, "level", "1")

    End Sub

    Public Overrides Sub do_off()

        MyBase.do_off()
        call_url(obj_component_manager.get_component_data(Me, "url_off"))
        obj_component_manager.set_component_data(Me, "level", "0")

    End Sub

    Public Overrides Sub do_ok()

        MyBase.do_ok()
        ' Toggles from the stored level: "1" turns off, and any other value, including an empty
        ' entry, turns on. Because do_off and do_on call their own base handlers, the base do_ok
        ' runs first and then the base do_off or do_on.
        If obj_component_manager.get_component_data(Me, "level") = "1" Then
            do_off()
        Else
            do_on()
        End If

    End Sub

    Public Overrides Function get_nature() As cls_component_base.enum_component_nature

        Return enum_component_nature.light

    End Function

    Public Overrides Function dimmer_management() As Boolean
        Return False
    End Function

    Public Overrides Function get_type() As String
        Return "WEB LAMP"
    End Function

    Public Overrides Function configure_component() As Boolean

        Dim txt_res As String

        ' Both prompts are always shown, and the result is True when at least one answer was
        ' non-empty. For example, a new ON URL with an empty OFF answer returns True and keeps the
        ' old OFF URL.
        txt_res = ZalviVo.cls_binder.dialog_manager.show_keyboard("Url ON", obj_component_manager.get_component_data(Me, "url_on"))
        If txt_res <> "" Then
            obj_component_manager.set_component_data(Me, "url_on", txt_res)
            configure_component = True
        End If

        txt_res = ZalviVo.cls_binder.dialog_manager.show_keyboard("Url OFF", obj_component_manager.get_component_data(Me, "url_off"))
        If txt_res <> "" Then
            obj_component_manager.set_component_data(Me, "url_off", txt_res)
            configure_component = True
        End If

    End Function

    Public Overrides Function get_state() As Integer

        Dim txt_val As String

        txt_val = obj_component_manager.get_component_data(Me, "level")
        ' This class writes only "0" or "1". A non-numeric or empty entry, for example before the
        ' first command, reports 0.
        If IsNumeric(txt_val) Then
            Return CInt(txt_val)
        Else
            Return 0
        End If

    End Function

End Class

''' <summary>
''' Shares the lamp's URL pair, stored level and toggle; only nature and type label differ.
''' </summary>
Public Class cls_comp_web_store : Inherits cls_comp_web_lamp

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Public Overrides Function get_nature() As cls_component_base.enum_component_nature

        Return enum_component_nature.store

    End Function

    Public Overrides Function dimmer_management() As Boolean
        Return False
    End Function

    Public Overrides Function get_type() As String
        Return "WEB STORE"
    End Function

End Class

Public MustInherit Class cls_component_web_base : Inherits cls_component_base

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        MyBase.New(e_num, e_name, e_room)
    End Sub

    Protected Sub call_url(ByVal e_url As String)

        ' The value returned by get_url, if any, is discarded by Call.
        Call DomotixTools.cls_http.instance.get_url(e_url)

    End Sub

End Class
