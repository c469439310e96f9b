Imports System
Imports System.IO
Imports System.Reflection
Imports System.Xml

Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixEvent
Imports DomotixTools
Imports MimeTec

Partial Public Class cls_navigator
    Inherits cls_module

    Private Delegate Sub dlg_add_special_controls(ByRef e_form As Form)
    Private Delegate Sub dlg_remove_control(ByVal e_index As Integer)
    Private Delegate Sub dlg_resize_dialog_form(ByVal e_size As Size)
    Private Delegate Sub dlg_set_dialog_form_position(ByVal e_x As Integer, ByVal e_y As Integer)
    Private Delegate Sub dlg_dialog_operations()
    Private Delegate Sub dlg_call_function(ByVal e_function As cls_function, ByVal e_param As Object, ByVal e_param2 As Object)
    Private Delegate Sub dlg_show_osd(ByVal e_screen_name As String, ByVal e_delay As Integer)
    Private Delegate Sub dlg_hide_osd()

    Public Shared current_screen As cls_screen
    Public Shared current_dialog As cls_screen

    Public Shared _main_form As Form
    Public Shared dialog_form As Form
    Shared previous_screen As String

    Public Shared last_typed_char As cls_property_string
    Public Shared last_function_time As cls_property_string

    Private Shared handler As dlg_remove_control
    Private Shared handler_add_special_controls As dlg_add_special_controls
    Private Shared handler_dialog_operations As dlg_dialog_operations
    Private Shared handler_resize_dialog_form As dlg_resize_dialog_form
    Private Shared handler_set_dialog_form_position As dlg_set_dialog_form_position
    Private handler_show_osd As dlg_show_osd
    Private param_show_osd(1) As Object
    Private handler_hide_osd As dlg_hide_osd

    Public Shared Property main_form() As frm_main
        Get
            Return _main_form
        End Get

        Set(ByVal e_form As frm_main)
            _main_form = e_form
            ' Handlers are added on every assignment and never removed here, so the form should be
            ' assigned once.
            AddHandler _main_form.Activated, AddressOf main_form_activated
            AddHandler _main_form.Move, AddressOf main_form_move
        End Set
    End Property

    Public Shared Function get_active_screen() As cls_screen
        ' An open dialog takes precedence over the main screen for all navigation.
        If Not IsNothing(current_dialog) Then
            Return current_dialog
        Else
            Return current_screen
        End If
    End Function

    Private Shared screens As New col_screen
    Private Shared param(0) As Object
    Private Shared param_add_special_controls(0) As Object
    Public Shared locked_dialog As Boolean = False


    Public Shared Sub load_all_screens(ByVal e_xml_directory As String)
        Dim f As String
        Dim folder As String
        Dim loaded_screen As cls_screen
        ' Files are matched on a case-sensitive ".xml" ending, then subfolders are loaded
        ' recursively.
        For Each f In Directory.GetFiles(e_xml_directory)
            If f.EndsWith(".xml") Then
                loaded_screen = load_one_screen(f)
                If Not IsNothing(loaded_screen) Then
                    screens.add(loaded_screen)
                End If
            End If
        Next
        For Each folder In Directory.GetDirectories(e_xml_directory)
            load_all_screens(folder)
        Next
    End Sub

    Private Shared Function load_one_screen(ByVal e_path As String) As cls_screen
        Dim xml As New XmlDocument
        ' With no resolver, external resources referenced by the file, such as DTDs or entities,
        ' are not fetched.
        xml.XmlResolver = Nothing
        Try
            xml.Load(e_path)
            ' A file becomes a screen only when its root has a "type" attribute whose value is not
            ' "include". Files with no type attribute, and include files, return Nothing without
            ' any log entry. A screen root without a "name" attribute throws, and that is logged
            ' as an invalid skin file.
            If Not IsNothing(xml.DocumentElement.Attributes("type")) AndAlso xml.DocumentElement.Attributes("type").Value <> "include" Then
                load_one_screen = New cls_screen(e_path)
                load_one_screen.name = xml.DocumentElement.Attributes("name").Value
                If Not IsNothing(xml.DocumentElement.Attributes("public_name")) Then
                    load_one_screen.public_name = xml.DocumentElement.Attributes("public_name").Value
                End If
                If Not IsNothing(xml.DocumentElement.Attributes("show_loading")) Then
                    load_one_screen.show_loading = (xml.DocumentElement.Attributes("show_loading").Value = "1")
                End If
            End If
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Le fichier " & e_path & " n'est pas un fichier skin valide")
            Return Nothing
        End Try
    End Function

    Public Shared Function get_screen_by_name(ByVal e_name As String) As cls_screen
        Dim s As cls_screen = screens.get_item_by_name(e_name)
        If Not IsNothing(s) Then
            ' Screens are registered with their path only. The XML is parsed into controls the
            ' first time the screen is requested.
            If Not s.is_load Then
                s.recreate_from_xml()
            End If
        End If
        Return s
    End Function

    Public Shared Function get_screen_by_name_without_loading(ByVal e_name As String) As cls_screen
        Dim s As cls_screen = screens.get_item_by_name(e_name)
        Return s
    End Function

    Public Shared Event evt_current_screen_has_changed()

    Private Shared Sub center_dialog()
        ' "/" produces a Double, which is rounded when it is stored into the Integer position.
        ' Example: main width 800 and dialog width 301 give 499 / 2 = 249.5, so Left becomes
        ' main_form.Left + 250.
        dialog_form.Left = main_form.Left + ((main_form.Width - dialog_form.Width) / 2)
        dialog_form.Top = main_form.Top + ((main_form.Height - dialog_form.Height) / 2)
    End Sub

    Private Shared Sub set_dialog_form_size(ByVal e_size As Size)
        dialog_form.Size = e_size
    End Sub

    Private Shared Sub set_dialog_form_position(ByVal e_x As Integer, ByVal e_y As Integer)
        dialog_form.Left = main_form.Left + e_x
        dialog_form.Top = main_form.Top + e_y
    End Sub

    Public Sub New()
        MyBase.New("navigator", "", "")
        dialog_form = New frm_dialog()
        cls_main_remote.add_action_received_handler("1", AddressOf command_received)
        AddHandler cls_main_remote.evt_char_typed, AddressOf handler_char_typed
        AddHandler cls_binder.evt_event_raised, AddressOf handler_module_event
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        e_methods.add("create_catalog", AddressOf Me.create_catalog, "Générer le catalogues des objets de présentation de Domotix pour le générateur de Skin", _
              "nom de l'écran")

        e_methods.add("show_screen", AddressOf Me.show_screen, "Afficher un écran", _
                      "nom de l'écran")
        e_methods.add("load_screen", AddressOf Me.load_screen, "Charge un écran en mémoire", _
                      "nom de l'écran")
        e_methods.add("close_dialog", AddressOf Me.close_dialog, "ferme le dialogue courant", _
                      "Aucun")
        e_methods.add("open_dialog", AddressOf Me.open_dialog, "ouvrir un dialogue", _
                                  " nom du dialogue")


        e_methods.add("select_previous_control", AddressOf Me.select_previous_control, "Sélectionner le control précédent", _
                      "Aucun")
        e_methods.add("select_next_control", AddressOf Me.select_next_control, "sélectionner le control suivant", _
                      "Aucun")
        e_methods.add("select_upper_control", AddressOf Me.select_upper_control, "sélectionner le control au dessus", _
                      "Aucun")
        e_methods.add("select_down_control", AddressOf Me.select_down_control, "sélectionner le control en dessous", _
                      "Aucun")
        e_methods.add("select_left_control", AddressOf Me.select_left_control, "sélectionner le control a gauche", _
                      "Aucun")
        e_methods.add("select_right_control", AddressOf Me.select_right_control, "sélectionner le control a droite", _
                      "Aucun")
        e_methods.add("current_control_validate", AddressOf Me.current_control_validate, "valider un control (déclenche les fonctions associées", _
                      "Aucun")
        e_methods.add("current_control_do_option", AddressOf Me.current_control_do_option, "Afficher les options relatives à un control", _
                      "Aucun")
        e_methods.add("current_control_do_number", AddressOf Me.current_control_do_number, "simuler un nombre sur un control (par exemple, dans le listview, sélectionne le premier élément correspondant à une lettre", _
                      "nombre (0 à 9)")

        e_methods.add("do_down", AddressOf Me.do_down, "Fleche bas", _
                      "Aucun")
        e_methods.add("do_left", AddressOf Me.do_left, "fleche gauche", _
                      "Aucun")
        e_methods.add("do_right", AddressOf Me.do_right, "fleche droite", _
                      "Aucun")
        e_methods.add("do_up", AddressOf Me.do_up, "fleche haut", _
                      "Aucun")


        e_methods.add("show_previous_screen", AddressOf Me.show_previous_screen, "retourner à l'écran précédent", _
                      "Aucun")

        e_methods.add("hide_domotix", AddressOf Me.hide_domotix, "masquer domotix", _
                      "Aucun")
        e_methods.add("restore_domotix", AddressOf Me.restore_domotix, "réafficher domotix", _
                      "Aucun")
        e_methods.add("quit_domotix", AddressOf Me.quit_domotix, "quitter domotix", _
                      "Aucun")
        e_methods.add("restart_domotix", AddressOf Me.restart_domotix, "redémarrer domotix", _
                      "Aucun")

        e_methods.add("show_osd", AddressOf Me.show_osd, "afficher un ecran en osd avec fermeture au bout de x secondes", _
                      "Nom de l'écran a dessiner dans l'osd ; nombre de seconde pendant lesquels l'osd doit rester visible")
        e_methods.add("hide_osd", AddressOf Me.hide_osd, "Masquer l'osd", _
                      "aucun")
        e_methods.add("check_all_screens", AddressOf Me.check_all_screens, "Vérifie que tous les fichiers xml des écrans sont corrects", _
                      "aucun")
        e_methods.add("execute_param", AddressOf Me.execute_param, "Execute la fonction passée en parametre", _
                                      "nom de la fonction à executer")

        e_methods.add("auto_navigate_down", AddressOf auto_navigate_down, "Navigation automatique: bas", _
                      "Aucun")
        e_methods.add("auto_navigate_up", AddressOf auto_navigate_up, "Navigation automatique: haut", _
                      "Aucun")
        e_methods.add("auto_navigate_left", AddressOf auto_navigate_left, "Navigation automatique: gauche", _
                      "Aucun")
        e_methods.add("auto_navigate_right", AddressOf auto_navigate_right, "Navigation automatique: droite", _
                      "Aucun")

        e_methods.add("select_control_by_index", AddressOf Me.select_control_by_index, "permet de sélectionne un control par son index dans l'écran courant", _
                      "Index du control a sélectionner")
        e_methods.add("select_control_by_name", AddressOf Me.select_control_by_name, "permet de sélectionne un control par son nom", _
                      "nom du control")

        e_methods.add("send_command", AddressOf Me.send_command, "Simuler une commande", _
                      "nom de la commande")

        e_methods.add("reset_idletime", AddressOf reset_idletime, "Reset le temps d'inactivité", _
                      "Aucun")

        e_methods.add("play_transitions", AddressOf Me.play_transitions, "Jouer plusieurs transitions de l'écran courant", _
                      "nom des transitions séparées par des virgules")
        e_methods.add("play_transitions_reverse", AddressOf Me.play_transitions_reverse, "Jouer plusieurs transitions à l'envers", _
                      "nom des transitions séparées par des virgules")

    End Sub

    Public Sub create_catalog(ByVal e_param As Object, ByVal e_param2 As Object)
        cls_controls_catalog.create_catalog(Application.StartupPath & "\catalog_presentation.xml")
    End Sub

    Public Sub show_previous_screen(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Nothing is done while previous_screen is Nothing or empty, since VB compares Nothing as
        ' "".
        If previous_screen <> "" Then
            activate_screen(previous_screen)
        End If
    End Sub

    Public Sub show_screen(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Screen changes are ignored while a dialog is visible, and so are non-string parameters.
        If dialog_form.Visible Then Exit Sub
        If TypeOf e_param Is String Then
            activate_screen(e_param.ToString())
        End If
    End Sub

    Public Sub play_transitions(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not cls_parameter.enable_animations.value Then Exit Sub
    End Sub

    Public Sub play_transitions_reverse(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not cls_parameter.enable_animations.value Then Exit Sub
    End Sub

    Public Sub load_screen(ByVal e_param As Object, ByVal e_param2 As Object)
        If TypeOf e_param Is String Then
            Dim s As cls_screen = screens.get_item_by_name(e_param.ToString())
            If Not IsNothing(s) Then
                If Not s.is_load Then
                    s.recreate_from_xml()
                End If
            End If
        End If
    End Sub


    Public Sub select_previous_control(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen().select_previous_control()
        End If
    End Sub

    Public Sub select_next_control(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen().select_next_control()
        End If
    End Sub

    Public Sub select_upper_control(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen().select_upper_control()
        End If
    End Sub

    Public Sub select_down_control(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen().select_down_control()
        End If
    End Sub

    Public Sub select_left_control(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen().select_left_control()
        End If
    End Sub

    Public Sub select_right_control(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen().select_right_control()
        End If
    End Sub

    Public Sub current_control_validate(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(get_active_screen()) Then Exit Sub
        If IsNothing(get_active_screen().controls.active_control) Then Exit Sub
        get_active_screen().controls.active_control.do_ok()
    End Sub

    Public Sub current_control_do_option(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(get_active_screen()) Then Exit Sub
        If IsNothing(get_active_screen().controls.active_control) Then Exit Sub
        get_active_screen().controls.active_control.do_option()
    End Sub

    Public Sub current_control_do_number(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(get_active_screen()) Then Exit Sub
        If IsNothing(get_active_screen().controls.active_control) Then Exit Sub
        ' The parameter is passed as the number, and the second argument is always Nothing.
        get_active_screen().controls.active_control.do_number(e_param, Nothing)
    End Sub


    Public Sub select_control_by_index(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(get_active_screen()) Then Exit Sub
        ' The parameter is converted with CType. A numeric string such as "3" works, and
        ' non-numeric text throws.
        get_active_screen().select_control_by_index(CType(e_param, Integer))
    End Sub

    Public Sub select_control_by_name(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(get_active_screen()) Then Exit Sub
        ' The parameter must not be Nothing, because ToString is called on it.
        get_active_screen().select_control_by_name(e_param.ToString())
    End Sub

    Public Sub send_command(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The command is handled exactly like one received from the remote.
        command_received(e_param.ToString())
    End Sub


    Public Sub do_up(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The active screen and its active control must exist. A vertical control handles up and
        ' down itself, and left and right move the selection. A horizontal control does the
        ' opposite.
        If get_active_screen.controls.active_control.selection_direction = cls_enumeration.enum_control_navigation_direction.vertical Then
            get_active_screen.controls.active_control.do_up()
        Else
            select_previous_control(e_param, Nothing)
        End If
    End Sub



    Public Sub do_down(ByVal e_param As Object, ByVal e_param2 As Object)
        If get_active_screen.controls.active_control.selection_direction = cls_enumeration.enum_control_navigation_direction.vertical Then
            get_active_screen.controls.active_control.do_down()
        Else
            select_next_control(e_param, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Here the mapping is reversed compared with do_up and do_down. Left on a vertical control
    ''' moves to the previous control.
    ''' </summary>
    Public Sub do_left(ByVal e_param As Object, ByVal e_param2 As Object)
        If get_active_screen.controls.active_control.selection_direction = cls_enumeration.enum_control_navigation_direction.vertical Then
            select_previous_control(e_param, Nothing)
        Else
            get_active_screen.controls.active_control.do_left()
        End If
    End Sub

    Public Sub do_right(ByVal e_param As Object, ByVal e_param2 As Object)
        If get_active_screen.controls.active_control.selection_direction = cls_enumeration.enum_control_navigation_direction.vertical Then
            select_next_control(e_param, Nothing)
        Else
            get_active_screen.controls.active_control.do_right()
        End If
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        last_typed_char = New cls_property_string("last_typed_char", module_name)
        e_properties.add(last_typed_char)

        last_function_time = New cls_property_string("last_function_time", module_name)
        ' The idle time counts from startup. reset_idletime needs this property, so
        ' declare_properties must run before any function executes.
        last_function_time.value = System.Environment.TickCount.ToString
        e_properties.add(last_function_time)
    End Sub

    Public Shared Sub bind_controls_to_screen_source(ByRef e_ctrl As i_bindable_target)
        Dim i As Integer
        If e_ctrl.h_sources.Count > 0 Then
            For i = 0 To e_ctrl.h_sources.Count - 1
                Dim source_module As String = ""
                ' Only sources whose first dot-separated segment is "screen" are bound here. A
                ' name without a dot gets an empty module and is skipped.
                If (e_ctrl.h_sources.item(i).name.IndexOf(".") > -1) Then source_module = e_ctrl.h_sources.item(i).name.Substring(0, e_ctrl.h_sources.item(i).name.IndexOf("."))
                If (source_module = "screen") Then
                    Dim screen_name, remainder, control_name As String
                    ' Example: "screen.home.btn1.text" gives screen_name = "home", control_name = "btn1"
                    ' and remainder = "text". Everything after the control name is passed to bind as the
                    ' property, dots included.
                    remainder = e_ctrl.h_sources.item(i).name.Substring(e_ctrl.h_sources.item(i).name.IndexOf(".") + 1)
                    'remainder doit contenir <screen_name>.<control_name>.property
                    screen_name = remainder.Substring(0, remainder.IndexOf("."))
                    ' The screen is looked up without loading it, so only controls that already
                    ' exist can be found.
                    Dim screen As cls_screen = screens.get_item_by_name(screen_name)
                    If Not IsNothing(screen) Then
                        remainder = remainder.Substring(remainder.IndexOf(".") + 1)
                        control_name = remainder.Substring(0, remainder.IndexOf("."))
                        Dim ctrl As cls_control = screen.controls.get_control_by_name(control_name)
                        If Not IsNothing(ctrl) Then
                            remainder = remainder.Substring(remainder.IndexOf(".") + 1)
                            ctrl.bind(remainder, e_ctrl)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    'exécute une fonction portée par une screen
    'screen.<screen_name>.<control_name>.function_name
    Public Shared Sub execute_screen_function(ByVal e_function As String, ByVal e_param As String, ByVal e_param2 As String)
        Dim split_character() As Char = {"."c}
        ' The name must have at least four dot-separated parts, since parameters(1) to
        ' parameters(3) are read. For "screen.home.list1.refresh", the screen is "home" and the
        ' control is "list1". The control still receives the full dotted name, not only the last
        ' part.
        Dim parameters() As String = e_function.Split(split_character)
        'parameters(0) contient screen, parameters(1) contient le nom du screen, parameters(2) contient le nom du control, 
        'parameters(3) contient le nom de la fonction
        Dim s As cls_screen
        Dim screen_name As String
        Dim ctrl As cls_control
        Dim ctrl_name As String
        screen_name = parameters(1)
        s = screens.get_item_by_name(screen_name)
        If IsNothing(s) Then
            cls_log.log(cls_log.enum_log_criticity.info, "Erreur: impossible de trouver le screen opur la fonction: " & e_function)
            Exit Sub
        End If
        ' The screen is built from its XML here, if needed, so that its controls exist before the
        ' lookup.
        If Not s.is_load Then
            s.recreate_from_xml()
        End If
        ctrl_name = parameters(2)
        ctrl = s.controls.get_control_by_name(ctrl_name)
        ' An unknown control is skipped silently, while an unknown screen is logged above.
        If IsNothing(ctrl) Then Exit Sub
        Dim function_name As String = parameters(3)
        ' Exceptions from the control are logged with their stack trace and not rethrown. So
        ' execute_functions goes on with the next function in the list.
        Try
            ctrl.execute_method(e_function, e_param, e_param2)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "=================================================================================" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & "=================================================================================")
        End Try
    End Sub

    Public Sub hide_domotix(ByVal e_param As Object, ByVal e_param2 As Object)
        main_form.WindowState = FormWindowState.Minimized
    End Sub

    Public Sub restore_domotix(ByVal e_param As Object, ByVal e_param2 As Object)
        main_form.WindowState = FormWindowState.Normal
    End Sub

    Public Sub quit_domotix(ByVal e_param As Object, ByVal e_param2 As Object)
        main_form.Close()
    End Sub

    Public Sub restart_domotix(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The main form is closed first. Shell starts the restarter without waiting for it. If the
        ' restarter file is absent, the application only closes.
        If cls_binder.allow_to_quit() Then
            main_form.Close()
            Dim restarter As String = Application.StartupPath & "\DomotixRestarter.exe"
            If File.Exists(restarter) Then
                Shell(restarter & " " & Process.GetCurrentProcess.Id)
            End If
        End If
    End Sub

    Public Shared Sub main_form_activated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' And evaluates both sides, so dialog_form is read even when no dialog is open. It is
        ' created in New, which must run before the main form is activated.
        If Not IsNothing(current_dialog) And dialog_form.Visible Then
            dialog_form.Focus()
        End If
    End Sub

    Public Shared Sub main_form_move(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not IsNothing(current_dialog) Then
            dialog_form.Size = current_dialog.size
            ' A dialog whose left and top formulas are both "0" is centred. Otherwise the formulas
            ' are evaluated against the main form's height and then width, and the results are
            ' taken as offsets from its top-left corner.
            If current_dialog.formule_left = "0" And current_dialog.formule_top = "0" Then
                dialog_form.Left = main_form.Left + ((main_form.Width - dialog_form.Width) / 2)
                dialog_form.Top = main_form.Top + ((main_form.Height - dialog_form.Height) / 2)
            Else
                ' The position is recomputed on every move, so the dialog follows the main window.
                current_dialog.position.X = cls_calc.compute(current_dialog.formule_left, main_form.Height, main_form.Width)
                current_dialog.position.Y = cls_calc.compute(current_dialog.formule_top, main_form.Height, main_form.Width)
                dialog_form.Left = main_form.Left + current_dialog.position.X
                dialog_form.Top = main_form.Top + current_dialog.position.Y
            End If
        End If
    End Sub

    Private Shared Sub command_received(ByVal e_action As String)
        ' Commands go to the open dialog first. With no dialog, current_screen must already be
        ' set, because it is used without a check.
        If Not IsNothing(current_dialog) Then
            current_dialog.execute_command(e_action.ToString)
        Else
            current_screen.execute_command(e_action.ToString)
        End If
    End Sub

    Private Shared Sub handler_char_typed(ByVal e_char As Char)
        last_typed_char.value = e_char
    End Sub

    Public Sub check_all_screens(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Every screen is reparsed, whether it was already loaded or not.
        For Each s As cls_screen In screens
            s.recreate_from_xml()
        Next
        cls_binder.dialog_manager.show_info(cls_translation.get_translation("presentation", "screen_checking_ended"))
    End Sub

    Public Shared Sub execute_screen_event(ByVal e_event_name As String, ByRef e_screen As cls_screen)
        ' A screen without an event of this name does nothing.
        Dim ev As cls_screen_event = e_screen.events.get_item_by_name(e_event_name)
        If Not IsNothing(ev) Then
            execute_functions(ev.functions)
        End If
    End Sub

    Private Shared module_events As New col_screen_event

    Public Shared Sub handler_module_event(ByVal e_event As cls_event, ByVal e_param As Object)
        Dim module_event As cls_screen_event
        ' The lookup key is "<module>.<code>". It must match an event name read by
        ' load_events_file, for example "sensor.open". Events with no matching entry are ignored.
        Dim screen_event_key As String = e_event.[module] & "." & e_event.code
        module_event = module_events.get_item_by_name(screen_event_key)
        If Not IsNothing(module_event) Then
            Dim f As cls_function
            For Each f In module_event.functions
                If f.conditions.condition_is_satisfied Then
                    Dim param_value As String
                    ' The placeholder "{param}" is replaced by the text of the event's own
                    ' parameter. In that case e_param must not be Nothing. Any other parameter
                    ' value is used as written.
                    If f.get_param_value() = "{param}" Then
                        param_value = e_param.ToString()
                    Else
                        param_value = f.get_param_value()
                    End If
                    ' Invoke runs execute_function on the thread that owns main_form and blocks
                    ' until it returns. So this thread does not overwrite the shared
                    ' param_call_function array before the call has read it. Before main_form
                    ' has a window handle, the function runs directly on this thread.
                    param_call_function(0) = f
                    param_call_function(1) = param_value
                    param_call_function(2) = Nothing
                    handler_call_function = New dlg_call_function(AddressOf execute_function)
                    If main_form.InvokeRequired Then
                        main_form.Invoke(handler_call_function, param_call_function)
                    Else
                        execute_function(f, param_value, Nothing)
                    End If
                End If
            Next
        End If
    End Sub

    Public Shared Sub load_events_file(ByVal e_path As String)
        Dim xml As New XmlDocument()
        xml.XmlResolver = Nothing
        Try
            ' If loading fails, DocumentElement stays Nothing. The loop below then fails too and
            ' logs a second message, and no events are added.
            xml.Load(e_path)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de charger le fichier des events: " & ex.Message)
        End Try
        Try
            For Each n As XmlNode In xml.DocumentElement.ChildNodes
                If n.Name.ToLower() = "event" Then
                    Dim e As New cls_screen_event()
                    ' The event name is taken from the first attribute, whatever that attribute is
                    ' called. Every child node becomes one function of the event.
                    e.name = n.Attributes.Item(0).Value
                    For Each c As XmlNode In n.ChildNodes
                        Dim f As cls_function = cls_function.create_from_node(c, "")
                        ' Functions from the events file are all marked as validate functions.
                        f.[event] = cls_enumeration.enum_function_event.validate
                        e.functions.add(f)
                    Next
                    module_events.add(e)
                End If
            Next
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de parcourir le fichier des events: " & ex.Message)
        End Try
    End Sub


    Public Shared Sub auto_navigate_left(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen.auto_navigate_left()
        End If
    End Sub

    Public Shared Sub auto_navigate_right(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen.auto_navigate_right()
        End If
    End Sub

    Public Shared Sub auto_navigate_up(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen.auto_navigate_up()
        End If
    End Sub

    Public Shared Sub auto_navigate_down(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(get_active_screen()) Then
            get_active_screen.auto_navigate_down()
        End If
    End Sub

    Shared param_call_function(2) As Object
    Private Shared handler_call_function As dlg_call_function
    Public Shared Sub execute_functions(ByVal e_functions As col_function, Optional ByVal e_param As Object = Nothing)
        Dim i As Integer
        For i = 0 To e_functions.Count - 1
            ' Conditions are evaluated just before each function runs. So a function can change
            ' the outcome for the ones after it in the list.
            If e_functions.Item(i).conditions.condition_is_satisfied Then
                execute_function(e_functions.Item(i), e_param, Nothing)
            End If
        Next
    End Sub


    Public Shared Sub execute_function(ByVal e_function As cls_function, Optional ByVal e_param As Object = Nothing, Optional ByVal e_param2 As Object = Nothing)
        ' e_param2 defaults to the function's second parameter, "" without one, so that ToString
        ' below can be called on it.
        If IsNothing(e_param2) Then e_param2 = e_function.param2_formule
        ' Names starting with "screen." go to a screen control, and all others go to the binder. A
        ' non-Nothing e_param takes the place of the function's own parameter formula.
        If e_function.name.StartsWith("screen.") Then
            If IsNothing(e_param) Then
                execute_screen_function(e_function.name, e_function.get_param_value(), e_param2.ToString())
            Else
                execute_screen_function(e_function.name, e_param.ToString(), e_param2.ToString())
            End If
        Else
            If IsNothing(e_param) Then
                cls_binder.execute(e_function.name, e_function.get_param_value(), e_param2)
            Else
                cls_binder.execute(e_function.name, e_param, e_param2)
            End If
        End If
        ' Every function executed through here restarts the idle timer.
        reset_idletime(Nothing, Nothing)
    End Sub

    Public Shared Sub reset_idletime(ByVal e_param As Object, ByVal e_param2 As Object)
        ' TickCount counts milliseconds since system start and wraps to a negative value after
        ' about 24.9 days. It is stored as text in a property.
        last_function_time.value = System.Environment.TickCount.ToString
    End Sub

    Public Sub execute_param(ByVal e_function As Object, ByVal e_param2 As Object)
        Dim function_list As String = e_function.ToString()
        Dim i As Integer
        Dim split_char() As Char = {"|"c}
        ' The format is "name@param|name@param". For example, "a.b@1|c.d" runs a.b with formula
        ' "1" and then c.d with an empty formula. An entry with more than one "@" also gets an
        ' empty formula.
        Dim entries() As String = function_list.Split(split_char)
        For i = 0 To entries.Length - 1
            Dim entry As String = entries(i)
            Dim split_func() As Char = {"@"c}
            Dim parts() As String = entry.Split(split_func)
            Dim f As New cls_function()
            f.name = parts(0)
            If parts.Length = 2 Then
                f.param_formule = parts(1)
            Else
                f.param_formule = ""
            End If
            execute_function(f)
        Next
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        cls_log.log(cls_log.enum_log_criticity.info, "Nettoyage des ressources utilisées par le skin.")
        Dim s As cls_screen
        ' Screens are disposed after the base module, whether or not they were ever loaded.
        For Each s In screens
            s.Dispose()
        Next
    End Sub

End Class
