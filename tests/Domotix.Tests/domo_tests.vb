Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The home-automation plug-in (SelreBex domotique) with its X10 controllers (BelnoVex) on the powerline
''' stand-ins (stubs/DwellNet, stubs/ActiveHomeScriptLib) and its web components on the relay box
''' of the web stand-in.
''' </summary>
Public Class domo_tests
    Implements IDisposable

    Private Shared dialog As New test_dialog With {.strict = True}
    Private Shared types As String() = {"X10 AM12", "X10 AW12", "X10 LM12", "X10 LM15", "X10 LW12", "X10 SW10", "X10 SWM1P", "EXE ACTION", "WEB ACTION", "WEB LAMP", "WEB STORE"}

    ''' <summary>
    ''' Finds the plug-ins as the program does; before the module first loads, drops its data and
    ''' writes the catalogue of the application's events as binder_module.create_catalog does.
    ''' </summary>
    Public Sub New()
        test_env.init()
        test_env.start_web()
        dialog.install()
        dialog.answers.Clear()
        If Not cls_binder.h_modules.does_module_exist("test_module") Then cls_binder.discover_modules(Application.StartupPath & "\test_plugins")
        If Not cls_binder.h_modules.does_module_exist("domotique") Then cls_binder.discover_modules(Application.StartupPath & "\plugins")
        If Not cls_binder.h_modules.get_item_by_name("domotique").is_loaded Then
            If Directory.Exists(Path.Combine(Application.StartupPath, "pref/domotique")) Then Directory.Delete(Path.Combine(Application.StartupPath, "pref/domotique"), True)
            Dim l_catalog As New ds_domotix_event
            Dim l_row = l_catalog.tbl_domotix_event.Newtbl_domotix_eventRow
            l_row.ev_module_name = "test_module"
            l_row.ev_code = "changed"
            l_row.ev_name = "Compteur changé"
            l_catalog.tbl_domotix_event.Rows.Add(l_row)
            l_catalog.WriteXml(Path.Combine(Application.StartupPath, "domotix_events.xml"))
        End If
    End Sub

    ''' <summary>
    ''' Runs a method of the module as a screen does, the dialogs taking e_answers, all of them.
    ''' </summary>
    Private Shared Sub run(ByVal e_method As String, ByVal e_param As Object, ByVal e_param2 As Object, ByVal ParamArray e_answers As Object())
        dialog.answer_with(e_answers)
        cls_binder.execute("domotique." & e_method, e_param, e_param2)
        Assert.Empty(dialog.answers)
    End Sub

    Private Shared Function rows(ByVal e_list As String) As List(Of Hashtable)
        Dim l_rows As New List(Of Hashtable)
        For Each l_data As cls_listview_data In CType(cls_binder.get_property("domotique", e_list), cls_property_list).value
            l_rows.Add(l_data.t_info)
        Next
        Return l_rows
    End Function

    Private Shared Function row(ByVal e_list As String, ByVal e_value As String, Optional ByVal e_key As String = "list_item_name") As Hashtable
        Return rows(e_list).Find(Function(r) r.ContainsKey(e_key) AndAlso CStr(r(e_key)) = e_value)
    End Function

    Private Shared Function state(ByVal e_component As String) As Integer
        Return CInt(row("list_component", e_component)("list_item_state"))
    End Function

    Private Shared Function unit(ByVal e_address As String) As Integer
        Return CInt(DwellNet.Cm11.levels(e_address))
    End Function

    Private Shared Function add_room(ByVal e_name As String) As String
        run("add_room", Nothing, Nothing, e_name, 11)
        Return CStr(row("list_room", e_name)("list_item_num"))
    End Function

    ''' <summary>
    ''' Adds a component to the room and configures it with e_settings (address, command, URLs).
    ''' </summary>
    Private Shared Function add_component(ByVal e_room As String, ByVal e_type As String, ByVal e_name As String, ByVal ParamArray e_settings As Object()) As String
        Dim l_room_index As Integer = rows("list_room").FindIndex(Function(r) CStr(r("list_item_num")) = e_room) - 1
        run("add_component", Nothing, Nothing, Array.IndexOf(types, e_type), l_room_index, e_name)
        Dim l_num As String = CStr(row("list_component", e_name)("list_item_num"))
        If e_settings.Length > 0 Then run("configure_component", l_num, Nothing, e_settings)
        Return l_num
    End Function

    ''' <summary>
    ''' Adds a scenario setting each component (number) to the level choice that follows it.
    ''' </summary>
    Private Shared Function add_scenario(ByVal e_name As String, ByVal ParamArray e_levels As Object()) As String
        run("add_scenario", Nothing, Nothing, e_name)
        Dim l_num As String = CStr(row("list_component", e_name)("list_item_num"))
        run("fill_scenario_actions", l_num, Nothing)
        For l_index As Integer = 0 To e_levels.Length - 1 Step 2
            run("customize_action_state", e_levels(l_index), Nothing, e_levels(l_index + 1))
        Next
        Return l_num
    End Function

    Private Shared Function scenario_index(ByVal e_name As String) As Integer
        Return rows("list_component").FindAll(Function(r) CStr(r("list_item_nature")) = "scenario").FindIndex(Function(r) CStr(r("list_item_name")) = e_name)
    End Function

    <Fact>
    Public Sub rooms_are_added_renamed_listed_with_their_lights_and_deleted()
        Dim l_room As String = add_room("Véranda")
        run("edit_room", l_room, Nothing, "Jardin d'hiver")
        add_component(l_room, "X10 LM12", "Spot")
        add_component(l_room, "WEB LAMP", "Guirlande")

        Assert.Null(row("list_room", "Véranda"))
        Assert.Equal("Salon", row("list_room", "Jardin d'hiver")("list_item_type"))
        Assert.Equal("Jardin d'hiver", row("list_component", "Spot")("list_item_room_name"))
        Assert.NotNull(row("list_component", "room_" & l_room & "_light", "list_item_num"))

        run("delete_room", l_room, Nothing, False)
        Assert.NotNull(row("list_room", "Jardin d'hiver"))
        run("delete_room", l_room, Nothing, True)
        Assert.Null(row("list_room", "Jardin d'hiver"))
        Assert.Null(row("list_component", "Spot"))
    End Sub

    <Fact>
    Public Sub components_of_each_type_are_added_configured_and_deleted()
        Dim l_room As String = add_room("Atelier")
        Dim l_mark As String = Path.Combine(test_env.new_temp_dir, "pompe")
        For Each l_type As String In types
            add_component(l_room, l_type, "C " & l_type)
            Assert.Equal(l_type, row("list_component", "C " & l_type)("list_item_type"))
        Next
        Dim l_lamp As String = CStr(row("list_component", "C X10 LW12")("list_item_num"))
        run("configure_component", l_lamp, Nothing, "G5")
        run("configure_component", row("list_component", "C EXE ACTION")("list_item_num"), Nothing, "touch " & l_mark)
        run("configure_component", row("list_component", "C WEB ACTION")("list_item_num"), Nothing, "http://relay.home.example/portail/open")

        run("component_do_on", l_lamp, Nothing)
        run("component_do_ok", row("list_component", "C EXE ACTION")("list_item_num"), Nothing)
        run("component_do_ok", row("list_component", "C WEB ACTION")("list_item_num"), Nothing)
        Assert.Equal(100, unit("G5"))
        Assert.Equal(100, state("C X10 LW12"))
        Assert.True(File.Exists(l_mark))
        Assert.Equal("open", File.ReadAllText(Path.Combine(Application.StartupPath, "web_data/home_relay/portail.txt")))

        run("delete_component", l_lamp, Nothing, False)
        Assert.NotNull(row("list_component", "C X10 LW12"))
        run("delete_component", l_lamp, Nothing, True)
        Assert.Null(row("list_component", "C X10 LW12"))
    End Sub

    <Fact>
    Public Sub control_reaches_the_units_and_the_state_shown_follows()
        Dim l_room As String = add_room("Salle à manger")
        Dim l_lamp As String = add_component(l_room, "X10 LM12", "Suspension", "B3")
        add_component(l_room, "X10 LM15", "Applique", "b4")
        Dim l_web As String = add_component(l_room, "WEB LAMP", "Bougies", "http://relay.home.example/bougies/on", "http://relay.home.example/bougies/off")

        run("component_do_on", l_lamp, Nothing)
        Assert.Equal(100, unit("B3"))
        run("component_set_level", l_lamp, 40)
        Assert.Equal(40, unit("B3"))
        Assert.Equal(40, state("Suspension"))
        run("component_do_minus", l_lamp, Nothing)
        Assert.Equal(15, state("Suspension"))
        run("component_do_plus", l_lamp, Nothing)
        Assert.Equal(40, unit("B3"))
        run("component_do_ok", l_lamp, Nothing)
        Assert.Equal(0, unit("B3"))

        run("component_do_ok", "room_" & l_room & "_light", Nothing)
        Assert.Equal(100, unit("B4"))
        Assert.Equal(100, state("Applique"))
        DwellNet.Cm11.opened.hear("B4 Dim30")
        Assert.Equal(70, state("Applique"))
        run("component_do_ok", "room_" & l_room & "_dark", Nothing)
        Assert.Equal(0, unit("B3") + unit("B4"))

        run("component_do_ok", l_web, Nothing)
        Assert.Equal("on", File.ReadAllText(Path.Combine(Application.StartupPath, "web_data/home_relay/bougies.txt")))
        Assert.Equal(1, state("Bougies"))
        run("component_do_off", l_web, Nothing)
        Assert.Equal("off", File.ReadAllText(Path.Combine(Application.StartupPath, "web_data/home_relay/bougies.txt")))
    End Sub

    <Fact>
    Public Sub cm15_controller_once_chosen_reports_the_level_reached()
        Dim l_pref As String = Path.Combine(Application.StartupPath, "pref/domotique/pref_domotique.xml")
        run("configure_x10", Nothing, Nothing, 0, 1, 1, 2, -1)
        Try
            Assert.Contains("CM15", File.ReadAllText(l_pref))
            Assert.Contains("COM3", File.ReadAllText(l_pref))
            Dim l_lamp As String = add_component(add_room("Bureau"), "X10 LM12", "Lampe bureau", "F1")

            run("component_set_level", l_lamp, 30)

            Assert.Equal(30, CInt(ActiveHomeScriptLib.ActiveHome.levels("F1")))
            Assert.Equal(30, state("Lampe bureau"))
        Finally
            run("configure_x10", Nothing, Nothing, 0, 0, 1, 0, -1)
        End Try
    End Sub

    <Fact>
    Public Sub scenario_is_made_played_and_deleted()
        Dim l_room As String = add_room("Chambre")
        Dim l_lamp As String = add_component(l_room, "X10 LM12", "Chevet", "C1")
        Dim l_heater As String = add_component(l_room, "X10 AM12", "Radiateur", "C2")
        run("component_do_on", l_heater, Nothing)
        Dim l_scenario As String = add_scenario("Nuit", l_lamp, 3, l_heater, 1)

        Assert.Equal("50 %", row("list_scenario_actions", "Chevet", "list_item_component_name")("list_item_level"))
        Assert.Equal("Off", row("list_scenario_actions", "Radiateur", "list_item_component_name")("list_item_level"))
        Assert.Equal(row("list_room", "Scénarios")("list_item_component_filter"), "list_item_room_id=" & CStr(row("list_component", "Nuit")("list_item_room_id")))

        run("play_scenario", l_scenario, Nothing)
        Assert.Equal(50, unit("C1"))
        Assert.Equal(0, unit("C2"))
        Assert.Equal(50, state("Chevet"))

        run("delete_scenario", l_scenario, Nothing, True)
        Assert.Null(row("list_component", "Nuit"))
    End Sub

    <Fact>
    Public Sub bell_on_the_powerline_rings_the_door_and_open_door_plays_its_scenario()
        Dim l_lock As String = add_component(add_room("Entrée"), "X10 AM12", "Gâche", "D2")
        add_scenario("Ouvrir", l_lock, 2)
        dialog.calls.Clear()
        run("open_door", Nothing, Nothing)
        Assert.Empty(dialog.calls)
        run("configure_door", Nothing, Nothing, 0, "x10 d1 100", 1, "http://relay.home.example/camera", 2, scenario_index("Ouvrir"), -1)
        Dim l_codes As New List(Of String)
        Dim l_handler As cls_binder.evt_event_raisedEventHandler = Sub(e_event, e_param) l_codes.Add(e_event.module & "." & e_event.code)
        AddHandler cls_binder.evt_event_raised, l_handler
        Try
            DwellNet.Cm11.opened.hear("D3 On")
            DwellNet.Cm11.opened.hear("D1 On")
        Finally
            RemoveHandler cls_binder.evt_event_raised, l_handler
        End Try

        Assert.Equal(New String() {"domotique.door_ring"}, l_codes.ToArray)
        Assert.Equal("Ouvrir", CType(cls_binder.get_property("domotique", "door_scenario"), cls_property_string).value)
        Assert.Equal(0, unit("D2"))
        run("open_door", Nothing, Nothing)
        Assert.Equal(100, unit("D2"))
    End Sub

    <Fact>
    Public Sub application_event_linked_to_a_scenario_plays_it()
        Dim l_lamp As String = add_component(add_room("Cuisine"), "X10 LM12", "Plafonnier", "E1")
        add_scenario("Accueil", l_lamp, 4)
        Dim l_event As String = CStr(row("list_events", "test_module.changed", "list_item_code")("list_item_num"))

        run("set_event_scenario", l_event, Nothing, scenario_index("Accueil") + 1)
        Assert.Equal("Accueil", row("list_events", "test_module.changed", "list_item_code")("list_item_scenario_name"))
        cls_binder.execute("test_module.add", 1, Nothing)

        Assert.Equal(75, unit("E1"))
    End Sub

    <Fact>
    Public Sub level_buttons_act_on_the_component_chosen_in_the_list_command_after_command_and_it_stays_drawn_as_chosen()
        test_env.start_program()
        dialog.install()
        Dim l_room As String = add_room("Garage")
        add_component(l_room, "X10 LM12", "Baladeuse", "G1")
        add_component(l_room, "X10 LM12", "Néon", "G2")
        cls_binder.execute("navigator.show_screen", "domotique", Nothing)
        Dim l_controls = AlriLor.cls_navigator.get_screen_by_name("domotique").controls

        AlriLor.cls_navigator.main_form.Invoke(Sub()
                                                    CType(l_controls.get_control_by_name("components"), AlriLor.cls_control_listview).current_index = rows("list_component").FindIndex(Function(r) CStr(r("list_item_name")) = "Néon")
                                                    l_controls.get_control_by_name("level75").do_ok()
                                                    l_controls.get_control_by_name("minus").do_ok()
                                                End Sub)
        Assert.Equal(50, unit("G2"))
        Assert.Equal(50, state("Néon"))
        Assert.False(CType(l_controls.get_control_by_name("components"), AlriLor.cls_control_listview).hide_selection)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub
End Class
