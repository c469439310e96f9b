' Turns the home automation component manager into a module of the host framework, so that rooms,
' components, scenarios and events can be listed and driven. The host calls the declare_*
' overrides and create_objects to obtain methods, properties and events. declare_properties builds
' the manager from the module's preference directory and loads its data. Each UI method reads a
' room, component or scenario number from e_param, asks the user through dialog_manager, then
' calls the manager and rebuilds the affected list property. The door-ring path runs from
' handler_event to raise_event("door_ring"). on_event_raised plays whatever the manager links to a
' raised "module.code" key.
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports System.Math
Imports System.Xml
Imports DomotixTools

Public Class domotique
    Inherits ZalviVo.DomotixModules.cls_module
    'Properties
    Public list_room As ZalviVo.DomotixProperties.cls_property_list
    Public list_component As ZalviVo.DomotixProperties.cls_property_list
    Public list_scenario_actions As ZalviVo.DomotixProperties.cls_property_list
    ''' <summary>
    ''' Number of the scenario whose actions fill_scenario_actions last loaded.
    ''' customize_action_state reads it, so a scenario must be loaded before an action can be
    ''' edited; until then it stays 0.
    ''' </summary>
    Private current_scenario_num As Long

    Public list_events As ZalviVo.DomotixProperties.cls_property_list

    'event
    Dim WithEvents obj_component_manager As cls_component_manager
    ''' <summary>
    ''' door_event and door_camera_url are written back to preferences by their
    ''' evt_value_has_changed handlers. door_scenario has no such handler: configure_door saves the
    ''' scenario number itself, and this property only shows the scenario's name.
    ''' </summary>
    Dim WithEvents door_event As ZalviVo.DomotixProperties.cls_property_string
    Dim WithEvents door_camera_url As ZalviVo.DomotixProperties.cls_property_string
    Dim WithEvents door_scenario As ZalviVo.DomotixProperties.cls_property_string

    ''' <summary>
    ''' The module name, module directory and preference directory are handed to the base module,
    ''' which supplies module_name, pref_directory and pref to the rest of the class.
    ''' </summary>
    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("domotique", e_module_directory, e_pref_directory)
    End Sub
    ''' <summary>
    ''' Registers every UI-callable action by name, with its delegate and two French labels
    ''' (description and expected parameter). The host uses these names to invoke the Subs, all of
    ''' which take (e_param, e_param2).
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        ' list_room is dereferenced here, so declare_properties must already have created it;
        ' otherwise this line throws a NullReferenceException.
        list_room.declare_methods(e_methods)
        e_methods.add("add_room", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf add_room), "Ajouter une piece", "Aucun")
        e_methods.add("edit_room", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf edit_room), "Modifier une piece", "Nom de la piece")
        e_methods.add("delete_room", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf delete_room), "Supprimer une piece", "Nom de la piece")

        e_methods.add("add_component", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf add_component), "Ajouter un composant", "Aucun")
        e_methods.add("delete_component", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf delete_component), "Supprimer un composant", "Numéro du composant à supprimer")
        e_methods.add("configure_x10", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf configure_x10), "Configuration X10", "Aucun")
        e_methods.add("configure_component", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf configure_component), "Configuration d'un composant", "Numero du composant")
        e_methods.add("add_scenario", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf add_scenario), "Ajouter un scenario", "Aucun")
        e_methods.add("delete_scenario", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf delete_scenario), "Supprimer un scenario", "Numéro du scenario à supprimer")
        e_methods.add("component_do_minus", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf component_do_minus), "baisser le niveau d'un composant", "Numero du composant")
        e_methods.add("component_do_ok", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf component_do_ok), "Changer l'etat d'un composant", "Numero du composant")
        e_methods.add("component_do_plus", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf component_do_plus), "Augmenter le niveau d'un composant", "Numero du composant")
        e_methods.add("component_do_on", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf component_do_on), "Allumer un composant", "Numero du composant")
        e_methods.add("component_do_off", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf component_do_off), "Eteindre un composant", "Numero du composant")
        e_methods.add("component_set_level", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf component_set_level), "Spécifier le level d'un composant", "Numero du composant")
        e_methods.add("fill_scenario_actions", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf fill_scenario_actions), "Charger la liste des actions d'un scenario", "Numero du scenario")
        e_methods.add("customize_action_state", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf customize_action_state), "Définir l'état d'un composant dans le cadre du scénario courant", "Numéro du composant")
        e_methods.add("play_scenario", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf play_scenario), "Jouer un scénario", "numero du scenario")

        e_methods.add("configure_door", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf configure_door), "Configurer le portier", "aucun")
        e_methods.add("open_door", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf open_door), "Jouer le scénario d'ouverture de porte", "Aucun")

        e_methods.add("set_event_scenario", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf set_event_scenario), "Définir le scénario associé à un evenement", "Numero de l'evenement")

        e_methods.add("show_scenario_popup", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf show_scenario_popup), "Affiche un popup avec la liste des scénarios", "Aucun")
    End Sub
    ''' <summary>
    ''' Order matters here. The properties are created first, then the component manager, then its
    ''' data is loaded, and load_pref runs last. load_pref writes into door_event, door_camera_url
    ''' and door_scenario and looks up a scenario by number, so it needs both the properties and the
    ''' loaded scenarios.
    ''' </summary>
    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        'Propriétés
        list_room = New ZalviVo.DomotixProperties.cls_property_list("list_room", module_name)
        e_properties.add(list_room)
        list_component = New ZalviVo.DomotixProperties.cls_property_list("list_component", module_name)
        e_properties.add(list_component)
        list_scenario_actions = New ZalviVo.DomotixProperties.cls_property_list("list_scenario_actions", module_name)
        e_properties.add(list_scenario_actions)
        list_events = New ZalviVo.DomotixProperties.cls_property_list("list_events", module_name)
        e_properties.add(list_events)

        ' Each property is also added to e_properties, so the host sees the same instances that
        ' the WithEvents handlers of this class listen to.
        door_camera_url = New ZalviVo.DomotixProperties.cls_property_string("door_camera_url", module_name)
        e_properties.add(door_camera_url)
        door_event = New ZalviVo.DomotixProperties.cls_property_string("door_event", module_name)
        e_properties.add(door_event)
        door_scenario = New ZalviVo.DomotixProperties.cls_property_string("door_scenario", module_name)
        e_properties.add(door_scenario)

        'init obj component manager
        obj_component_manager = New cls_component_manager(pref_directory & "data_domotique.xml", System.Windows.Forms.Application.StartupPath & "\")
        ' Stores the manager in a shared field of cls_component_base, so component code can reach
        ' the single manager instance of this module.
        cls_component_base.obj_component_manager = obj_component_manager

        obj_component_manager.load_data()

        load_pref()
    End Sub
    ''' <summary>
    ''' Plays the door scenario. Its number is stored only in the "door_scenario_num" preference.
    ''' That preference defaults to "" in create_objects, and any non-numeric value makes the call
    ''' return without doing anything.
    ''' </summary>
    Private Sub open_door(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_scenario_num As Integer

        If Not IsNumeric(pref.get_param("door_scenario_num")) Then Exit Sub
        l_scenario_num = pref.get_param("door_scenario_num")

        obj_component_manager.play_scenario(l_scenario_num)
    End Sub
    ''' <summary>
    ''' Loops over a three-entry menu until the user cancels (a negative index). An empty keyboard
    ''' input leaves the event or URL unchanged. Because the list is rebuilt on each pass, the
    ''' labels show the values just set.
    ''' </summary>
    Private Sub configure_door(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_input As Integer
        Dim l_list_choice As ArrayList
        Dim l_new_value, l_url As String
        Dim l_list_scenario As ArrayList
        Dim l_selection As Integer
        Dim obj_scenario As cls_scenario

        Do
            l_list_choice = New ArrayList
            l_list_choice.Add("Evènement sonnette : " & door_event.value)
            l_list_choice.Add("Url de la caméra : " & door_camera_url.value)
            l_list_choice.Add("Scénario à executer : " & door_scenario.value)
            l_input = ZalviVo.cls_binder.dialog_manager.show_choice("Configurer le portier", l_list_choice)

            If l_input >= 0 Then
                Select Case l_input
                    Case 0
                        l_new_value = ZalviVo.cls_binder.dialog_manager.show_keyboard("Evenement sonnette:", door_event.value)
                        If l_new_value <> "" Then
                            door_event.value = l_new_value
                        End If
                    Case 1
                        l_url = ZalviVo.cls_binder.dialog_manager.show_keyboard("Url de la caméra:", door_camera_url.value)
                        If l_url <> "" Then
                            door_camera_url.value = l_url
                        End If
                    ' The scenarios are copied into an ArrayList, so the index returned by
                    ' show_choice maps straight back to a cls_scenario.
                    Case 2
                        'Scénario a executer
                        l_list_scenario = New ArrayList
                        For Each obj_scenario In obj_component_manager.scenarios
                            l_list_scenario.Add(obj_scenario)
                        Next
                        l_selection = ZalviVo.cls_binder.dialog_manager.show_choice("Sélectionnez le scénario", l_list_scenario)
                        ' Two values are stored. The name goes into the door_scenario property for
                        ' display, and the number goes into preferences, which open_door and
                        ' load_pref read later.
                        If l_selection >= 0 Then
                            door_scenario.value = DirectCast(l_list_scenario(l_selection), cls_scenario).name
                            pref.set_param("door_scenario_num", DirectCast(l_list_scenario(l_selection), cls_scenario).num.ToString)
                            pref.save()
                        End If
                End Select
            End If
        Loop While l_input >= 0
    End Sub
    ''' <summary>
    ''' Registers the module's preference parameters with their defaults: COM1 and CM11 for X10, and
    ''' empty strings for the three door settings. It then pushes the X10 settings into the shared
    ''' fields of cls_component_x10_base, and subscribes handler_event to the shared component
    ''' event.
    ''' </summary>
    Public Overrides Sub create_objects()

        pref.add_parameter("x10_com_port", "COM1", DomotixTools.cls_pref.enum_parameter_type.[string], "Port com pour le x10", "", True, , "Tous")
        pref.add_parameter("x10_controller", "CM11", DomotixTools.cls_pref.enum_parameter_type.[string], "Type de controller X10", "", True, , "Tous")
        pref.add_parameter("door_event", "", DomotixTools.cls_pref.enum_parameter_type.[string], "Evenement déclenchant la sonnette", "", True, , "Tous")
        pref.add_parameter("door_camera_url", "", DomotixTools.cls_pref.enum_parameter_type.[string], "Url de visualisation de la caméra", "", True, , "Tous")
        pref.add_parameter("door_scenario_num", "", DomotixTools.cls_pref.enum_parameter_type.[string], "Scénario a executer pour ouvrir la porte", "", True, , "Tous")

        pref.save()

        ' Both values are copied into shared fields, so every X10 component uses the same port and
        ' controller type.
        cls_component_x10_base.cm11_com_port = pref.get_param("x10_com_port")
        cls_component_x10_base.controller_type = pref.get_param("x10_controller")

        ' AddHandler is used because evt_event is a Shared event on cls_component_base, not an
        ' event of a WithEvents field.
        AddHandler cls_component_base.evt_event, AddressOf handler_event

    End Sub
    'Room management
    Public Sub add_room(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Three steps: name, then type, then save. An empty name or a cancelled type choice (-1)
        ' exits without any change.
        Dim l_room_name As String
        Dim l_input As Integer
        Dim l_room_type As String

        'Input du nom de la piece
        l_room_name = ZalviVo.cls_binder.dialog_manager.show_keyboard("Nom de la pièce à ajouter", "")
        If l_room_name = "" Then Exit Sub

        'Input du type de la piece
        l_input = ZalviVo.cls_binder.dialog_manager.show_choice("Type de la pièce", get_room_type_list)
        If l_input = -1 Then Exit Sub

        ' get_room_type_list builds a fresh list in a fixed order on each call, so the index
        ' picked from the earlier list gives the same label here. For example, index 5 is
        ' "Chambre" in both lists.
        l_room_type = get_room_type_list(l_input).ToString

        obj_component_manager.add_room(l_room_name, l_room_type)

        load_room_list()
    End Sub
    ''' <summary>
    ''' e_param carries the room number. Only the room's name can be changed here, and an empty
    ''' input leaves it untouched.
    ''' </summary>
    Public Sub edit_room(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_id As Integer
        Dim obj_room As cls_room
        Dim l_room_name As String

        ' The string is implicitly converted to Integer, so e_param must hold a numeric room
        ' number.
        l_id = e_param.ToString


        obj_room = obj_component_manager.rooms.get_item_by_num(l_id)
        If Not IsNothing(obj_room) Then
            'Input du nom de la piece
            l_room_name = ZalviVo.cls_binder.dialog_manager.show_keyboard("Modifier le nom de la pièce", obj_room.name)
            If l_room_name = "" Then Exit Sub
            obj_room.name = l_room_name
            ' The name is set on the object before the call, and edit_room is then given the whole
            ' modified room.
            obj_component_manager.edit_room(obj_room)
        End If
    End Sub
    ''' <summary>
    ''' Asks for confirmation before deleting the room numbered by e_param. Declining with "no"
    ''' exits without any change.
    ''' </summary>
    Public Sub delete_room(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_room_num As Integer

        l_room_num = e_param.ToString
        'Confirmation
        If ZalviVo.cls_binder.dialog_manager.show_yes_no("Etes vous sur de vouloir supprimer cette pièce ?") = False Then Exit Sub

        obj_component_manager.delete_room(l_room_num)
    End Sub
    ''' <summary>
    ''' Rebuilds list_room from the manager's rooms, with the fixed scenarios entry first.
    ''' </summary>
    Private Sub load_room_list()
        Dim obj_room As cls_room
        Dim l_data As ZalviVo.DomotixProperties.cls_listview_data

        list_room.clear()

        ' A fixed "Scénarios" entry with num -1 is placed first. Its filter selects component rows
        ' whose list_item_room_id is "-1", as the scenarios give.
        l_data = New ZalviVo.DomotixProperties.cls_listview_data
        l_data.t_info.Add("list_item_name", "Scénarios")
        l_data.t_info.Add("list_item_num", "-1")
        l_data.t_info.Add("list_item_type", "scenario")
        l_data.t_info.Add("list_item_component_filter", "list_item_room_id=-1")
        list_room.add_item(l_data)

        ' Each room is wrapped in a cls_listview_data built from the room object itself, after the
        ' scenarios entry.
        For Each obj_room In obj_component_manager.rooms
            l_data = New ZalviVo.DomotixProperties.cls_listview_data(obj_room)
            list_room.add_item(l_data)
        Next

        ' update_your_target is called once, after the whole list is rebuilt, not for each item.
        list_room.update_your_target()

    End Sub
    ''' <summary>
    ''' Builds list_component from three sources, in this order: real components, scenarios, and
    ''' synthetic per-room "Tout allumer" and "Tout éteindre" rows. component_do_ok parses the
    ''' list_item_num keys of these rows.
    ''' </summary>
    Private Sub load_component_list()
        Dim obj_component As cls_component_base
        Dim obj_room As cls_room
        Dim obj_scenario As cls_scenario
        Dim l_data, l_data_enable_all, l_data_disable_all As ZalviVo.DomotixProperties.cls_listview_data

        ' The underlying value collection is cleared directly. Items are then added with a second
        ' argument of False, and update_your_target runs once at the end.
        list_component.value.Clear()
        'Pour chaque component
        For Each obj_component In obj_component_manager.components
            l_data = New ZalviVo.DomotixProperties.cls_listview_data(obj_component)
            list_component.add_item(l_data, False)
        Next
        'Pour chaque scénario
        For Each obj_scenario In obj_component_manager.scenarios
            l_data = New ZalviVo.DomotixProperties.cls_listview_data(obj_scenario)
            list_component.add_item(l_data, False)
        Next
        'Pour chaque piece
        For Each obj_room In obj_component_manager.rooms

            'S'il y a plusieurs lights on propose tout allumer et tout eteindre
            If obj_component_manager.get_room_light_count(obj_room) > 1 Then
                ' These rows are added only when a room has more than one light. For room 3 the
                ' keys are "room_3_light" and "room_3_dark". component_do_ok splits such a key on
                ' "_", reads 3 as the room number, and turns light or dark into a call to
                ' light_room or dark_room.
                l_data_enable_all = New ZalviVo.DomotixProperties.cls_listview_data
                l_data_enable_all.t_info.Add("list_item_num", "room_" & obj_room.num & "_light")
                l_data_enable_all.t_info.Add("list_item_name", "Tout allumer")
                ' list_item_room_id ties the synthetic rows to their room, so that a room's
                ' component filter also shows them.
                l_data_enable_all.t_info.Add("list_item_room_id", obj_room.num)
                l_data_enable_all.t_info.Add("list_item_type", "none")
                l_data_enable_all.t_info.Add("list_item_dim_enable", "0")
                l_data_enable_all.t_info.Add("list_item_state", "0")
                l_data_enable_all.t_info.Add("list_item_is_on", "0")
                l_data_enable_all.t_info.Add("list_item_nature", cls_component_base.enum_component_nature.light_room.ToString)
                list_component.add_item(l_data_enable_all, False)

                l_data_disable_all = New ZalviVo.DomotixProperties.cls_listview_data
                l_data_disable_all.t_info.Add("list_item_num", "room_" & obj_room.num & "_dark")
                l_data_disable_all.t_info.Add("list_item_name", "Tout éteindre")
                l_data_disable_all.t_info.Add("list_item_room_id", obj_room.num)
                l_data_disable_all.t_info.Add("list_item_type", "none")
                l_data_disable_all.t_info.Add("list_item_dim_enable", "0")
                l_data_disable_all.t_info.Add("list_item_state", "0")
                l_data_disable_all.t_info.Add("list_item_is_on", "0")
                l_data_disable_all.t_info.Add("list_item_nature", cls_component_base.enum_component_nature.dark_room.ToString)

                list_component.add_item(l_data_disable_all, False)

            End If
        Next

        list_component.update_your_target()
    End Sub
    'Component management
    Public Sub add_component(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Three steps: type, then room, then name. A cancel or an empty name at any step exits
        ' before anything is added. Unlike delete_component, this method does not call
        ' load_component_list itself.
        Dim l_list_data As ArrayList
        Dim l_input As Integer
        Dim l_component_type As String
        Dim l_room_num As Long
        Dim l_component_name As String

        'Choix du type de composant
        l_list_data = cls_component_base.get_component_type_list()
        l_input = ZalviVo.cls_binder.dialog_manager.show_choice("Sélectionnez le type du composant", l_list_data)
        If l_input = -1 Then Exit Sub
        l_component_type = l_list_data(l_input).ToString

        'Choix de la pièce
        l_list_data = obj_component_manager.rooms.get_as_arraylist()
        l_input = ZalviVo.cls_binder.dialog_manager.show_choice("Sélectionnez la pièce", l_list_data)
        If l_input = -1 Then Exit Sub
        ' The room list holds cls_room objects, so the chosen entry is cast back to read its
        ' number.
        l_room_num = DirectCast(l_list_data(l_input), cls_room).num

        'Input du nom du component
        l_component_name = ZalviVo.cls_binder.dialog_manager.show_keyboard("Nom du composant à ajouter", "")
        If l_component_name = "" Then Exit Sub

        'Ajout
        obj_component_manager.add_component(l_component_name, l_component_type, l_room_num)

    End Sub
    ''' <summary>
    ''' e_param is the component number, passed as a string. After confirmation the component is
    ''' deleted and list_component is rebuilt at once.
    ''' </summary>
    Public Sub delete_component(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_component_num As String


        l_component_num = e_param.ToString

        If ZalviVo.cls_binder.dialog_manager.show_yes_no("Etes vous sur de vouloir supprimer ce composant ?") = False Then Exit Sub

        obj_component_manager.delete_component(l_component_num)

        load_component_list()
    End Sub
    ''' <summary>
    ''' Lets the component run its own configuration. When that returns True, the manager reloads
    ''' all of its data from the file, not just this component.
    ''' </summary>
    Public Sub configure_component(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim obj_component As cls_component_base
        Dim l_component_num As String

        l_component_num = e_param.ToString

        ' CInt means a non-numeric e_param raises a conversion exception before any lookup
        ' happens.
        obj_component = obj_component_manager.components.get_item_by_num(CInt(l_component_num))
        If Not IsNothing(obj_component) Then
            If obj_component.configure_component = True Then
                'reload
                obj_component_manager.load_data()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns at once when there are no scenarios. Otherwise it shows them and plays the chosen
    ''' one, passing the bare number; play_scenario's "scenario_" strip then has nothing to remove.
    ''' </summary>
    Public Sub show_scenario_popup(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_list_scenario As ArrayList
        Dim l_selection As Integer
        Dim obj_scenario As cls_scenario

        'Scénario 
        If obj_component_manager.scenarios.Count = 0 Then Exit Sub
        l_list_scenario = New ArrayList
        For Each obj_scenario In obj_component_manager.scenarios
            l_list_scenario.Add(obj_scenario)
        Next

        l_selection = ZalviVo.cls_binder.dialog_manager.show_choice("Scénarios", l_list_scenario)
        If l_selection >= 0 Then
            obj_scenario = l_list_scenario(l_selection)
            play_scenario(obj_scenario.num, "")
        End If
    End Sub
    'Scenario management
    Public Sub add_scenario(ByVal e_param As Object, ByVal e_param2 As Object)
        ' An empty scenario name cancels. The new scenario gets no actions here; those are set
        ' later through customize_action_state.
        Dim l_scenario_name As String

        'Input du nom du scenario
        l_scenario_name = ZalviVo.cls_binder.dialog_manager.show_keyboard("Nom du scénario", "")
        If l_scenario_name = "" Then Exit Sub

        'Ajout
        obj_component_manager.add_scenario(l_scenario_name)

    End Sub
    Public Sub delete_scenario(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_scenario_num As String

        ' List rows refer to scenarios as "scenario_<num>". The prefix is stripped, so
        ' "scenario_4" becomes "4", and a bare number passes unchanged.
        l_scenario_num = e_param.ToString.Replace("scenario_", "")


        If ZalviVo.cls_binder.dialog_manager.show_yes_no("Etes vous sur de vouloir supprimer ce scénario ?") = False Then Exit Sub

        obj_component_manager.delete_scenario(l_scenario_num)

        load_component_list()
    End Sub
    ''' <summary>
    ''' Fills list_scenario_actions with one row per component, not only the components the scenario
    ''' manages. Each row shows the component's action level, or "Non géré" with num "-" when the
    ''' scenario has no action for it.
    ''' </summary>
    Public Sub fill_scenario_actions(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_scenario_num As String
        Dim obj_scenario As cls_scenario
        Dim obj_component As cls_component_base
        Dim obj_scenario_action As cls_scenario_action
        Dim l_data As ZalviVo.DomotixProperties.cls_listview_data


        l_scenario_num = e_param.ToString.Replace("scenario_", "")

        ' An unknown number only logs an error. It leaves current_scenario_num and the existing
        ' list untouched.
        obj_scenario = obj_component_manager.scenarios.get_item_by_num(l_scenario_num)
        If Not IsNothing(obj_scenario) Then
            ' This records which scenario customize_action_state will edit next.
            current_scenario_num = CInt(l_scenario_num)
            list_scenario_actions.clear()
            For Each obj_component In obj_component_manager.components
                l_data = New ZalviVo.DomotixProperties.cls_listview_data
                l_data.add_info("list_item_component_room", obj_component.room.name)
                l_data.add_info("list_item_component_name", obj_component.name)
                l_data.add_info("list_item_component_num", obj_component.num)

                'Action correspondante
                obj_scenario_action = obj_scenario.actions.get_item_by_component(obj_component.num)
                If Not IsNothing(obj_scenario_action) Then
                    l_data.add_info("list_item_num", obj_scenario_action.sca_num)

                    ' A level of 0 is shown as "Off", and any other level as "<n> %". For example,
                    ' 50 is shown as "50 %".
                    Select Case obj_scenario_action.sca_level
                        Case 0
                            l_data.add_info("list_item_level", "Off")
                        Case Else
                            l_data.add_info("list_item_level", obj_scenario_action.sca_level & " %")
                    End Select
                Else
                    l_data.add_info("list_item_num", "-")
                    l_data.add_info("list_item_level", "Non géré")
                End If

                list_scenario_actions.add_item(l_data)
            Next
            list_scenario_actions.update_your_target()
        Else
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "No de scénario invalide")
        End If
    End Sub
    ''' <summary>
    ''' Edits the current scenario's action for one component. Index 0 ("Ne pas gérer") removes the
    ''' action. Any other choice has its " %" stripped and becomes the level. With a dimmer, index 3
    ''' is "50 %", which gives 50. Without one, the list is "Ne pas gérer", "0 %", "100 %", so index
    ''' 2 gives 100.
    ''' </summary>
    Public Sub customize_action_state(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim obj_component As cls_component_base
        Dim l_component_num As String
        Dim l_list_choice As ArrayList
        Dim l_selection As Integer
        Dim l_new_value As String

        l_component_num = e_param.ToString
        obj_component = obj_component_manager.components.get_item_by_num(CInt(l_component_num))

        If Not IsNothing(obj_component) Then
            l_list_choice = New ArrayList
            l_list_choice.Add("Ne pas gérer")
            l_list_choice.Add("0 %")
            ' Only dimmable components get the intermediate steps, so the same index can mean
            ' different levels from one component to another.
            If obj_component.dimmer_management = True Then
                l_list_choice.Add("25 %")
                l_list_choice.Add("50 %")
                l_list_choice.Add("75 %")
            End If
            l_list_choice.Add("100 %")

            l_selection = ZalviVo.cls_binder.dialog_manager.show_choice("Etat du composant", l_list_choice)
            If l_selection >= 0 Then
                If l_selection = 0 Then
                    'si ne pas gérer on efface l action
                    obj_component_manager.delete_scenario_action(current_scenario_num, obj_component.num)
                Else
                    l_new_value = l_list_choice(l_selection).ToString.Replace(" %", "")
                    ' current_scenario_num is the scenario last loaded by fill_scenario_actions.
                    ' Calling this before any load edits scenario 0.
                    obj_component_manager.set_scenario_action(current_scenario_num, obj_component.num, CInt(l_new_value))
                End If
                'Rempli la listview des actions du scenario
                fill_scenario_actions(current_scenario_num, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Accepts either "scenario_&lt;num&gt;" or a bare number. Any exception, such as a Nothing
    ''' e_param, is caught and discarded, so callers get no error signal.
    ''' </summary>
    Public Sub play_scenario(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_scenario_num As String

        Try
            l_scenario_num = e_param.ToString.Replace("scenario_", "")
            obj_component_manager.play_scenario(l_scenario_num)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds list_events from the manager's events, one list item built from each event object,
    ''' and then calls update_your_target once.
    ''' </summary>
    Private Sub load_list_events()
        Dim obj_event As cls_event
        Dim l_data As ZalviVo.DomotixProperties.cls_listview_data

        list_events.clear()

        For Each obj_event In obj_component_manager.events
            l_data = New ZalviVo.DomotixProperties.cls_listview_data(obj_event)
            list_events.add_item(l_data)
        Next


        list_events.update_your_target()
    End Sub
    ''' <summary>
    ''' Links an event, numbered by e_param, to a scenario. "Aucun" is added at index 0 and maps to
    ''' scenario number 0, so every real scenario sits one index higher. A cancel (-1) matches
    ''' neither branch and changes nothing.
    ''' </summary>
    Public Sub set_event_scenario(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_event_num As Integer
        Dim l_list_choice As ArrayList
        Dim l_selection As Integer
        Dim obj_scenario As cls_scenario
        Dim l_scenario_num As Long

        ' A non-numeric parameter exits before any dialog is shown.
        If IsNumeric(e_param.ToString) = False Then Exit Sub

        l_event_num = e_param.ToString
        'Liste de choix du scénario

        l_list_choice = New ArrayList
        l_list_choice.Add("Aucun")
        For Each obj_scenario In obj_component_manager.scenarios
            l_list_choice.Add(obj_scenario)
        Next

        l_selection = ZalviVo.cls_binder.dialog_manager.show_choice("Scénario à associer:", l_list_choice)
        If l_selection = 0 Then
            l_scenario_num = 0
            obj_component_manager.set_event_scenario(l_event_num, l_scenario_num)
        End If
        If l_selection > 0 Then
            ' The chosen entry is a cls_scenario, because only index 0 holds the string "Aucun".
            l_scenario_num = DirectCast(l_list_choice(l_selection), cls_scenario).num

            obj_component_manager.set_event_scenario(l_event_num, l_scenario_num)
        End If


    End Sub
    'Util de formulaire : return la liste des types de piece
    Private Function get_room_type_list() As ArrayList
        Dim l_list As ArrayList
        l_list = New ArrayList
        l_list.Add("Atelier")
        l_list.Add("Autre")
        l_list.Add("Balcon")
        l_list.Add("Buanderie")
        l_list.Add("Bureau")
        l_list.Add("Chambre")
        l_list.Add("Couloir")
        l_list.Add("Cuisine")
        l_list.Add("Dehors")
        l_list.Add("Garage")
        l_list.Add("Salle de bain")
        l_list.Add("Salon")
        l_list.Add("Séjour")
        l_list.Add("Wc")

        Return l_list
    End Function
    ''' <summary>
    ''' Loops over the two-entry settings menu until the user cancels it. A cancelled sub-choice
    ''' returns to the menu. Each change is saved to preferences and copied to the shared X10
    ''' fields, and the user is told to restart for it to apply.
    ''' </summary>
    Public Sub configure_x10(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_list As ArrayList
        Dim l_input As Integer


        Do
            l_list = New ArrayList
            l_list.Add("Controller: " & pref.get_param("x10_controller"))
            l_list.Add("Port COM: " & pref.get_param("x10_com_port"))

            l_input = ZalviVo.cls_binder.dialog_manager.show_choice("Paramétrage X10", l_list)

            ' This is the only exit from the Do loop, which has no loop condition.
            If l_input = -1 Then Exit Sub

            Select Case l_input
                Case 0
                    'Controller
                    Dim l_list_controller As New ArrayList
                    l_list_controller.Add("CM11")
                    l_list_controller.Add("CM15")
                    l_input = ZalviVo.cls_binder.dialog_manager.show_choice("Sélection du controller", l_list_controller)
                    If l_input > -1 Then
                        ' The inner choice reuses l_input. That is harmless, because the menu is
                        ' shown again and l_input is reassigned at the top of the loop.
                        pref.set_param("x10_controller", l_list_controller(l_input).ToString)
                        pref.save()
                        cls_component_x10_base.controller_type = l_list_controller(l_input).ToString
                        ZalviVo.cls_binder.dialog_manager.show_info("Vous devez redémarrer Domotix pour que le nouveau controller soit appliqué.")
                    End If
                Case 1
                    'Port com
                    Dim l_list_com As New ArrayList

                    l_list_com.Add("COM1")
                    l_list_com.Add("COM2")
                    l_list_com.Add("COM3")
                    l_list_com.Add("COM4")
                    l_list_com.Add("COM5")
                    l_list_com.Add("COM6")
                    l_list_com.Add("COM7")
                    l_list_com.Add("COM8")

                    l_input = ZalviVo.cls_binder.dialog_manager.show_choice("Sélection du port pour le controller", l_list_com)

                    If l_input > -1 Then
                        pref.set_param("x10_com_port", l_list_com(l_input).ToString)
                        pref.save()
                        cls_component_x10_base.cm11_com_port = pref.get_param("x10_com_port")
                        ZalviVo.cls_binder.dialog_manager.show_info("Vous devez redémarrer Domotix pour que le nouveau port soit appliqué.")
                    End If
            End Select

        Loop
    End Sub

    ''' <summary>
    ''' Dispatches the OK action according to the parameter's form. A number runs do_ok on that
    ''' component. A string starting with "scenario" plays that scenario. A string starting with
    ''' "room" is a synthetic row key from load_component_list. Any other value is ignored. In every
    ''' handled case the component list is rebuilt afterwards.
    ''' </summary>
    Public Sub component_do_ok(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim obj_component As cls_component_base
        Dim l_room_id, l_action As String
        ' A one-character separator array for String.Split, so that "room_3_light" gives {"room",
        ' "3", "light"}.
        Dim l_separator(0) As Char
        Dim l_room_num As Integer
        'OK du composant
        If IsNumeric(e_param) Then
            obj_component = obj_component_manager.components.get_item_by_num(e_param)
            If Not IsNothing(obj_component) Then
                obj_component.do_ok()

                load_component_list()
            End If
        Else
            'Si c'est un scenario
            If e_param.ToString.StartsWith("scenario") Then
                play_scenario(e_param, Nothing)
                load_component_list()
            End If
            'Si c'est une piece
            If e_param.ToString.StartsWith("room") Then
                l_room_id = e_param.ToString

                Dim l_parts() As String
                l_separator(0) = "_"
                l_parts = l_room_id.Split(l_separator)
                ' Index 1 is the room number and index 2 is the action. Only "light" and "dark"
                ' match a Case, so any other suffix changes nothing, although the list is still
                ' rebuilt.
                l_room_num = CInt(l_parts(1))
                l_action = l_parts(2)

                Select Case l_action
                    Case "light"
                        obj_component_manager.light_room(l_room_num)
                    Case "dark"
                        obj_component_manager.dark_room(l_room_num)
                End Select


                load_component_list()
            End If


        End If

    End Sub
    ''' <summary>
    ''' e_param is handed straight to get_item_by_num. An unknown component is ignored, and a known
    ''' one is switched on and the list rebuilt so that its new state shows.
    ''' </summary>
    Public Sub component_do_on(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim obj_component As cls_component_base

        obj_component = obj_component_manager.components.get_item_by_num(e_param)

        If Not IsNothing(obj_component) Then
            obj_component.do_on()
            load_component_list()
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as component_do_on, but the component is switched off.
    ''' </summary>
    Public Sub component_do_off(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim obj_component As cls_component_base

        obj_component = obj_component_manager.components.get_item_by_num(e_param)

        If Not IsNothing(obj_component) Then
            obj_component.do_off()
            load_component_list()
        End If

    End Sub
    ''' <summary>
    ''' Raises the component's level by do_plus, then rebuilds the list. The component decides the
    ''' size of each step.
    ''' </summary>
    Public Sub component_do_plus(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim obj_component As cls_component_base

        obj_component = obj_component_manager.components.get_item_by_num(e_param)

        If Not IsNothing(obj_component) Then
            obj_component.do_plus()
            load_component_list()
        End If
    End Sub
    ''' <summary>
    ''' Lowers the component's level by do_minus, then rebuilds the list.
    ''' </summary>
    Public Sub component_do_minus(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim obj_component As cls_component_base

        obj_component = obj_component_manager.components.get_item_by_num(e_param)

        If Not IsNothing(obj_component) Then
            obj_component.do_minus()
            load_component_list()
        End If
    End Sub
    ''' <summary>
    ''' e_param is the component number and e_param2 the level. Both must be numeric; because Or,
    ''' not OrElse, is used, both checks always run.
    ''' </summary>
    Public Sub component_set_level(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim obj_component As cls_component_base
        Dim l_level As Integer

        If IsNumeric(e_param2) = False Or IsNumeric(e_param) = False Then Exit Sub


        obj_component = obj_component_manager.components.get_item_by_num(e_param)

        ' The level is converted implicitly from the object, which was already checked as numeric.
        ' do_level decides what to do with values outside the component's range.
        l_level = e_param2

        If Not IsNothing(obj_component) Then
            obj_component.do_level(l_level)
            load_component_list()
        End If
    End Sub
    'EVENT !
    Private Sub obj_component_manager_evt_component_list_has_change() Handles obj_component_manager.evt_component_list_has_change
        load_component_list()
    End Sub
    Private Sub obj_component_manager_evt_event_list_has_change() Handles obj_component_manager.evt_event_list_has_change
        load_list_events()
    End Sub
    'EVENT !
    Private Sub obj_component_manager_evt_room_list_has_change() Handles obj_component_manager.evt_room_list_has_change
        ' Rooms are rebuilt together with the fixed "Scénarios" entry, because load_room_list adds
        ' it back each time.
        load_room_list()
    End Sub
    ''' <summary>
    ''' Loads the door settings from preferences into the display properties. Setting door_event and
    ''' door_camera_url here also fires their change handlers, which save the same values straight
    ''' back.
    ''' </summary>
    Private Sub load_pref()
        Dim obj_scenario As cls_scenario

        door_event.value = pref.get_param("door_event")
        door_camera_url.value = pref.get_param("door_camera_url")

        ' The scenario name is shown only when the stored number is numeric and still matches an
        ' existing scenario. Otherwise door_scenario keeps its current value.
        If IsNumeric(pref.get_param("door_scenario_num")) Then
            obj_scenario = obj_component_manager.scenarios.get_item_by_num(pref.get_param("door_scenario_num"))
            If Not IsNothing(obj_scenario) Then
                door_scenario.value = obj_scenario.name
            End If
        End If

    End Sub
    Private Sub door_event_evt_value_has_changed() Handles door_event.evt_value_has_changed
        pref.set_param("door_event", door_event.value)
        pref.save()
    End Sub
    Private Sub door_camera_url_evt_value_has_changed() Handles door_camera_url.evt_value_has_changed
        pref.set_param("door_camera_url", door_camera_url.value)
        pref.save()
    End Sub
    ''' <summary>
    ''' Receives every event string raised by components. An exact match with the configured
    ''' door_event raises this module's "door_ring" event.
    ''' </summary>
    Public Sub handler_event(ByVal e_event As String)

        ' An empty door_event matches only an empty event string, so an unset doorbell never fires
        ' on a real event.
        If e_event = door_event.value Then
            raise_event("door_ring")
        End If


    End Sub

    ''' <summary>
    ''' The base events are declared first. "door_ring" is then added under this module's name,
    ''' which is what handler_event raises.
    ''' </summary>
    Public Overrides Sub declare_events(ByRef e_events As ZalviVo.DomotixEvent.col_event)
        MyBase.declare_events(e_events)

        e_events.add(module_name, "door_ring", "Activation du portier")
    End Sub
    ''' <summary>
    ''' The base class handles the event first. The manager then plays whatever it has linked to the
    ''' key "module.code", built from the raised event.
    ''' </summary>
    Public Overrides Sub on_event_raised(ByVal e_event As ZalviVo.DomotixEvent.cls_event, ByVal e_param As Object)
        MyBase.on_event_raised(e_event, e_param)

        ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.debug, "Execution du scénario lié à l'évènement " & e_event.module & "." & e_event.code)

        obj_component_manager.play_event(e_event.module & "." & e_event.code)
    End Sub
End Class
