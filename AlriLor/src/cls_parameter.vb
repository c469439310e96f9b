Imports ZalviVo
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods
Imports DomotixTools

''' <summary>
''' Module "parameter": the program's settings (skin, high priority, remote, animations, skin
''' mode) and the main window's place and full-screen state, kept in pref\parameter\.
''' </summary>
Public Class cls_parameter
    Inherits cls_module

    Public current_skin As cls_property_string
    Public is_launch_high_priority As cls_property_boolean
    Public current_remote As cls_property_string
    Public Shared enable_animations As cls_property_boolean
    Public Shared skin_mode As cls_property_boolean

    Public Sub New()
        MyBase.New("parameter", "", Application.StartupPath & "\pref\parameter\")
        pref.add_parameter("current_skin", "plain", cls_pref.enum_parameter_type.string, "Skin", "Skin affiché", False, "", "Tous")
        pref.add_parameter("is_launch_high_priority", "False", cls_pref.enum_parameter_type.boolean, "Priorité haute", "Lancer Domotix en priorité haute", True, "", "Tous")
        pref.add_parameter("current_remote", "keyboard", cls_pref.enum_parameter_type.list, "Télécommande", "Télécommande utilisée", True, "keyboard,mce,hauppauge,usbuirt", "Tous")
        pref.add_parameter("enable_animations", "True", cls_pref.enum_parameter_type.boolean, "Animations", "Activer les animations", True, "", "Tous")
        pref.add_parameter("skin_mode", "False", cls_pref.enum_parameter_type.boolean, "Mode skin", "Montrer le nom et le cadre des controles", True, "", "Tous")
        pref.add_parameter("window_bounds", "", cls_pref.enum_parameter_type.string, "Fenêtre", "Position de la fenêtre", False, "", "Tous")
        pref.add_parameter("is_fullscreen", "False", cls_pref.enum_parameter_type.boolean, "Plein écran", "Fenêtre en plein écran", False, "", "Tous")
        current_skin.value = pref.get_param("current_skin")
        is_launch_high_priority.value = CBool(pref.get_param("is_launch_high_priority"))
        current_remote.value = pref.get_param("current_remote")
        enable_animations.value = CBool(pref.get_param("enable_animations"))
        skin_mode.value = CBool(pref.get_param("skin_mode"))
        pref.save()
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        current_skin = New cls_property_string("current_skin", module_name)
        is_launch_high_priority = New cls_property_boolean("is_launch_high_priority", module_name)
        current_remote = New cls_property_string("current_remote", module_name)
        enable_animations = New cls_property_boolean("enable_animations", module_name)
        skin_mode = New cls_property_boolean("skin_mode", module_name)
        e_properties.add(current_skin)
        e_properties.add(is_launch_high_priority)
        e_properties.add(current_remote)
        e_properties.add(enable_animations)
        e_properties.add(skin_mode)
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        e_methods.add("toggle_high_priority", AddressOf toggle_high_priority, "Lancer ou non Domotix en priorité haute (au prochain démarrage)", "Aucun")
        e_methods.add("toggle_animations", AddressOf toggle_animations, "Activer ou non les animations", "Aucun")
        e_methods.add("toggle_skin_mode", AddressOf toggle_skin_mode, "Montrer ou non le cadre et le nom des controles", "Aucun")
        e_methods.add("select_remote", AddressOf select_remote, "Choisir la télécommande", "keyboard, mce, hauppauge ou usbuirt (vide: au choix de l'utilisateur)")
        e_methods.add("configure_remote", AddressOf configure_remote, "Configurer la télécommande", "Aucun")
    End Sub

    Public Sub toggle_high_priority(ByVal e_param As Object, ByVal e_param2 As Object)
        is_launch_high_priority.value = Not is_launch_high_priority.value
        save()
    End Sub

    Public Sub toggle_animations(ByVal e_param As Object, ByVal e_param2 As Object)
        enable_animations.value = Not enable_animations.value
        save()
    End Sub

    Public Sub toggle_skin_mode(ByVal e_param As Object, ByVal e_param2 As Object)
        skin_mode.value = Not skin_mode.value
        save()
        cls_navigator.current_screen.recreate_from_xml()
        cls_navigator.main_form.handler_current_screen_has_changed()
    End Sub

    ''' <summary>
    ''' Selects and starts the driver of the remote named, or of the one the user picks.
    ''' </summary>
    Public Sub select_remote(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_remotes As New ArrayList(New String() {"keyboard", "mce", "hauppauge", "usbuirt"})
        Dim l_remote As String = If(IsNothing(e_param), "", e_param.ToString)
        If l_remote = "" Then
            Dim l_index As Integer = cls_binder.dialog_manager.show_choice("Choisissez votre télécommande", l_remotes)
            If l_index < 0 Then Exit Sub
            l_remote = l_remotes(l_index).ToString
        End If
        current_remote.value = l_remote
        save()
        ZalviVo.cls_control.select_remote(l_remote)
    End Sub

    Public Sub configure_remote(ByVal e_param As Object, ByVal e_param2 As Object)
        MimeTec.cls_main_remote.configure()
    End Sub

    Private Sub save()
        pref.set_param("current_skin", current_skin.value)
        pref.set_param("is_launch_high_priority", is_launch_high_priority.value.ToString)
        pref.set_param("current_remote", current_remote.value)
        pref.set_param("enable_animations", enable_animations.value.ToString)
        pref.set_param("skin_mode", skin_mode.value.ToString)
        pref.save()
    End Sub

    ''' <summary>
    ''' Puts the window where it was left, full screen if it was.
    ''' </summary>
    Public Sub set_main_form_position(ByVal e_form As frm_main)
        Dim l_bounds As String() = pref.get_param("window_bounds").Split(";"c)
        ' The window opens at its designed size, or at the bounds kept (those of the window as
        ' shown): the form's font scaling (Mono's differs from 5,13) is not applied when it loads.
        e_form.AutoScale = False
        If l_bounds.Length = 4 Then
            e_form.Bounds = New Rectangle(CInt(l_bounds(0)), CInt(l_bounds(1)), CInt(l_bounds(2)), CInt(l_bounds(3)))
        End If
        If CBool(pref.get_param("is_fullscreen")) Then set_fullscreen_window(e_form)
    End Sub

    ''' <summary>
    ''' Keeps the window's place (as it is out of full screen) and its full-screen state.
    ''' </summary>
    Public Sub store_form_position(ByVal e_form As frm_main)
        If Not e_form.is_fullscreen AndAlso e_form.WindowState = FormWindowState.Normal Then
            pref.set_param("window_bounds", e_form.Left & ";" & e_form.Top & ";" & e_form.Width & ";" & e_form.Height)
        End If
        pref.set_param("is_fullscreen", e_form.is_fullscreen.ToString)
        save()
    End Sub

    ''' <summary>
    ''' Borderless, maximised and above the taskbar, which is hidden; the screen is laid out again.
    ''' </summary>
    Public Shared Sub set_fullscreen_window(ByVal e_form As frm_main)
        e_form.FormBorderStyle = FormBorderStyle.None
        e_form.WindowState = FormWindowState.Maximized
        e_form.TopMost = True
        e_form.is_fullscreen = True
        cls_taskbar.hide_taskbar()
        e_form.handler_current_screen_has_changed()
    End Sub
End Class
