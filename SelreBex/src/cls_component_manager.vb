Imports System.IO

''' <summary>
''' Keeps the rooms, components (with their data: address, level, command, URLs), scenarios and
''' application events of the domotique module in data_domotique.xml through the xsd_domotique
''' DataSet, and builds the objects the module lists and controls from it. Each change is written
''' to the file at once; a change of rooms, components, scenarios or events reloads the objects and
''' tells the module through the evt_*_has_change events.
''' </summary>
Public Class cls_component_manager
    Public rooms As New col_room
    Public components As New col_component
    Public scenarios As New col_scenario
    Public events As New col_events

    Public Event evt_component_list_has_change()
    Public Event evt_room_list_has_change()
    Public Event evt_event_list_has_change()

    Private xml_path, app_dir As String
    Private data As xsd_domotique

    ''' <summary>
    ''' e_app_dir is the program's folder, where the binder writes the catalogue of the
    ''' application's events (domotix_events.xml).
    ''' </summary>
    Public Sub New(ByVal e_xml_path As String, ByVal e_app_dir As String)
        xml_path = e_xml_path
        app_dir = e_app_dir
    End Sub

    Public Sub raise_evt_component_list_has_change()
        RaiseEvent evt_component_list_has_change()
    End Sub

    ''' <summary>
    ''' Reads the file, adds the events of the catalogue not yet known, then builds the objects.
    ''' </summary>
    Public Sub load_data()
        data = New xsd_domotique
        If File.Exists(xml_path) Then
            Try
                data.ReadXml(xml_path)
            Catch ex As Exception
                ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Impossible de lire les données domotique: " & ex.Message)
            End Try
        End If
        add_catalog_events()
        save()
        build_objects()
    End Sub

    Private Sub add_catalog_events()
        Dim l_catalog As New ZalviVo.ds_domotix_event
        Dim l_code As String

        If Not File.Exists(app_dir & "domotix_events.xml") Then Exit Sub
        Try
            l_catalog.ReadXml(app_dir & "domotix_events.xml")
        Catch ex As Exception
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Impossible de lire le catalogue des évènements: " & ex.Message)
            Exit Sub
        End Try
        For Each l_row As DataRow In l_catalog.tbl_domotix_event.Rows
            l_code = l_row("ev_module_name").ToString & "." & l_row("ev_code").ToString
            If IsNothing(get_event_row(l_code)) Then
                data.tbl_event.Addtbl_eventRow(l_code, 0, l_row("ev_name").ToString)
            End If
        Next
    End Sub

    Private Sub save()
        data.AcceptChanges()
        data.WriteXml(xml_path)
    End Sub

    ''' <summary>
    ''' Writes the change and rebuilds the objects from the data.
    ''' </summary>
    Private Sub save_and_reload()
        save()
        build_objects()
    End Sub

    Private Sub build_objects()
        Dim obj_room As cls_room
        Dim obj_component As cls_component_base
        Dim obj_scenario As cls_scenario
        Dim obj_action As cls_scenario_action
        Dim obj_event As cls_event

        rooms = New col_room
        For Each r_room As xsd_domotique.tbl_roomRow In data.tbl_room
            obj_room = New cls_room
            obj_room.num = r_room.room_id
            obj_room.name = r_room.room_name
            obj_room.type = r_room.room_type
            obj_room.components = New col_component
            rooms.add(obj_room)
        Next

        components = New col_component
        For Each r_component As xsd_domotique.tbl_componentRow In data.tbl_component.Select()
            obj_room = rooms.get_item_by_num(r_component.comp_room_id)
            obj_component = create_component(r_component.comp_num, r_component.comp_name, r_component.comp_type, obj_room)
            If Not IsNothing(obj_component) Then
                components.add(obj_component)
                obj_room.components.add(obj_component)
            End If
        Next

        scenarios = New col_scenario
        For Each r_scenario As xsd_domotique.tbl_scenarioRow In data.tbl_scenario
            obj_scenario = New cls_scenario
            obj_scenario.num = r_scenario.sc_num
            obj_scenario.name = r_scenario.sc_name
            obj_scenario.actions = New col_scenario_action
            For Each r_action As xsd_domotique.tbl_scenario_actionRow In data.tbl_scenario_action
                If r_action.sca_sc_num = obj_scenario.num Then
                    obj_action = New cls_scenario_action
                    obj_action.sca_num = r_action.sca_num
                    obj_action.sca_sc_num = r_action.sca_sc_num
                    obj_action.sca_comp_num = r_action.sca_comp_num
                    obj_action.sca_level = r_action.sca_level
                    obj_scenario.actions.add(obj_action)
                End If
            Next
            scenarios.add(obj_scenario)
        Next

        events = New col_events
        For Each r_event As xsd_domotique.tbl_eventRow In data.tbl_event
            obj_event = New cls_event
            obj_event.num = r_event.ev_num
            obj_event.code = r_event.ev_code
            obj_event.name = r_event.ev_name
            obj_event.scenario = scenarios.get_item_by_num(r_event.ev_sc_num)
            events.add(obj_event)
        Next

        RaiseEvent evt_room_list_has_change()
        RaiseEvent evt_component_list_has_change()
        RaiseEvent evt_event_list_has_change()
    End Sub

    ''' <summary>
    ''' Builds the component class whose get_type gives e_type; Nothing for an unknown type.
    ''' </summary>
    Private Function create_component(ByVal e_num As Long, ByVal e_name As String, ByVal e_type As String, ByVal e_room As cls_room) As cls_component_base
        Select Case e_type
            Case "X10 AM12" : Return New cls_comp_x10_am12(e_num, e_name, e_room)
            Case "X10 AW12" : Return New cls_comp_x10_aw12(e_num, e_name, e_room)
            Case "X10 LM12" : Return New cls_comp_x10_lm12(e_num, e_name, e_room)
            Case "X10 LM15" : Return New cls_comp_x10_lm15(e_num, e_name, e_room)
            Case "X10 LW12" : Return New cls_comp_x10_lw12(e_num, e_name, e_room)
            Case "X10 SW10" : Return New cls_comp_x10_sw10(e_num, e_name, e_room)
            Case "X10 SWM1P" : Return New cls_comp_x10_swm1p(e_num, e_name, e_room)
            Case "EXE ACTION" : Return New cls_comp_exe_action(e_num, e_name, e_room)
            Case "WEB ACTION" : Return New cls_comp_web_action(e_num, e_name, e_room)
            Case "WEB LAMP" : Return New cls_comp_web_lamp(e_num, e_name, e_room)
            Case "WEB STORE" : Return New cls_comp_web_store(e_num, e_name, e_room)
        End Select
        ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Type de composant inconnu: " & e_type)
        Return Nothing
    End Function

