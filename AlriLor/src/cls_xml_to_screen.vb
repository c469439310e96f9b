Option Strict On
Imports System.Xml
Public Class cls_xml_to_screen
    ''' <summary>
    ''' Loads a skin file into e_screen. It calls itself for includes, so included controls,
    ''' commands and events merge into the same screen. A validation or load failure marks the
    ''' screen corrupted and leaves it unchanged. Any file that completes resets is_corrupted, so
    ''' the last file to finish decides the flag.
    ''' </summary>
    Public Shared Sub create_screen_from_xml(ByVal e_xml_path As String, ByRef e_screen As cls_screen)
        If Not cls_xml_validation.validate_document(e_xml_path) Then
            e_screen.is_corrupted = True
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Le fichier xml " & e_xml_path & " n'est pas bien formé: " & vbNewLine & cls_xml_validation.error_text)
            Exit Sub
        End If
        Dim t_xml_doc As System.Xml.XmlDocument
        Dim t_screen_node As XmlNode
        t_xml_doc = New System.Xml.XmlDocument()
        Try
            t_xml_doc.Load(e_xml_path)
        Catch ex As Exception
            e_screen.is_corrupted = True
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Impossible de charger le skin " & e_xml_path & ":" & vbNewLine & ex.Message)
            Exit Sub
        End Try

        Dim t_dir As String
        ' Text before the last backslash, so "C:\skin\main.xml" gives "C:\skin". A path without a
        ' backslash makes Substring throw. Includes and function resources resolve against this
        ' directory.
        t_dir = e_xml_path.Substring(0, e_xml_path.LastIndexOf("\"))
        Dim include, command_node As XmlNode
        Dim cmd As cls_command
        Dim comm As XmlNode
        Dim cmd_from_screen As cls_command
        Dim fct As XmlNode


        Dim event_from_screen As cls_screen_event
        Dim event_node, n_event As XmlNode

        ' The type attribute is required. "include" and unknown values leave screen_type as it
        ' was.
        Select Case t_xml_doc.DocumentElement.Attributes("type").Value
            Case "normal"
                e_screen.screen_type = cls_enumeration.enum_screen_type.normal
            Case "include"
            Case "alert"
                e_screen.screen_type = cls_enumeration.enum_screen_type.alert
            Case "dialog"
                e_screen.screen_type = cls_enumeration.enum_screen_type.dialog
        End Select

        ' Include files never set the name or geometry. Opacity and hide_from_history below are
        ' read from every file, so the last one parsed wins.
        If t_xml_doc.DocumentElement.Attributes("type").Value <> "include" Then
            If Not IsNothing(t_xml_doc.DocumentElement.Attributes("name")) Then
                e_screen.name = t_xml_doc.DocumentElement.Attributes("name").Value
            End If
            If Not IsNothing(t_xml_doc.DocumentElement.Attributes("top")) Then
                e_screen.formule_top = t_xml_doc.DocumentElement.Attributes("top").Value
            End If
            If Not IsNothing(t_xml_doc.DocumentElement.Attributes("left")) Then
                e_screen.formule_left = t_xml_doc.DocumentElement.Attributes("left").Value
            End If
            If Not IsNothing(t_xml_doc.DocumentElement.Attributes("width")) Then
                e_screen.formule_width = t_xml_doc.DocumentElement.Attributes("width").Value
            End If
            If Not IsNothing(t_xml_doc.DocumentElement.Attributes("height")) Then
                e_screen.formule_height = t_xml_doc.DocumentElement.Attributes("height").Value
            End If
        End If

        If Not IsNothing(t_xml_doc.DocumentElement.Attributes("opacity")) Then
            e_screen.opacity = CInt(t_xml_doc.DocumentElement.Attributes("opacity").Value)
        End If
        If Not IsNothing(t_xml_doc.DocumentElement.Attributes("hide_from_history")) Then
            ' Only "1" means true.
            e_screen.hide_from_history = (t_xml_doc.DocumentElement.Attributes("hide_from_history").Value = "1")
        End If


        ' Children are handled in document order, so a commands block after an includes block
        ' overrides commands of the same name from the included file.
        For Each t_screen_node In t_xml_doc.DocumentElement.ChildNodes
            Select Case t_screen_node.Name.ToLower
                Case "includes"
                    'si on a des inclusion, on importe les controles
                    For Each include In t_screen_node.ChildNodes
                        If Not IsNothing(include.Attributes("value")) Then
                            create_screen_from_xml(t_dir & "\" & include.Attributes("value").Value, e_screen)
                        End If
                    Next
                Case "controls"
                    create_control_from_node(t_screen_node, e_screen.controls, t_dir, e_screen.name, e_screen)
                Case "commands"
                    'chaque node est une commande
                    For Each command_node In t_screen_node.ChildNodes
                        ' Commands without children are skipped, and the name attribute is
                        ' required. A name already present has its functions replaced rather than
                        ' added to.
                        If command_node.ChildNodes.Count > 0 Then
                            If Not e_screen.commands.does_command_exists(command_node.Attributes("name").Value) Then
                                cmd = New cls_command(command_node.Attributes("name").Value)
                                For Each comm In command_node.ChildNodes
                                    'on cree une fonction à partir de ce node
                                    cmd.functions.add(cls_function.create_from_node(comm, t_dir))
                                Next

                                e_screen.commands.add(cmd)
                            Else

                                cmd_from_screen = e_screen.commands.get_item_by_name(command_node.Attributes("name").Value)
                                cmd_from_screen.functions.Clear()
                                For Each fct In command_node.ChildNodes
                                    cmd_from_screen.functions.add(cls_function.create_from_node(fct, t_dir))
                                Next
                            End If
                        End If
                    Next

                Case "events"
                    For Each event_node In t_screen_node.ChildNodes
                        ' The event name comes from the first attribute, whatever it is called. An
                        ' existing event keeps its param unless one is given, and new functions
                        ' are appended to its list.
                        event_from_screen = e_screen.events.get_item_by_name(event_node.Attributes(0).Value)
                        If IsNothing(event_from_screen) Then
                            event_from_screen = New cls_screen_event
                        End If
                        event_from_screen.name = event_node.Attributes(0).Value
                        If Not IsNothing(event_node.Attributes("param")) Then
                            event_from_screen.param = event_node.Attributes("param").Value
                        End If
                        For Each n_event In event_node.ChildNodes
                            event_from_screen.functions.add(cls_function.create_from_node(n_event, t_dir))
                        Next
                        ' Events with no functions are not added.
                        If event_from_screen.functions.Count > 0 Then
                            e_screen.events.add(event_from_screen)
                        End If
                    Next
                Case "transitions"

            End Select
        Next
        e_screen.is_load = True
        ' Only a top-level screen file selects its first control; includes leave the selection to
        ' the file that included them.
        If t_xml_doc.DocumentElement.Attributes("type").Value <> "include" Then
            e_screen.select_first_control()
        End If
        t_xml_doc = Nothing
        e_screen.is_corrupted = False

    End Sub
    ''' <summary>
    ''' Builds one control per known element name and ignores unknown ones. The name attribute is
    ''' required. Each control is added to the collection before init_from_node runs, and z-order
    ''' values are recomputed after every child node.
    ''' </summary>
    Public Shared Sub create_control_from_node(ByVal e_node As XmlNode, ByRef e_col_control As col_control, ByVal e_dir As String, ByVal e_parent_name As String, ByRef e_screen As cls_screen)
        Dim t_control_node As XmlNode
        For Each t_control_node In e_node.ChildNodes
            Select Case t_control_node.Name.ToLower
                Case "image"
                    Dim ctrl As New cls_control_image(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)

                Case "text"
                    Dim ctrl As New cls_control_text(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)

                Case "toggle_button"
                    Dim ctrl As New cls_control_toggle_button(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "progressbar"
                    Dim ctrl As New cls_control_progressbar(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "button"
                    Dim ctrl As New cls_control_button(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "checkbox"
                    Dim ctrl As New cls_control_checkbox(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "textarea"
                    Dim ctrl As New cls_control_textarea(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "listview"
                    Dim ctrl As New cls_control_listview(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "animation"
                    Dim ctrl As New cls_control_animation(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "border"
                    Dim ctrl As New cls_control_border(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "web_ctrl"
                    Dim ctrl As New cls_control_web(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "program_list"
                    Dim ctrl As New cls_control_program_grid(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "misc_ctrl"
                    Dim ctrl As New cls_control_windows_misc(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "scrollbar"
                    Dim ctrl As New cls_control_scrollbar(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)
                Case "program_ctrl"
                    Dim ctrl As New cls_control_program(e_parent_name, t_control_node.Attributes("name").Value, e_screen)
                    e_col_control.add(ctrl)
                    ctrl.init_from_node(t_control_node, e_dir)

            End Select
            e_col_control.update_zorder_values()
        Next
    End Sub
End Class
