' Implements the TV player module on top of cls_module_player: it publishes its state as named
' properties, its commands as named methods with delegates, and five named events. The module
' drives the active source from cls_tv_source_manager, schedules recordings with
' cls_record_manager, reads the guide through shared cls_program_manager members and raises
' programme alerts through cls_program_notificator. Activating a source raises
' evt_source_has_change, whose handler rebuilds the channel list, the display control and the
' capability flags. show_channel records the shown channel in _current_channel and
' current_program, and a 30-second threading timer refreshes current_program from the guide.
' Recording state is never set by the commands themselves; it follows the source's
' evt_recording_state_change.
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo
Imports DomotixTools

Namespace MimeLor
Public Class tv
    Inherits cls_module_player

#Region "Properties"
    ''' <summary>
    ''' Holds one cls_listview_data per channel of the current source, keyed list_item_index,
    ''' list_item_name, list_item_code, list_item_epg_name, list_item_activated and list_item_image;
    ''' get_channel_code and notify_program search it.
    ''' </summary>
    Private WithEvents list_channel As cls_property_list
    ''' <summary>
    ''' This instance is used only for Dispose and as the target of the fill_guide and update_guide
    ''' delegates; guide lookups elsewhere go through shared members of cls_program_manager.
    ''' </summary>
    Private obj_guidetv As cls_program_manager
    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive the scheduled start and stop events of the
    ''' record manager.
    ''' </summary>
    Private WithEvents obj_records As cls_record_manager
    ''' <summary>
    ''' WithEvents so that evt_source_has_change reaches obj_tv_sources_evt_source_has_change.
    ''' </summary>
    Private WithEvents obj_tv_sources As cls_tv_source_manager
    Private WithEvents obj_notification As cls_program_notificator

    ''' <summary>
    ''' Channel last shown by show_channel; its code moves to last_channel_code when another channel
    ''' is shown, and tim_Tick and toggle_record read it.
    ''' </summary>
    Private _current_channel As cls_tv_channel
    ''' <summary>
    ''' Position of the shown channel, stored as text.
    ''' </summary>
    Private current_channel_index As cls_property_string
    ''' <summary>
    ''' Scratch value written by both tim_Tick and set_selected_channel_program; neither reads what
    ''' the other left there.
    ''' </summary>
    Private _current_program As cls_program
    ''' <summary>
    ''' Programme details of the shown channel; after show_channel it always carries list_item_code,
    ''' which is how tim_Tick finds the channel again.
    ''' </summary>
    Private current_program As cls_property_hashtable
    ''' <summary>
    ''' Same keys as current_program, but for a channel asked about through
    ''' set_selected_channel_program; the timer does not refresh it.
    ''' </summary>
    Private selected_channel_program As cls_property_hashtable
    ''' <summary>
    ''' Holds either the control returned by the current source or a placeholder label when no
    ''' source is active.
    ''' </summary>
    Private tv_ctrl As cls_property_control
    Public is_recording As cls_property_boolean
    Public current_source_name As cls_property_string
    ''' <summary>
    ''' Code of the channel shown before the current one; stays Nothing until a second channel has
    ''' been shown.
    ''' </summary>
    Private last_channel_code As String

    ''' <summary>
    ''' These three flags are copied from the current source each time a source is activated.
    ''' </summary>
    Private source_manage_navigation As cls_property_boolean
    Private source_manage_timeshifting As cls_property_boolean
    Private source_manage_pip As cls_property_boolean

    ''' <summary>
    ''' System.Threading.Timer runs tim_Tick on a thread-pool thread, not on the UI thread.
    ''' </summary>
    Private tim As System.Threading.Timer
    ''' <summary>
    ''' Kept in a field so that the callback delegate stays referenced as long as the timer does.
    ''' </summary>
    Private timerDelegate As System.Threading.TimerCallback
    ''' <summary>
    ''' Folder under the preference directory where channel logos are read and written.
    ''' </summary>
    Private logo_directory As String

    ''' <summary>
    ''' True only while a source is active; set by the source-change handler and by
    ''' check_source_tv_selected.
    ''' </summary>
    Private is_tv_source_selected As cls_property_boolean

    ''' <summary>
    ''' Digits typed so far through send_number, and the tick count of the last digit, used to group
    ''' digits typed within two seconds.
    ''' </summary>
    Private last_send_number As String
    Private last_send_number_tickcount As Int64
#End Region

    ''' <summary>
    ''' The body uses obj_records and obj_tv_sources, so create_objects must already have run; any
    ''' exception here is only logged and the module is left partly set up.
    ''' </summary>
    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("tv", e_module_directory, e_pref_directory)
        cls_log.log(cls_log.enum_log_criticity.info, "Constructeur TV")

        Try
            ' The folder is also copied into the shared cls_tv_channel.logo_directory, so every
            ' channel resolves its logo there and channel_change_logo writes there.
            logo_directory = pref_directory & "channel_logo\"
            cls_tv_channel.logo_directory = logo_directory

            cls_log.log(cls_log.enum_log_criticity.info, "TV: remplissage des enregistrements")
            ' Loads the stored records before a source is activated.
            obj_records.fill_records_list()

            cls_log.log(cls_log.enum_log_criticity.info, "TV: activation de la source")
            ' Reactivates the source saved under tv_source; a successful activation raises
            ' evt_source_has_change, which fills the channel list and the display control.
            obj_tv_sources.activate_source(pref.get_param("tv_source"))
        Catch ex As Exception
            ' Message and stack trace are written together as one error log entry.
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de l'instanciation du module TV: " & vbNewLine & ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

#Region "Overrides Dispose"
    ''' <summary>
    ''' The timer is disposed first so that no further ticks are queued while the helpers are
    ''' released; any exception is swallowed so that MyBase.Dispose still runs.
    ''' </summary>
    Public Overrides Sub Dispose()
        Try
            If Not IsNothing(tim) Then
                tim.Dispose()
                tim = Nothing
            End If
            obj_guidetv.Dispose()
            obj_guidetv = Nothing
            obj_records.Dispose()
            obj_records = Nothing
            obj_notification.Dispose()
            obj_notification = Nothing
        Catch ex As Exception

        End Try
        MyBase.Dispose()
    End Sub
#End Region

#Region "Overrides Declarations"
    ''' <summary>
    ''' Creates every property object and registers it; these fields stay Nothing until this runs,
    ''' so fill_channel_list, tim_Tick and the command methods depend on it. list_records is stored
    ''' on the record manager instance, while list_programs and generation_progress are shared
    ''' members of other classes.
    ''' </summary>
    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        MyBase.declare_properties(e_properties)
        obj_records.list_records = New cls_property_list("list_records", module_name)
        e_properties.add(obj_records.list_records)

        list_channel = New cls_property_list("list_channel", module_name)
        e_properties.add(list_channel)

        current_channel_index = New cls_property_string("current_channel_index", module_name)
        e_properties.add(current_channel_index)

        current_program = New cls_property_hashtable("current_program", module_name)
        e_properties.add(current_program)

        selected_channel_program = New cls_property_hashtable("selected_channel_program", module_name)
        e_properties.add(selected_channel_program)

        ' The control starts empty; the source-change handler fills it.
        tv_ctrl = New cls_property_control("tv_ctrl", module_name, Nothing)
        e_properties.add(tv_ctrl)

        is_recording = New cls_property_boolean("is_recording", module_name)
        e_properties.add(is_recording)

        current_source_name = New cls_property_string("current_source_name", module_name)
        e_properties.add(current_source_name)

        source_manage_navigation = New cls_property_boolean("source_manage_navigation", module_name)
        e_properties.add(source_manage_navigation)

        source_manage_timeshifting = New cls_property_boolean("source_manage_timeshifting", module_name)
        e_properties.add(source_manage_timeshifting)

        source_manage_pip = New cls_property_boolean("source_manage_pip", module_name)
        e_properties.add(source_manage_pip)

        is_tv_source_selected = New cls_property_boolean("is_tv_source_selected", module_name)
        e_properties.add(is_tv_source_selected)

        cls_program_manager.list_programs = New cls_property_list("list_programs", module_name)
        e_properties.add(cls_program_manager.list_programs)
        e_properties.add(cls_guidetv_generator.generation_progress)
    End Sub

    ''' <summary>
    ''' Each entry gives a method name, a delegate, a label and a parameter label; callers pass the
    ''' argument as e_param. AddressOf obj_tv_sources.x and obj_records.x bind the delegate to the
    ''' instance present at this call, so the helpers must exist first and a helper replaced later
    ''' would not be reached through these names.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        MyBase.declare_methods(e_methods)
        e_methods.add("show_channel", AddressOf show_channel, "Afficher une chaine", "Code de la chaine")
        e_methods.add("show_previous_channel", AddressOf show_previous_channel, "Revenir à la chaine précédente", "Aucun")
        e_methods.add("send_number", AddressOf send_number, "Taper un chiffre du numéro de la chaine", "Chiffre")
        e_methods.add("toggle_pip", AddressOf toggle_pip, "Incrustation", "Aucun")
        e_methods.add("check_source_tv_selected", AddressOf check_source_tv_selected, "Vérifier qu'une source est choisie", "Aucun")
        e_methods.add("select_tv_source", AddressOf obj_tv_sources.select_tv_source, "Choisir la source TV", "Aucun")
        e_methods.add("configure_current_source", AddressOf obj_tv_sources.configure_current_source, "Configurer la source TV", "Aucun")
        e_methods.add("navigate_up", AddressOf obj_tv_sources.navigate_up, "Haut", "Aucun")
        e_methods.add("navigate_down", AddressOf obj_tv_sources.navigate_down, "Bas", "Aucun")
        e_methods.add("navigate_left", AddressOf obj_tv_sources.navigate_left, "Gauche", "Aucun")
        e_methods.add("navigate_right", AddressOf obj_tv_sources.navigate_right, "Droite", "Aucun")
        e_methods.add("navigate_option", AddressOf obj_tv_sources.navigate_option, "Options", "Aucun")
        e_methods.add("navigate_ok", AddressOf obj_tv_sources.navigate_ok, "Valider", "Aucun")
        e_methods.add("manage_channels", AddressOf manage_channels, "Gérer les chaines", "Aucun")
        e_methods.add("reinit_source_channels", AddressOf reinit_source_channels, "Réinitialiser les chaines", "Aucun")
        e_methods.add("wizard_select_channels", AddressOf wizard_select_channels, "Choisir les chaines affichées", "Aucun")
        e_methods.add("channel_change_epg", AddressOf channel_change_epg, "Associer la chaine au guide", "Code de la chaine")
        e_methods.add("channel_change_position", AddressOf channel_change_position, "Changer la position de la chaine", "Code de la chaine")
        e_methods.add("channel_change_logo", AddressOf channel_change_logo, "Changer le logo de la chaine", "Code de la chaine")
        e_methods.add("channel_toggle_activated", AddressOf channel_toggle_activated, "Afficher ou masquer la chaine", "Code de la chaine")
        e_methods.add("toggle_record", AddressOf toggle_record, "Démarrer ou arrêter l'enregistrement", "Aucun")
        e_methods.add("record_program", AddressOf record_program, "Programmer l'enregistrement d'un programme", "Numéro du programme")
        e_methods.add("delete_record", AddressOf obj_records.delete_record, "Supprimer un enregistrement", "Numéro de l'enregistrement")
        e_methods.add("set_records_directory", AddressOf set_records_directory, "Changer le répertoire des enregistrements", "Aucun")
        e_methods.add("notify_program", AddressOf notify_program, "Prévenir au début d'un programme", "Numéro du programme")
        e_methods.add("set_selected_channel_program", AddressOf set_selected_channel_program, "Programme en cours de la chaine", "Code de la chaine")
        e_methods.add("fill_guide", AddressOf obj_guidetv.fill_guide, "Remplir le guide", "Aucun")
        e_methods.add("update_guide", AddressOf obj_guidetv.update_guide, "Mettre à jour le guide", "Aucun")
        ' The three list properties then add their own list methods to the same collection.
        list_channel.declare_methods(e_methods)
        obj_records.list_records.declare_methods(e_methods)
        cls_program_manager.list_programs.declare_methods(e_methods)
    End Sub

    ''' <summary>
    ''' raise_event looks the events up by these names, so pause, play, stop and the notification
    ''' handler must use the same strings.
    ''' </summary>
    Public Overrides Sub declare_events(ByRef e_events As DomotixEvent.col_event)
        MyBase.declare_events(e_events)
        e_events.add(module_name, "timeshifting_start", "Début du time shifting")
        e_events.add(module_name, "timeshifting_stop", "Fin du time shifting")
        e_events.add(module_name, "tv_start", "Démarrage de la TV")
        e_events.add(module_name, "tv_stop", "Fermeture de la TV")
        e_events.add(module_name, "notification_occured", "Alert sur commencement d'un programme TV")
    End Sub