#Region "Rooms"
    Public Sub add_room(ByVal e_name As String, ByVal e_type As String)
        Dim r_room As xsd_domotique.tbl_roomRow = data.tbl_room.Newtbl_roomRow
        r_room.room_name = e_name
        r_room.room_type = e_type
        data.tbl_room.Addtbl_roomRow(r_room)
        save_and_reload()
    End Sub

    ''' <summary>
    ''' Stores the name and type the room object now holds.
    ''' </summary>
    Public Sub edit_room(ByVal e_room As cls_room)
        For Each r_room As xsd_domotique.tbl_roomRow In data.tbl_room
            If r_room.room_id = e_room.num Then
                r_room.room_name = e_room.name
                r_room.room_type = e_room.type
            End If
        Next
        save_and_reload()
    End Sub

    ''' <summary>
    ''' Deletes the room with its components.
    ''' </summary>
    Public Sub delete_room(ByVal e_num As Long)
        For Each r_room As xsd_domotique.tbl_roomRow In data.tbl_room.Select()
            If r_room.room_id = e_num Then r_room.Delete()
        Next
        For Each r_component As xsd_domotique.tbl_componentRow In data.tbl_component.Select()
            If r_component.comp_room_id = e_num Then delete_component_rows(r_component.comp_num)
        Next
        save_and_reload()
    End Sub

    Public Function get_room_light_count(ByVal e_room As cls_room) As Integer
        Dim l_count As Integer = 0
        For Each obj_component As cls_component_base In e_room.components
            If obj_component.get_nature = cls_component_base.enum_component_nature.light Then l_count += 1
        Next
        Return l_count
    End Function

    Public Sub light_room(ByVal e_num As Long)
        Dim obj_room As cls_room = rooms.get_item_by_num(e_num)
        If IsNothing(obj_room) Then Exit Sub
        For Each obj_component As cls_component_base In obj_room.components
            If obj_component.get_nature = cls_component_base.enum_component_nature.light Then obj_component.do_on()
        Next
    End Sub

    Public Sub dark_room(ByVal e_num As Long)
        Dim obj_room As cls_room = rooms.get_item_by_num(e_num)
        If IsNothing(obj_room) Then Exit Sub
        For Each obj_component As cls_component_base In obj_room.components
            If obj_component.get_nature = cls_component_base.enum_component_nature.light Then obj_component.do_off()
        Next
    End Sub
#End Region

#Region "Components"
    Public Sub add_component(ByVal e_name As String, ByVal e_type As String, ByVal e_room_num As Long)
        data.tbl_component.Addtbl_componentRow(e_name, e_type, e_room_num)
        save_and_reload()
    End Sub

    Public Sub delete_component(ByVal e_num As String)
        delete_component_rows(CLng(e_num))
        save_and_reload()
    End Sub

    ''' <summary>
    ''' Deletes the component with its data and its place in the scenarios.
    ''' </summary>
    Private Sub delete_component_rows(ByVal e_num As Long)
        For Each r_component As xsd_domotique.tbl_componentRow In data.tbl_component.Select()
            If r_component.comp_num = e_num Then r_component.Delete()
        Next
        For Each r_data As xsd_domotique.tbl_component_dataRow In data.tbl_component_data.Select()
            If r_data.cd_comp_num = e_num Then r_data.Delete()
        Next
        For Each r_action As xsd_domotique.tbl_scenario_actionRow In data.tbl_scenario_action.Select()
            If r_action.sca_comp_num = e_num Then r_action.Delete()
        Next
    End Sub

    Private Function get_component_data_row(ByVal e_component As cls_component_base, ByVal e_key As String) As xsd_domotique.tbl_component_dataRow
        For Each r_data As xsd_domotique.tbl_component_dataRow In data.tbl_component_data
            If r_data.cd_comp_num = e_component.num And r_data.cd_name = e_key Then Return r_data
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns "" when the component has no such data.
    ''' </summary>
    Public Function get_component_data(ByVal e_component As cls_component_base, ByVal e_key As String) As String
        Dim r_data As xsd_domotique.tbl_component_dataRow = get_component_data_row(e_component, e_key)
        If IsNothing(r_data) Then Return ""
        Return r_data.cd_value
    End Function

    Public Sub set_component_data(ByVal e_component As cls_component_base, ByVal e_key As String, ByVal e_value As String)
        Dim r_data As xsd_domotique.tbl_component_dataRow = get_component_data_row(e_component, e_key)
        If IsNothing(r_data) Then
            data.tbl_component_data.Addtbl_component_dataRow(e_key, e_value, e_component.num)
        Else
            r_data.cd_value = e_value
        End If
        save()
    End Sub

    ''' <summary>
    ''' The component whose data e_key holds e_value (an X10 address is matched whatever its case),
    ''' or Nothing.
    ''' </summary>
    Public Function get_component_by_data_value(ByVal e_key As String, ByVal e_value As String) As cls_component_base
        Dim obj_component As cls_component_base
        For Each r_data As xsd_domotique.tbl_component_dataRow In data.tbl_component_data
            If r_data.cd_name = e_key AndAlso String.Compare(r_data.cd_value, e_value, True) = 0 Then
                obj_component = components.get_item_by_num(r_data.cd_comp_num)
                If Not IsNothing(obj_component) Then Return obj_component
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "Scenarios"
    Public Sub add_scenario(ByVal e_name As String)
        data.tbl_scenario.Addtbl_scenarioRow(e_name)
        save_and_reload()
    End Sub

    ''' <summary>
    ''' Deletes the scenario with its actions; the events that played it play nothing.
    ''' </summary>
    Public Sub delete_scenario(ByVal e_num As String)
        Dim l_num As Long = CLng(e_num)
        For Each r_scenario As xsd_domotique.tbl_scenarioRow In data.tbl_scenario.Select()
            If r_scenario.sc_num = l_num Then r_scenario.Delete()
        Next
        For Each r_action As xsd_domotique.tbl_scenario_actionRow In data.tbl_scenario_action.Select()
            If r_action.sca_sc_num = l_num Then r_action.Delete()
        Next
        For Each r_event As xsd_domotique.tbl_eventRow In data.tbl_event
            If r_event.ev_sc_num = l_num Then r_event.ev_sc_num = 0
        Next
        save_and_reload()
    End Sub

    ''' <summary>
    ''' Sets the level (0 to 100) the component takes when the scenario plays.
    ''' </summary>
    Public Sub set_scenario_action(ByVal e_sc_num As Long, ByVal e_comp_num As Long, ByVal e_level As Long)
        For Each r_action As xsd_domotique.tbl_scenario_actionRow In data.tbl_scenario_action
            If r_action.sca_sc_num = e_sc_num And r_action.sca_comp_num = e_comp_num Then
                r_action.sca_level = e_level
                save_and_reload()
                Exit Sub
            End If
        Next
        data.tbl_scenario_action.Addtbl_scenario_actionRow(e_sc_num, e_comp_num, e_level)
        save_and_reload()
    End Sub

    Public Sub delete_scenario_action(ByVal e_sc_num As Long, ByVal e_comp_num As Long)
        For Each r_action As xsd_domotique.tbl_scenario_actionRow In data.tbl_scenario_action.Select()
            If r_action.sca_sc_num = e_sc_num And r_action.sca_comp_num = e_comp_num Then r_action.Delete()
        Next
        save_and_reload()
    End Sub

    ''' <summary>
    ''' Brings each component of the scenario to its level: 0 off, 100 on, a level between to a
    ''' dimmer (on for the others).
    ''' </summary>
    Public Sub play_scenario(ByVal e_num As Long)
        Dim obj_scenario As cls_scenario = scenarios.get_item_by_num(e_num)
        Dim obj_component As cls_component_base

        If IsNothing(obj_scenario) Then Exit Sub
        ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.info, "Scénario " & obj_scenario.name)
        For Each obj_action As cls_scenario_action In obj_scenario.actions
            obj_component = components.get_item_by_num(obj_action.sca_comp_num)
            If Not IsNothing(obj_component) Then
                If obj_action.sca_level = 0 Then
                    obj_component.do_off()
                ElseIf obj_action.sca_level < 100 And obj_component.dimmer_management Then
                    obj_component.do_level(obj_action.sca_level)
                Else
                    obj_component.do_on()
                End If
            End If
        Next
        RaiseEvent evt_component_list_has_change()
    End Sub
#End Region

#Region "Events"
    Private Function get_event_row(ByVal e_code As String) As xsd_domotique.tbl_eventRow
        For Each r_event As xsd_domotique.tbl_eventRow In data.tbl_event
            If r_event.ev_code = e_code Then Return r_event
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Plays the scenario linked to the event "module.code", if any.
    ''' </summary>
    Public Sub play_event(ByVal e_code As String)
        For Each obj_event As cls_event In events
            If obj_event.code = e_code And Not IsNothing(obj_event.scenario) Then play_scenario(obj_event.scenario.num)
        Next
    End Sub

    ''' <summary>
    ''' Links the event to the scenario; 0 for none.
    ''' </summary>
    Public Sub set_event_scenario(ByVal e_ev_num As Long, ByVal e_sc_num As Long)
        For Each r_event As xsd_domotique.tbl_eventRow In data.tbl_event
            If r_event.ev_num = e_ev_num Then r_event.ev_sc_num = e_sc_num
        Next
        save_and_reload()
    End Sub
#End Region
End Class