#End Region

#Region "Overrides Transports"
    ''' <summary>
    ''' Works only while a source exists and the TV is playing. Each call toggles is_pause: from
    ''' playing, the first call sets it True, starts time shifting and raises timeshifting_start;
    ''' the next sets it False, stops time shifting and raises timeshifting_stop. The source's pause
    ''' is called in both directions before the time-shifting call.
    ''' </summary>
    Public Overrides Sub pause(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(cls_tv_source_manager.current_source) AndAlso is_playing.value Then
            cls_tv_source_manager.current_source.pause()
            is_pause.value = Not is_pause.value
            is_stop.value = False

            If is_pause.value = True Then
                cls_tv_source_manager.current_source.start_timeshifting()
                Me.raise_event("timeshifting_start", "")
            Else
                cls_tv_source_manager.current_source.stop_timeshifting()
                Me.raise_event("timeshifting_stop", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The base play runs even without a source; the flags change and tv_start is raised only when
    ''' a source is active.
    ''' </summary>
    Public Overrides Sub play(ByVal e_param As Object, ByVal e_param2 As Object)
        MyBase.play(Nothing, Nothing)
        If Not IsNothing(cls_tv_source_manager.current_source) Then
            cls_tv_source_manager.current_source.play()
            is_pause.value = False
            is_stop.value = False
            is_playing.value = True
            Me.raise_event("tv_start", "")
        End If
    End Sub

    ''' <summary>
    ''' With no source nothing happens and the flags keep their values.
    ''' </summary>
    Public Overrides Sub [stop](ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(cls_tv_source_manager.current_source) Then
            cls_tv_source_manager.current_source.stop()
            is_pause.value = False
            is_stop.value = True
            is_playing.value = False
            Me.raise_event("tv_stop", "")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Registers the two parameters and saves them, then reads them back to build the source
    ''' manager, so the source and records folder come from the saved preferences. The timer first
    ''' fires 30 000 ms after creation and then every 30 000 ms.
    ''' </summary>
    Public Overrides Sub create_objects()
        pref.add_parameter("tv_source", "", cls_pref.enum_parameter_type.directory, "allowed_extensions", "extensions autorisées", True, "", "Tous")
        pref.add_parameter("records_directory", "C:\", cls_pref.enum_parameter_type.directory, "records_directory", "Répertoire pour les enregistrements", True, "", "Tous")
        pref.save()

        obj_guidetv = New cls_program_manager(module_directory)
        obj_records = New cls_record_manager(pref_directory)
        obj_tv_sources = New cls_tv_source_manager(module_directory, pref.get_param("tv_source"), pref.get_param("records_directory"), pref_directory)
        obj_notification = New cls_program_notificator(pref_directory)

        timerDelegate = New System.Threading.TimerCallback(AddressOf tim_Tick)
        tim = New System.Threading.Timer(timerDelegate, Nothing, 30000, 30000)
    End Sub

    ''' <summary>
    ''' Rebuilds list_channel from scratch on every call, so edits to a channel show only after this
    ''' runs; update_your_target then pushes the new list to whatever is bound to it.
    ''' </summary>
    Private Sub fill_channel_list()
        Dim obj_channel As cls_tv_channel
        Dim col_channel As col_tv_channel

        ' With no source the list is cleared and stays empty.
        If IsNothing(cls_tv_source_manager.current_source) Then
            col_channel = New col_tv_channel
        Else
            col_channel = cls_tv_source_manager.current_source.get_channel_list(True)
        End If
        list_channel.value.Clear()

        For Each obj_channel In col_channel
            Dim lvd As New cls_listview_data

            lvd.add_info("list_item_index", obj_channel.position)
            lvd.add_info("list_item_name", obj_channel.name)
            lvd.add_info("list_item_code", obj_channel.code)
            lvd.add_info("list_item_epg_name", obj_channel.epg_name)
            lvd.add_info("list_item_activated", obj_channel.activated)
            ' The logo is looked up by channel name and also stored on the channel object itself.
            obj_channel.img = cls_tv_channel.get_channel_logo(obj_channel.name)
            lvd.add_info("list_item_image", obj_channel.img)
            list_channel.value.Add(lvd)
        Next

        list_channel.update_your_target()
    End Sub

    ''' <summary>
    ''' Linear search on position: the first row whose list_item_index equals e_index gives its
    ''' code, so index 12 returns the code of the channel at position 12. With no match the function
    ''' reaches its end and returns Nothing.
    ''' </summary>
    Private Function get_channel_code(ByVal e_index As Int32) As String
        Dim lvd As cls_listview_data

        For Each lvd In list_channel.value
            If CInt(lvd.t_info("list_item_index")) = e_index Then
                Return lvd.t_info("list_item_code").ToString
            End If
        Next
    End Function

    '*****************************************************
    '* Gestion des sources
    '*****************************************************
#Region "Source"
    'Gestion de la notification de source recue par la gestionnaire de source
    Private Sub obj_tv_sources_evt_source_has_change(ByVal e_src_name As String) Handles obj_tv_sources.evt_source_has_change
        ' The order matters: the new source name is saved, a wait dialog opens, the list and
        ' control are rebuilt, the recording handler is wired, the capability flags are copied,
        ' and only then does the wait dialog close.
        pref.set_param("tv_source", e_src_name)
        pref.save()
        cls_binder.dialog_manager.show_wait(cls_translation.get_translation("tv", "loading_tv_source", e_src_name))

        cls_log.log(cls_log.enum_log_criticity.info, "TV: remplissage de la liste des chaines")
        fill_channel_list()

        If Not IsNothing(cls_tv_source_manager.current_source) Then
            cls_log.log(cls_log.enum_log_criticity.info, "TV: chargement du control TV")
            tv_ctrl.value = cls_tv_source_manager.current_source.get_control
            is_tv_source_selected.value = True
        Else
            ' Placeholder shown in place of the TV control, white bold text centred on black.
            Dim lbl As New Windows.Forms.Label

            lbl.Text = "Aucune source sélectionnée"
            lbl.BackColor = Drawing.Color.Black
            lbl.ForeColor = Drawing.Color.White
            lbl.TextAlign = Drawing.ContentAlignment.MiddleCenter
            lbl.Font = New Drawing.Font("Microsoft Sans Serif", 20, Drawing.FontStyle.Bold, Drawing.GraphicsUnit.Point, CType(0, Byte))
            tv_ctrl.value = lbl
            is_tv_source_selected.value = False
        End If

        If Not IsNothing(cls_tv_source_manager.current_source) Then
            ' Removing before adding keeps the handler attached only once when the same source
            ' object is activated again; RemoveHandler on a handler that is not attached does
            ' nothing.
            RemoveHandler cls_tv_source_manager.current_source.evt_recording_state_change, AddressOf handler_recording_state_change
            AddHandler cls_tv_source_manager.current_source.evt_recording_state_change, AddressOf handler_recording_state_change
        End If

        If Not IsNothing(cls_tv_source_manager.current_source) Then
            ' records_directory is shared on cls_tv_source, so every source sees the saved folder.
            cls_tv_source.records_directory = pref.get_param("records_directory")
            source_manage_navigation.value = cls_tv_source_manager.current_source.source_manage_navigation
            source_manage_timeshifting.value = cls_tv_source_manager.current_source.source_manage_timeshifting
            source_manage_pip.value = cls_tv_source_manager.current_source.source_manage_pip
        End If
        ' Set even when no source is active, so it always reflects the last name received.
        current_source_name.value = e_src_name
        cls_binder.dialog_manager.close_wait()
    End Sub
#End Region

    ''' <summary>
    ''' show_choice returns the index of the chosen entry, in the order the four choices were added:
    ''' 0 select, 1 sort, 2 guide association, 3 reset. Any other result, such as a cancelled
    ''' dialog, exits without rebuilding the list.
    ''' </summary>
    Public Sub manage_channels(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(cls_tv_source_manager.current_source) Then
            Dim choices As ArrayList = New ArrayList
            Dim result As Int32

            choices.Add(cls_translation.get_translation("tv", "select_channels_to_display"))
            choices.Add(cls_translation.get_translation("tv", "title_sort_channels"))
            choices.Add(cls_translation.get_translation("tv", "title_set_channels_association"))
            choices.Add(cls_translation.get_translation("tv", "reinit_pref"))
            result = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("tv", "title_channels_management"), choices)

            Select Case result
                Case 0
                    cls_tv_source_manager.current_source.select_channels()
                Case 1
                    cls_tv_source_manager.current_source.order_channels()
                Case 2
                    cls_tv_source_manager.current_source.set_channels_association()
                Case 3
                    cls_tv_source_manager.current_source.delete_program_pref()
                Case Else
                    Exit Sub
            End Select
            cls_binder.dialog_manager.show_wait(cls_translation.get_translation("tv", "updating_channel_list"))
            fill_channel_list()
            cls_binder.dialog_manager.close_wait()
        End If
    End Sub

    ''' <summary>
    ''' Same reset as choice 3 of manage_channels, but only after a yes to the warning; any other
    ''' answer leaves the channels untouched.
    ''' </summary>
    Public Sub reinit_source_channels(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(cls_tv_source_manager.current_source) Then
            If cls_binder.dialog_manager.show_yes_no("Etes vous sur de vouloir réinitialiser les chaines ? Ceci écraser les réglages actuels des chaines (position, affichage, associations).") = False Then Exit Sub

            cls_tv_source_manager.current_source.delete_program_pref()
            cls_binder.dialog_manager.show_wait(cls_translation.get_translation("tv", "updating_channel_list"))
            fill_channel_list()
            cls_binder.dialog_manager.close_wait()
        End If
    End Sub

    ''' <summary>
    ''' Asks the current source to select channels, then rebuilds the list under a wait dialog.
    ''' </summary>
    Public Sub wizard_select_channels(ByVal e_param As Object, ByVal e_param2 As Object)
        cls_tv_source_manager.current_source.select_channels()
        cls_binder.dialog_manager.show_wait(cls_translation.get_translation("tv", "updating_channel_list"))
        fill_channel_list()
        cls_binder.dialog_manager.close_wait()
    End Sub

#Region "Control Chaines"
    ''' <summary>
    ''' Shows the channel whose code is e_param on the current source; the channel shown before is
    ''' kept for show_previous_channel. An unknown code changes nothing.
    ''' </summary>
    Public Sub show_channel(ByVal e_param As Object, ByVal e_param2 As Object)
        ' An empty parameter or a code missing from the source's list returns before any state
        ' changes.
        If IsNothing(cls_tv_source_manager.current_source) OrElse IsNothing(e_param) Then Exit Sub
        Dim channel As cls_tv_channel = cls_tv_source_manager.current_source.get_channel_list(True).get_channel_by_code(e_param.ToString)
        If IsNothing(channel) Then Exit Sub

        ' The previous code is saved only when a channel was already showing, so the first call
        ' leaves last_channel_code Nothing.
        If Not IsNothing(_current_channel) Then last_channel_code = _current_channel.code
        _current_channel = channel
        cls_tv_source_manager.current_source.show_channel(channel.code)
        is_playing.value = True
        is_stop.value = False
        is_pause.value = False
        ' The inherited current_author property carries the channel name for the TV module.
        current_author.value = channel.name
        current_channel_index.value = channel.position.ToString
        ' list_item_code tells the timer which channel's programme to show.
        current_program.value.Clear()
        current_program.value.Add("list_item_code", channel.code)
        current_program.update_your_target()
        ' Calling the timer callback directly fills the programme details at once instead of after
        ' up to 30 seconds.
        tim_Tick(Nothing)
    End Sub

    Public Sub show_previous_channel(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Since show_channel saves the code it leaves, repeated calls switch back and forth
        ' between two channels; with no previous channel the Nothing argument makes show_channel
        ' return at once.
        show_channel(last_channel_code, Nothing)
    End Sub

    ''' <summary>
    ''' Digits typed within 2000 ms of the previous one are appended: "1" then "2" 1500 ms later
    ''' gives "12"; a "2" sent 2500 ms later starts over with "2". The lookup runs on every digit,
    ''' so "1" may show position 1 before "12" shows position 12.
    ''' </summary>
    Public Sub send_number(ByVal e_param As Object, ByVal e_param2 As Object)
        If Environment.TickCount - last_send_number_tickcount > 2000 Then
            last_send_number = ""
        End If
        last_send_number &= e_param.ToString
        last_send_number_tickcount = Environment.TickCount

        ' The accumulated digits are read as the channel position to look up.
        Dim channel_code As String = get_channel_code(CInt(last_send_number))

        ' A missing position yields Nothing, which Visual Basic string comparison treats as equal
        ' to "", so no channel is shown.
        If channel_code <> "" Then
            show_channel(channel_code, Nothing)
        End If
    End Sub
#End Region

    '*****************************************************
    '* Gestion des notifications
    '*****************************************************
    Public Sub notify_program(ByVal e_param As Object, ByVal e_param2 As Object)
        ' get_program_from_id returns the programme with that id. An unknown id is logged and
        ' ignored.
        Dim program_notif As cls_program = cls_program_manager.get_program_from_id(CInt(e_param))

        If IsNothing(program_notif) Then
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur: impossible de retrouver le programme à partir de son numéro (" & e_param.ToString & ")")
            Exit Sub
        End If

        ' The guide names a channel by free text; it is matched against a row's name, guide name
        ' or code, and the first match replaces it with that row's code. With no match the
        ' programme keeps its original channel text.
        For Each lvd As cls_listview_data In list_channel.value
            If lvd.t_info("list_item_name").ToString = program_notif.channel Or lvd.t_info("list_item_epg_name").ToString = program_notif.channel Or lvd.t_info("list_item_code").ToString = program_notif.channel Then
                program_notif.channel = lvd.t_info("list_item_code").ToString
                Exit For
            End If
        Next
        ' The programme, with its channel possibly rewritten above, is handed to the notificator.
        obj_notification.add_notification(program_notif)
    End Sub

    Private Sub obj_notification_evt_program_notification(ByRef e_program As cls_program) Handles obj_notification.evt_program_notification
        ' The start time is formatted with the "t" short time pattern of the current culture.
        Dim message As String = cls_translation.get_translation("tv", "notification_occured", e_program.title, e_program.time_start.ToString("t"))

        ' Only a yes answer raises notification_occured, with the programme's channel as the event
        ' argument.
        If cls_binder.dialog_manager.show_yes_no(message) Then
            raise_event("notification_occured", e_program.channel)
        End If
    End Sub

    '*****************************************************
    '* Gestion de l'ordonnateur d'enregistrements
    '*****************************************************
#Region "Gestion des enregistrements"
    ''' <summary>
    ''' Scheduling needs a guide programme, an active source and a source channel whose guide name
    ''' matches the programme's channel name; each failure ends with a log entry or an info message
    ''' and nothing is scheduled.
    ''' </summary>
    Public Sub record_program(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim program As cls_program = cls_program_manager.get_program_from_id(CInt(e_param))
        Dim rec As cls_record
        Dim channel As cls_tv_channel

        If IsNothing(program) Then
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur: impossible de retrouver le programme à partir de son numéro (" & e_param.ToString & ")")
            Exit Sub
        End If

        rec = cls_record.create_from_program(program)

        If Not IsNothing(cls_tv_source_manager.current_source) Then
            rec.tv_source = cls_tv_source_manager.current_source.source_name
            channel = cls_tv_source_manager.current_source.get_channel_list(True).get_channel_by_epg_name(rec.channel_name)
            If Not IsNothing(channel) Then rec.channel_code = channel.code

            ' Nothing also compares equal to "" here, so a channel code that was never set is
            ' caught too.
            If rec.channel_code = "" Then
                cls_binder.dialog_manager.show_info(cls_translation.get_translation("tv", "unable_to_find_channel_unable_to_schedule_record", rec.channel_name))
            Else
                ' The folder setting is joined without a separator, so it has to end with one, as
                ' the default "C:\" does. Slashes and colons in the description become "-",
                ' slashes in the short date become "-", and the colon of the short time becomes
                ' "h", so a short time of 20:45 gives "20h45".
                rec.path = pref.get_param("records_directory") & rec.description.Replace("/", "-").Replace(":", "-") _
                    & " " & rec.time_start.ToShortDateString.Replace("/", "-") & " " & rec.time_start.ToShortTimeString.Replace(":", "h") & ".avi"
                ' add_record returns a Boolean; the success message is shown only when it returns
                ' True.
                If obj_records.add_record(rec) Then cls_binder.dialog_manager.show_info(cls_translation.get_translation("tv", "record_successfully_scheduled"))
            End If
        Else
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("tv", "no_tv_source_selected_unable_to_schedule_record"))
        End If
    End Sub

    ''' <summary>
    ''' is_recording is not changed here; it follows the source's evt_recording_state_change through
    ''' handler_recording_state_change, so it changes only when the source reports.
    ''' </summary>
    Public Sub toggle_record(ByVal e_param As Object, ByVal e_param2 As Object)
        If is_recording.value = True Then
            If Not IsNothing(cls_tv_source_manager.current_source) Then
                cls_tv_source_manager.current_source.stop_record()
                obj_records.end_record()
            End If
        Else
            ' A manual recording requires a channel being played on an active source; otherwise
            ' the user is told to view a channel first.
            If Not is_playing.value Or IsNothing(cls_tv_source_manager.current_source) Then
                cls_binder.dialog_manager.show_info(cls_translation.get_translation("tv", "to_start_manual_record_u_must_view_a_channel"))
                Exit Sub
            ElseIf Not IsNothing(cls_tv_source_manager.current_source) Then
                Dim manual_rec As New cls_record

                ' The description is built from the channel name and the current date and time,
                ' with slashes turned into "-" and colons into "h".
                manual_rec.description = current_author.value & " - " & Now.ToShortDateString.Replace("/", "-") & " " & Now.ToShortTimeString.Replace(":", "h")
                manual_rec.channel_code = _current_channel.code
                manual_rec.channel_name = current_author.value
                manual_rec.time_start = Now
                ' Start and stop are both the moment of creation, since a manual recording has no
                ' planned end.
                manual_rec.time_stop = Now
                manual_rec.record_type = enum_record_type.manual
                manual_rec.record_state = enum_record_state.started
                ' The replacements are repeated on the description so that a slash or colon in the
                ' channel name cannot reach the file path.
                manual_rec.path = pref.get_param("records_directory") & manual_rec.description.Replace("/", "-").Replace(":", "-") & ".avi"

                ' The record is added to the manager before the source starts recording it.
                obj_records.add_record(manual_rec)
                cls_tv_source_manager.current_source.start_record(manual_rec)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The parameter shadows the field of the same name, which is why the field is reached through
    ''' Me.
    ''' </summary>
    Private Sub handler_recording_state_change(ByVal is_recording As Boolean, ByVal e_record As cls_record)
        If Not IsNothing(e_record) Then
            Me.is_recording.value = is_recording
            If Me.is_recording.value Then
                cls_binder.dialog_manager.show_alert(Nothing, cls_translation.get_translation("tv", "record_started", e_record.description), 10)
            Else
                cls_binder.dialog_manager.show_alert(Nothing, cls_translation.get_translation("tv", "record_ended", e_record.description), 10)
            End If
        Else
            ' With no record, the state flag is left as it was and only an error is logged.
            cls_log.log(cls_log.enum_log_criticity.error, "Notification de fin d'enregistrement et parametre e_record vide :(")
        End If
    End Sub

    ''' <summary>
    ''' A recording already running is stopped first, so a scheduled recording takes over from a
    ''' manual one; with no active source the scheduled record is not started.
    ''' </summary>
    Private Sub obj_records_evt_scheduled_record_must_start(ByVal e_record As cls_record) Handles obj_records.evt_scheduled_record_must_start
        If Not IsNothing(cls_tv_source_manager.current_source) Then
            If is_recording.value Then cls_tv_source_manager.current_source.stop_record()
            cls_tv_source_manager.current_source.start_record(e_record)
        End If
    End Sub

    ''' <summary>
    ''' Stops whatever the source is recording, whichever record the event names.
    ''' </summary>
    Private Sub obj_records_evt_scheduled_record_must_stop(ByVal e_record As cls_record) Handles obj_records.evt_scheduled_record_must_stop
        If Not IsNothing(cls_tv_source_manager.current_source) Then
            cls_tv_source_manager.current_source.stop_record()
        End If
    End Sub
#End Region

#Region "Picture in Picture"
    ''' <summary>
    ''' Picture in picture is left entirely to the source; nothing happens without one.
    ''' </summary>
    Public Sub toggle_pip(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(cls_tv_source_manager.current_source) Then
            cls_tv_source_manager.current_source.toggle_pip()
        End If
    End Sub
#End Region

#Region "Determine if tv may close or not"
    ''' <summary>
    ''' Returns False only when the current source is recording and the user answers no; in every
    ''' other case quitting is allowed.
    ''' </summary>
    Public Overrides Function allow_to_quit() As Boolean
        If Not IsNothing(obj_tv_sources) AndAlso Not IsNothing(cls_tv_source_manager.current_source) AndAlso cls_tv_source_manager.current_source.is_recording Then
            If cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation("tv", "record_in_progress_quit_domotix_nevertheless")) Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function
#End Region

#Region "EPG"
    ''' <summary>
    ''' Fills selected_channel_program with the programme on air on the given channel, using the
    ''' same keys and formats as tim_Tick; when the guide has nothing, only a "no information" title
    ''' is set.
    ''' </summary>
    Private Sub set_selected_channel_program(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(cls_tv_source_manager.current_source) Then Exit Sub
        Dim channel_code As String = e_param.ToString
        Dim channel As cls_tv_channel

        If Not IsNothing(cls_tv_source_manager.current_source) Then
            channel = cls_tv_source_manager.current_source.get_channel_list(True).get_channel_by_code(channel_code)
        End If

        ' The channel found by code is passed to the guide to get its current programme.
        _current_program = cls_program_manager.get_channel_current_program(channel)
        selected_channel_program.value.Clear()
        If Not IsNothing(_current_program) Then
            selected_channel_program.value.Add("actors", _current_program.actors)
            selected_channel_program.value.Add("age_limit", _current_program.age_limit)
            selected_channel_program.value.Add("category", _current_program.category)
            selected_channel_program.value.Add("director", _current_program.director)
            selected_channel_program.value.Add("day", _current_program.day)
            selected_channel_program.value.Add("picture", _current_program.picture)
            selected_channel_program.value.Add("summary", _current_program.summary)
            selected_channel_program.value.Add("time_start", _current_program.time_start.ToString("t"))
            selected_channel_program.value.Add("time_stop", _current_program.time_stop.ToString("t"))
            selected_channel_program.value.Add("title", _current_program.title)
            selected_channel_program.value.Add("year", _current_program.year)
            ' Progress and duration come from the programme's own methods at the time of this call
            ' and are not refreshed later.
            selected_channel_program.value.Add("progress", _current_program.get_progress)
            selected_channel_program.value.Add("duration", _current_program.get_duration)
        Else
            selected_channel_program.value.Add("title", cls_translation.get_translation("tv", "no_information"))
        End If

        selected_channel_program.update_your_target()
    End Sub
    '*****************************************************
    '* ReglageS
    '*****************************************************
#Region "Reglages"
    ''' <summary>
    ''' The current folder is shown first and nothing changes unless the user answers yes; an empty
    ''' path from the folder selector also exits.
    ''' </summary>
    Public Sub set_records_directory(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim path As String

        If Not cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation("tv", "show_record_directory_and_propose_to_change", pref.get_param("records_directory"))) Then Exit Sub
        path = cls_binder.dialog_manager.show_directory_selector(cls_translation.get_translation("tv", "title_record_directory"))

        If path = "" Then Exit Sub
        pref.set_param("records_directory", path)
        pref.save()
        cls_binder.dialog_manager.show_info("Attention, il est conseillé de redémarrer Domotix après modification du répertoire des enregistrements (sauf pour la FreeTV).")

        ' The shared folder on cls_tv_source is updated only when a source is active; recordings
        ' already scheduled keep the path built when they were added.
        If Not IsNothing(cls_tv_source_manager.current_source) Then
            cls_tv_source.records_directory = path
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Empty for TV: channels are changed through show_channel, show_previous_channel and
    ''' send_number.
    ''' </summary>
    Public Overrides Sub [next](ByVal e_param As Object, ByVal e_param2 As Object)

    End Sub

    Public Overrides Sub previous(ByVal e_param As Object, ByVal e_param2 As Object)

    End Sub

    ''' <summary>
    ''' Called by the timer every 30 seconds and directly by show_channel. All exceptions are logged
    ''' and not rethrown; an unhandled exception on a thread-pool thread would end the process.
    ''' </summary>
    Private Sub tim_Tick(ByVal state As Object)
        Try
            Dim channel_code As String
            Dim channel As cls_tv_channel

            ' Before any channel has been shown the key is absent, and the tick does nothing.
            If Not IsNothing(current_program) AndAlso Not IsNothing(current_program.value) AndAlso current_program.value.ContainsKey("list_item_code") Then

                channel_code = current_program.value.Item("list_item_code").ToString
                If Not IsNothing(cls_tv_source_manager.current_source) Then
                    ' The channel is looked up in the source's list, or in the guide's own channel
                    ' list when no source is active.
                    channel = cls_tv_source_manager.current_source.get_channel_list(True).get_channel_by_code(channel_code)
                Else
                    channel = cls_program_manager.get_channel_list(True).get_channel_by_code(channel_code)
                End If
                _current_program = cls_program_manager.get_channel_current_program(channel)
                current_program.value.Clear()
                ' list_item_code is written back first so that the next tick can find the channel
                ' again, even when it has no programme now.
                current_program.value.Add("list_item_code", _current_channel.code)
                ' When the guide has no programme on air for the channel, only a title holding the
                ' "no information" text is set, as set_selected_channel_program does.
                If IsNothing(_current_program) Then
                    current_program.value.Add("title", cls_translation.get_translation("tv", "no_information"))
                    current_program.update_your_target()
                    Exit Sub
                End If
                ' The keys match those of set_selected_channel_program, so both hashtables can be
                ' shown the same way.
                current_program.value.Add("actors", _current_program.actors)
                current_program.value.Add("age_limit", _current_program.age_limit)
                current_program.value.Add("category", _current_program.category)
                current_program.value.Add("director", _current_program.director)
                current_program.value.Add("day", _current_program.day)
                current_program.value.Add("picture", _current_program.picture)
                current_program.value.Add("summary", _current_program.summary)
                current_program.value.Add("time_start", _current_program.time_start.ToString("t"))
                current_program.value.Add("time_stop", _current_program.time_stop.ToString("t"))
                current_program.value.Add("title", _current_program.title)
                current_program.value.Add("year", _current_program.year)
                current_program.value.Add("progress", _current_program.get_progress)
                current_program.value.Add("duration", _current_program.get_duration)
                current_program.update_your_target()
            End If
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la mise a jour des infos du programme TV en cours: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Edition des chaines"
    ''' <summary>
    ''' Lets the user pick a guide channel for the source channel whose code is given. The chosen
    ''' index is applied to a fresh call of get_as_arraylist, so it relies on that list keeping the
    ''' same order between the two calls; -1 means nothing was chosen.
    ''' </summary>
    Private Sub channel_change_epg(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(cls_tv_source_manager.current_source) Then Exit Sub

        If IsNothing(e_param) Then Exit Sub
        Dim code As String = e_param.ToString
        Dim channel As cls_tv_channel
        Dim channel_list As col_tv_channel
        Dim channel_selected As Int32

        channel = cls_tv_source_manager.current_source.get_channel_list(True).get_channel_by_code(code)
        channel_list = cls_program_manager.get_channel_list
        channel_selected = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("tv", "title_select_channel_to_associate_with", channel.name), channel_list.get_as_arraylist)

        If channel_selected > -1 Then
            cls_tv_source_manager.current_source.channel_set_association(channel.code, channel_list.get_as_arraylist()(channel_selected).ToString)
            fill_channel_list()
        End If
    End Sub

    ''' <summary>
    ''' The new position is asked in the range 1 to the number of source channels, starting at the
    ''' channel's current position; a result of -1 or less leaves it unchanged.
    ''' </summary>
    Private Sub channel_change_position(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(cls_tv_source_manager.current_source) Then Exit Sub

        If IsNothing(e_param) Then Exit Sub
        Dim code As String = e_param.ToString
        Dim channel As cls_tv_channel
        Dim result As Int32

        channel = cls_tv_source_manager.current_source.get_channel_list(True).get_channel_by_code(code)
        result = cls_binder.dialog_manager.show_numeric("Nouvelle position", 1, cls_tv_source_manager.current_source.get_channel_list(True).Count, channel.position, "", 1)

        If result > -1 Then
            cls_tv_source_manager.current_source.channel_set_position(channel.code, result)
            fill_channel_list()
        End If
    End Sub

    ''' <summary>
    ''' The chosen image replaces the GIF file named after the formatted channel name in the logo
    ''' folder, deleting the old file first.
    ''' </summary>
    Private Sub channel_change_logo(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(cls_tv_source_manager.current_source) Then Exit Sub

        If IsNothing(e_param) Then Exit Sub
        Dim code As String = e_param.ToString
        Dim result As Drawing.Image
        Dim file As String
        Dim channel As cls_tv_channel

        channel = cls_tv_source_manager.current_source.get_channel_list(True).get_channel_by_code(code)
        result = cls_binder.dialog_manager.show_image_searcher("Sélectionner le logo", "logo " & channel.name)

        If Not IsNothing(result) Then
            file = logo_directory & cls_tv_channel.format_channel_name(channel.name) & ".gif"
            If IO.File.Exists(file) Then IO.File.Delete(file)
            ' GDI+ gets a stream: given the path, it would not read it as the program's files do.
            Using l_stream As New IO.FileStream(file, IO.FileMode.Create)
                result.Save(l_stream, Drawing.Imaging.ImageFormat.Gif)
            End Using

            ' The cached image for that path is dropped so that fill_channel_list loads the new
            ' file rather than the old one.
            cls_image.from_cache.Remove(file)
            fill_channel_list()
        End If
    End Sub

    ''' <summary>
    ''' Toggling is left to the source; the list is rebuilt to show the new state.
    ''' </summary>
    Private Sub channel_toggle_activated(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(cls_tv_source_manager.current_source) Then Exit Sub

        If IsNothing(e_param) Then Exit Sub
        Dim code As String = e_param.ToString

        cls_tv_source_manager.current_source.channel_toggle_activated(code)
        fill_channel_list()
    End Sub
#End Region

#Region "Check TV Source"
    ''' <summary>
    ''' With no source the flag is cleared and the user may open the source selection; if a source
    ''' gets activated, the source-change handler sets the flag again.
    ''' </summary>
    Public Sub check_source_tv_selected(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(cls_tv_source_manager.current_source) Then
            is_tv_source_selected.value = False
            If cls_binder.dialog_manager.show_yes_no("Aucune source TV n'est sélectionnée. Souhaitez en sélectionner une maintenant ?") Then obj_tv_sources.select_tv_source(Nothing, Nothing)
        Else
            is_tv_source_selected.value = True
        End If
    End Sub
#End Region

#Region "Enable Sleep mode"
    ''' <summary>
    ''' The TV module always answers False.
    ''' </summary>
    Public Overrides Function enable_sleep() As Boolean
        Return False
    End Function
#End Region

End Class
End Namespace
