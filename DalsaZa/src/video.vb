' Runs a video player module: it keeps up to eight video folders in preferences, indexes them into
' a movie-information library, looks up film details on the internet, lets the user edit a film's
' record, and drives playback through a selectable player source. create_objects builds the
' preferences, the database file, the library and the explorer, search and indexer objects that
' share that library. declare_properties then exposes them as bound properties, and
' declare_methods registers each command under a name. The folder slots feed both the explorer
' roots and the indexer. Edits go through the video_to_edit table, and player events flow back
' into progress, play-state and stored-progress values.
Imports System.Threading
Imports DalsaZa.LansaVan
Imports DomotixTools
Imports ZalviVo

Partial Public Class video
    Inherits ZalviVo.DomotixModules.cls_module_player

#Region "properties"
    ''' <summary>
    ''' Created in create_objects and used by declare_properties and by the three playlist commands
    ''' in declare_methods, so those must run after create_objects or they dereference Nothing.
    ''' </summary>
    Private main_explorer As cls_main_video_explorer
    Public video_explorer As ZalviVo.DomotixProperties.cls_property_explorer
    Public video_ctrl As ZalviVo.DomotixProperties.cls_property_control
    ''' <summary>
    ''' Declared WithEvents so the evt_on_end, evt_playing_progress_info and
    ''' evt_playing_state_change handlers below attach to whichever manager is assigned here in
    ''' create_objects.
    ''' </summary>
    Public WithEvents obj_sources As DalsaZa.LansaVan.cls_video_source_manager
    Private video_lib As cls_video_lib

    ''' <summary>
    ''' Number of folder slots, stored as preferences "video_dir1" to "video_dir8"; every loop over
    ''' the slots runs 1 To this value.
    ''' </summary>
    Private Const k_directory_count As Integer = 8
    Private obj_indexer As cls_video_file_indexer
    Public is_looking_for_information As ZalviVo.DomotixProperties.cls_property_boolean
    Public is_random As ZalviVo.DomotixProperties.cls_property_boolean
    Private obj_search As cls_film_search_manager
    Private video_player_type As ZalviVo.DomotixProperties.cls_property_string
    Public is_dvd As ZalviVo.DomotixProperties.cls_property_boolean
    ''' <summary>
    ''' Read by store_movie_progress and the end handler to know which file's progress to save; this
    ''' class never assigns it.
    ''' </summary>
    Private current_video_path As String
    ''' <summary>
    ''' Holds the record currently being edited, filled by set_video_to_edit with the keys actors,
    ''' category, duration, image, num, path, realisator, seen_duration, synopsis, title and year;
    ''' the update and lookup methods read "path" and "title" from it.
    ''' </summary>
    Private video_to_edit As ZalviVo.DomotixProperties.cls_property_hashtable
#End Region

#Region "init"
    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("video", e_module_directory, e_pref_directory)
    End Sub

    ''' <summary>
    ''' Registers each command under its name with a delegate, a description and a parameter hint.
    ''' Me.video_explorer, video_ctrl and is_random are assigned in declare_properties, and
    ''' main_explorer in create_objects, so this method needs both of those to have run first.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        MyBase.declare_methods(e_methods)
        Me.video_explorer.declare_methods(e_methods)
        Me.video_ctrl.declare_methods(e_methods)
        e_methods.add("set_directories", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf set_directories), "Définir les répertoires vidéo", "Aucun")
        e_methods.add("set_movie_information", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf set_movie_information), "Recherche les infos du film sur internet", "Aucun")
        e_methods.add("resume_movie", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf resume_movie), "Reprendre le film la ou il a été arreté la dernière fois", "Chemin du film")
        e_methods.add("play_file", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf play_file), "Lire un film", "Chemin de la vidéo")
        e_methods.add("reinit_db", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf reinit_db), "Réinitialiser la base de données", "aucun")
        e_methods.add("check_directories_exist", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf check_directories_exist), "Verifie si les répertoires vidéos sont définis. SI ce n'est pas le cas, propose de les définir", "aucun")
        e_methods.add("import_movie_ant", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf import_movie_ant), "Importer une base de données Movie Ant", "aucun")
        e_methods.add("set_video_to_edit", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf set_video_to_edit), "définir la vidéo à editer", "chemin de la vidéo", "aucun")
        e_methods.add("update_movie_title", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf update_movie_title), "Mettre à jour le titre du film sélectionné", "aucun")
        e_methods.add("update_movie_duration", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf update_movie_duration), "Mettre à jour la durée du film sélectionné", "aucun")
        e_methods.add("update_movie_category", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf update_movie_category), "Mettre à jour la catégorie du film sélectionné", "aucun")
        e_methods.add("update_movie_actors", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf update_movie_actors), "Mettre à jour les acteurs du film sélectionné", "aucun")
        e_methods.add("update_movie_director", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf update_movie_director), "Mettre à jour le réalisateur du film sélectionné", "aucun")
        e_methods.add("update_movie_cover", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf update_movie_cover), "Mettre à jour l'image du film sélectionné", "aucun")
        e_methods.add("update_movie_information", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf update_movie_information), "Mettre a jour les infos du film sur internet", "Aucun")
        e_methods.add("store_movie_progress", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf store_movie_progress), "Stocker l'avancement d'un film", "chemin du film")
        e_methods.add("set_video_player_source", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf set_video_player_source), "Définir le player vidéo", "Définir le player vidéo")
        e_methods.add("configure_video_player", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf configure_video_player), "Configurer le player vidéo", "Configurer le player vidéo")
        e_methods.add("update_movie_cover_from_internet", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf update_movie_cover_from_internet), "Mettre a jour l'image du film en cherchant sur internet", "")
        e_methods.add("play_dvd", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf play_dvd), "Lire le dvd inséré", "")
        e_methods.add("set_progress_purcent", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf set_progress_purcent), "définir le pourcentage d'avancemetn de la vidéo", "%")
        e_methods.add("big_backward", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf big_backward), "grand retour", "Aucun")
        e_methods.add("big_forward", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf big_forward), "grand avance", "Aucun")
        e_methods.add("small_backward", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf small_backward), "petit retour", "Aucun")
        e_methods.add("small_forward", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf small_forward), "petit avance", "Aucun")
        ' These three commands bind directly to the playlist explorer's own methods instead of to
        ' wrappers in this class, so AddressOf captures the playlist_explorer instance that exists
        ' when this line runs.
        e_methods.add("add_item_in_playlist", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf Me.main_explorer.playlist_explorer.add_item_in_playlist), "Ajouter un film à la liste de lecture", "Chemin du film")
        e_methods.add("clear_item_in_playlist", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf Me.main_explorer.playlist_explorer.clear_item_in_playlist), "Retirer un film de la liste de lecture", "Position dans la liste")
        e_methods.add("validate_playlist", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf Me.main_explorer.playlist_explorer.validate_playlist), "Lire la liste de lecture dans l'ordre", "Position de départ")
        Me.is_random.declare_methods(e_methods)
    End Sub

#End Region

#Region "events"

#End Region


#Region "methods"

    ''' <summary>
    ''' Empties the library, then clears the indexer's scan date before relaunching the analysis, so
    ''' the indexer has no recorded scan date when it rebuilds the emptied database from the
    ''' configured folders.
    ''' </summary>
    Public Sub reinit_db(ByVal e_param As Object, ByVal e_param2 As Object)
        Me.video_lib.empty_db()
        obj_indexer.clear_scan_date()
        init_and_launch_analyse()

    End Sub

    ''' <summary>
    ''' Imports film records from a catalogue file picked by the user; cancelling the file selector
    ''' (empty name) leaves the library untouched.
    ''' </summary>
    Public Sub import_movie_ant(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim file_name As String
        file_name = cls_binder.dialog_manager.show_file_selector("Veuillez sélectionner la base movie ant")
        If file_name = "" Then
            Exit Sub

        End If
        cls_binder.dialog_manager.show_wait("Extraction des informations du catalogue Movie Ant")
        Dim movie_ant As New cls_movie_ant
        ' The catalogue is read in one pass through the shared scan method, and each returned
        ' record is then added to the library one at a time between the two wait messages.
        Dim lst_info As cls_movie_list = cls_movie_ant.scan_movie_ant_database(file_name)
        cls_binder.dialog_manager.show_wait("Insertion des données dans la base")
        Dim info As DalsaZa.cls_movie_tags
        For Each info In lst_info
            Me.video_lib.add_video_info(info)
        Next
        cls_binder.dialog_manager.close_wait()
        cls_binder.dialog_manager.show_info("Import Movie Ant réalisé avec succès")

    End Sub

    ''' <summary>
    ''' Only when every folder slot is empty does this close any open wait dialog and offer to open
    ''' set_directories; with at least one folder set it does nothing.
    ''' </summary>
    Public Sub check_directories_exist(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The wait dialog is closed first so that the yes/no question is not shown behind it.
        If does_directories_are_set() = False Then
            'on affiche le ppm pour indiquer qu'il n'y a pas de dossier
            cls_binder.dialog_manager.close_wait()
            If cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation("video", "confirm_set_directories")) = True Then
                set_directories(Nothing, Nothing)

            End If
        End If


    End Sub

    ''' <summary>
    ''' Loops so the user can edit several slots in one session; each pass rebuilds the list of the
    ''' eight slots, showing an empty slot as the translated "free place" label. Choosing an
    ''' occupied slot asks whether to change or delete it; choosing an empty one goes straight to
    ''' the folder selector.
    ''' </summary>
    Public Sub set_directories(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim list_user As ArrayList
        Dim i As Integer = 0
        Dim bRefresh As Boolean = False

        ' i starts at 0 only to enter the loop; show_choice later returns the 0-based list
        ' position or -1 on cancel.
        While (i <> -1)
            list_user = New ArrayList
            Dim j As Integer
            For j = 1 To k_directory_count
                Dim param As String
                param = pref.get_param("video_dir" & j.ToString)
                If param = "" Then
                    param = cls_translation.get_translation("video", "free_place")
                End If
                list_user.Add(param)
            Next

            i = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("video", "select_place_to_set"), list_user)
            If i = -1 Then
                Exit While

            End If
            Dim must_clear As Boolean
            ' The & operator binds more loosely than +, so i + 1 is computed first: picking the
            ' third entry returns 2 and addresses "video_dir3".
            If pref.get_param("video_dir" & i + 1) <> "" Then
                Dim tmp_list As New ArrayList
                tmp_list.Add(cls_translation.get_translation("video", "change_directory"))
                tmp_list.Add(cls_translation.get_translation("video", "delete_directory"))

                Dim rep As Integer = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("video", "title_action_for_directory"), tmp_list)
                If rep = -1 Then
                    Exit While

                End If
                ' rep 0 is the first option (change) and rep 1 the second (delete), matching the
                ' order the two labels were added to tmp_list.
                If rep = 0 Then
                    must_clear = False

                End If
                If rep = 1 Then
                    must_clear = True

                End If
            Else
                must_clear = False

            End If

            ' Deleting writes an empty string, which every slot loop in this class treats as
            ' unset.
            If must_clear = True Then
                pref.set_param("video_dir" & i + 1, "")
                pref.save()
                bRefresh = True

            Else
                Dim tmp As String = cls_binder.dialog_manager.show_directory_selector(cls_translation.get_translation("video", "select_directory_to_add"))
                If tmp = "" Then
                    ' Cancelling the directory selector ends the loop, as the Exit While above
                    ' does, so the slots saved in earlier passes are refreshed below.
                    Exit While

                End If
                ' Each change is saved immediately, so slots set in earlier passes persist even if
                ' a later pass is cancelled.
                pref.set_param("video_dir" & i + 1, tmp)
                pref.save()
                bRefresh = True

            End If

        End While


        'il faut re definir les répertoires de l'explorer
        If bRefresh = True Then
            ' The explorer roots and the indexer both read the slots, so both are rebuilt, and
            ' only when at least one slot was changed or deleted.
            init_explorer_root_folders()
            init_and_launch_analyse()

        End If

    End Sub

    ''' <summary>
    ''' Plays a file from the progress value the library holds for that path, as written by
    ''' store_movie_progress or by the end handler.
    ''' </summary>
    Public Sub resume_movie(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim path As String = e_param.ToString
        Dim progress_s As Integer = Me.video_lib.get_movie_progress(path)
        launch_video(path, progress_s)

    End Sub

    ''' <summary>
    ''' Plays a file from the start by passing 0 as the start value to launch_video.
    ''' </summary>
    Public Sub play_file(ByVal e_param As Object, ByVal e_param2 As Object)
        launch_video(e_param.ToString, 0)

    End Sub

    ''' <summary>
    ''' Lets the user choose among the available player sources. After switching, the source type
    ''' and control properties are refreshed so anything bound to them follows the new player;
    ''' cancelling keeps the current source.
    ''' </summary>
    Public Sub set_video_player_source(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim lst As ArrayList = Me.obj_sources.get_source_list
        Dim rep As Integer = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("video", "select_movie_player"), lst)
        If rep = -1 Then
            Exit Sub

        End If
        Me.obj_sources.set_source(lst(rep))
        Me.video_player_type.value = Me.obj_sources.current_source_type
        Me.video_ctrl.value = Me.obj_sources.current_source

    End Sub

    Public Sub configure_video_player(ByVal e_param As Object, ByVal e_param2 As Object)
        Me.obj_sources.current_source.configure()

    End Sub

    ''' <summary>
    ''' Non-numeric text is ignored. CByte rounds fractional text, so "50.6" becomes 51, and text
    ''' outside 0 to 255 raises OverflowException from CByte.
    ''' </summary>
    Public Sub set_progress_purcent(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNumeric(e_param.ToString) = True Then
            Me.obj_sources.current_source.MoveToPurcent(CByte(e_param.ToString))

        End If

    End Sub

    Public Sub big_forward(ByVal e_param As Object, ByVal e_param2 As Object)
        Me.obj_sources.current_source.bigforward()

    End Sub

    Public Sub small_forward(ByVal e_param As Object, ByVal e_param2 As Object)
        Me.obj_sources.current_source.forward()

    End Sub

    Public Sub big_backward(ByVal e_param As Object, ByVal e_param2 As Object)
        Me.obj_sources.current_source.bigbackward()

    End Sub

    Public Sub small_backward(ByVal e_param As Object, ByVal e_param2 As Object)
        Me.obj_sources.current_source.backward()

    End Sub

    ''' <summary>
    ''' Deletes the stored information for the edited path before starting the background lookup,
    ''' which adds a fresh record if a match is chosen.
    ''' </summary>
    Public Sub update_movie_information(ByVal e_param As Object, ByVal e_param2 As Object)
        Me.video_lib.delete_movie_info(video_to_edit.value.item("path").tostring)
        launch_thread_movie_information()

    End Sub

    ''' <summary>
    ''' Starts the background lookup for the film in video_to_edit, so set_video_to_edit must have
    ''' filled its "path" and "title" entries first.
    ''' </summary>
    Public Sub set_movie_information(ByVal e_param As Object, ByVal e_param2 As Object)
        launch_thread_movie_information()
    End Sub

    ''' <summary>
    ''' Runs the lookup on its own thread so the calling command returns at once; progress is
    ''' signalled through is_looking_for_information instead.
    ''' </summary>
    Private Sub launch_thread_movie_information()
        Dim t_find As New Thread(AddressOf thread_movie_information)
        t_find.Name = "thread_find_movie_information"
        t_find.Start()

    End Sub

    ''' <summary>
    ''' Searches by the file name without folder or extension, so "C:\films\Alien.avi" is searched
    ''' as "Alien". No match shows an alert and stops early without clearing the explorer cache. One
    ''' match is stored directly. Several matches let the user pick, and cancelling that choice
    ''' stores nothing.
    ''' </summary>
    Private Sub thread_movie_information()
        is_looking_for_information.value = True
        Dim tags As cls_movie_list = obj_search.current_source.get_propositions(IO.Path.GetFileNameWithoutExtension(Me.video_to_edit.value.item("path").tostring))
        Dim rep As Integer
        Select Case tags.count
            Case 0
                cls_binder.dialog_manager.show_alert(Nothing, "Aucune information trouvée sur Internet pour '" & Me.video_to_edit.value.item("title").tostring & "'", 5)
                Me.is_looking_for_information.value = False
                Exit Sub
            Case 1
                ' The proposition only carries a num; set_informations fetches the full record for
                ' it. path and title are then overwritten with the edited file's values, so the
                ' stored record stays tied to this file and keeps the user's title.
                tags(0) = Me.obj_search.current_source.set_informations(tags(0).num)
                tags(0).path = Me.video_to_edit.value.item("path").tostring
                tags(0).title = Me.video_to_edit.value.item("title").tostring
                Me.video_lib.add_video_info(tags(0))
            Case Else
                Dim lst As New ArrayList
                Dim tag As DalsaZa.cls_movie_tags
                For Each tag In tags
                    lst.Add(tag)
                Next
                rep = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("video", "select_film_from_list"), lst)
                If rep > -1 Then
                    ' rep indexes both lst and tags, which line up because lst was filled from
                    ' tags in the same order.
                    lst(rep) = Me.obj_search.current_source.set_informations(tags(rep).num)
                    CType(lst(rep), DalsaZa.cls_movie_tags).path = Me.video_to_edit.value.item("path").tostring
                    CType(lst(rep), DalsaZa.cls_movie_tags).title = Me.video_to_edit.value.item("title").tostring
                    Me.video_lib.add_video_info(CType(lst(rep), DalsaZa.cls_movie_tags))
                End If
        End Select
        ' After a stored or skipped choice, the explorer cache is cleared and the edit table is
        ' reloaded from the library, so the views show the new data; the busy flag is then
        ' cleared.
        main_explorer.raise_evt_clear_cache()
        set_video_to_edit(video_to_edit.value.item("path").tostring, Nothing)
        Me.is_looking_for_information.value = False

    End Sub

#End Region


#Region "properties"

    ''' <summary>
    ''' Creates the bound properties and registers them. It uses main_explorer and obj_sources, so
    ''' create_objects must already have run. The first explorer root setup also happens here,
    ''' because init_explorer_root_folders ends by updating video_explorer, which is only created in
    ''' this method.
    ''' </summary>
    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        MyBase.declare_properties(e_properties)
        Me.video_explorer = New ZalviVo.DomotixProperties.cls_property_explorer("video_explorer", Me.module_name, Me.main_explorer)
        e_properties.add(Me.video_explorer)
        Me.video_ctrl = New ZalviVo.DomotixProperties.cls_property_control("video_ctrl", Me.module_name, Me.obj_sources.current_source)
        e_properties.add(Me.video_ctrl)
        Me.is_random = New ZalviVo.DomotixProperties.cls_property_boolean("is_random", Me.module_name)
        e_properties.add(Me.is_random)
        Me.is_dvd = New ZalviVo.DomotixProperties.cls_property_boolean("is_dvd", Me.module_name)
        e_properties.add(Me.is_dvd)
        Me.is_looking_for_information = New ZalviVo.DomotixProperties.cls_property_boolean("is_looking_for_information", Me.module_name)
        ' Starts as False; only thread_movie_information sets it True, and it sets it back to
        ' False on every exit path it takes.
        Me.is_looking_for_information.value = False
        e_properties.add(Me.is_looking_for_information)
        Me.video_player_type = New ZalviVo.DomotixProperties.cls_property_string("video_player_type", Me.module_name)
        Me.video_player_type.value = Me.obj_sources.current_source_type
        e_properties.add(Me.video_player_type)
        Me.video_to_edit = New ZalviVo.DomotixProperties.cls_property_hashtable("video_to_edit", Me.module_name)
        e_properties.add(Me.video_to_edit)
        init_explorer_root_folders()

    End Sub
#End Region


#Region "others"
    ''' <summary>
    ''' Reloads the edit table from the library for the given path. When the library has no record,
    ''' the table keeps its previous contents, but the target is still told to update. Every update
    ''' method calls this after writing so the edit view shows the stored values.
    ''' </summary>
    Public Sub set_video_to_edit(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim info As cls_movie_tags = Me.video_lib.get_video_info(e_param.ToString)
        If Not IsNothing(info) Then
            ' Clear comes before the Add calls because Hashtable.Add throws on a key that is
            ' already present.
            Me.video_to_edit.value.Clear()
            Me.video_to_edit.value.Add("actors", info.actors)
            Me.video_to_edit.value.Add("category", info.category)
            Me.video_to_edit.value.Add("duration", info.duration)
            Me.video_to_edit.value.Add("image", info.image)
            Me.video_to_edit.value.Add("num", info.num)
            Me.video_to_edit.value.Add("path", info.path)
            Me.video_to_edit.value.Add("realisator", info.realisator)
            Me.video_to_edit.value.Add("seen_duration", info.seen_duration)
            Me.video_to_edit.value.Add("synopsis", info.synopsis)
            Me.video_to_edit.value.Add("title", info.title)
            Me.video_to_edit.value.Add("year", info.year)

        End If
        Me.video_to_edit.update_your_target()

    End Sub

    ''' <summary>
    ''' Prompts with the current title prefilled; an empty answer cancels. Otherwise it writes the
    ''' new title for the edited path, clears the explorer cache so listings are rebuilt, and
    ''' reloads the edit table. The next four methods follow the same steps for their own field.
    ''' </summary>
    Public Sub update_movie_title(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_title As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("video", "title_set_new_movie_title"), Me.video_to_edit.value.item("title").tostring)
        If new_title = "" Then
            Exit Sub

        End If
        Dim path As String = Me.video_to_edit.value.item("path").tostring
        Me.video_lib.update_movie_title(new_title, path)
        Me.main_explorer.raise_evt_clear_cache()
        set_video_to_edit(path, "")

    End Sub

    Public Sub update_movie_duration(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_duration As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("video", "title_set_new_movie_duration"), Me.video_to_edit.value.item("duration").tostring)
        If new_duration = "" Then
            Exit Sub

        End If
        Dim path As String = Me.video_to_edit.value.item("path").tostring
        Me.video_lib.update_movie_duration(new_duration, path)
        Me.main_explorer.raise_evt_clear_cache()
        set_video_to_edit(path, "")

    End Sub

    Public Sub update_movie_category(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_category As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("video", "title_set_new_movie_category"), Me.video_to_edit.value.item("category").tostring)
        If new_category = "" Then
            Exit Sub

        End If
        Dim path As String = Me.video_to_edit.value.item("path").tostring
        Me.video_lib.update_movie_category(new_category, path)
        Me.main_explorer.raise_evt_clear_cache()
        set_video_to_edit(path, "")

    End Sub

    Public Sub update_movie_actors(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_actors As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("video", "title_set_new_movie_actors"), Me.video_to_edit.value.item("actors").tostring)
        If new_actors = "" Then
            Exit Sub

        End If
        Dim path As String = Me.video_to_edit.value.item("path").tostring
        Me.video_lib.update_movie_actors(new_actors, path)
        Me.main_explorer.raise_evt_clear_cache()
        set_video_to_edit(path, "")

    End Sub

    Public Sub update_movie_director(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_director As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("video", "title_set_new_movie_realisator"), Me.video_to_edit.value.item("realisator").tostring)
        If new_director = "" Then
            Exit Sub

        End If
        Dim path As String = Me.video_to_edit.value.item("path").tostring
        Me.video_lib.update_movie_director(new_director, path)
        Me.main_explorer.raise_evt_clear_cache()
        set_video_to_edit(path, "")

    End Sub

    ''' <summary>
    ''' Unlike the keyboard-based updates, this also requires the selected image file to exist on
    ''' disk before storing it.
    ''' </summary>
    Public Sub update_movie_cover(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_cover As String = cls_binder.dialog_manager.show_image_selector(cls_translation.get_translation("video", "title_set_new_movie_cover"))
        If new_cover = "" Then
            Exit Sub

        End If
        If IO.File.Exists(new_cover) = False Then
            Exit Sub

        End If
        Dim path As String = Me.video_to_edit.value.item("path").tostring
        Me.video_lib.update_movie_cover(new_cover, path)
        Me.main_explorer.raise_evt_clear_cache()
        Me.set_video_to_edit(path, "")

    End Sub

    ''' <summary>
    ''' Searches images using the edited film's title and passes the chosen Image object, instead of
    ''' a file path, to update_movie_cover; a cancelled search returns Nothing and changes nothing.
    ''' </summary>
    Public Sub update_movie_cover_from_internet(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_cover As Image = cls_binder.dialog_manager.show_image_searcher(cls_translation.get_translation("video", "title_set_new_movie_cover"), Me.video_to_edit.value.item("title").tostring)
        If IsNothing(new_cover) = True Then
            Exit Sub

        End If
        Dim path As String = Me.video_to_edit.value.item("path").tostring
        Me.video_lib.update_movie_cover(new_cover, path)
        Me.main_explorer.raise_evt_clear_cache()
        Me.set_video_to_edit(path, "")

    End Sub

    ''' <summary>
    ''' Both overrides leave next and previous without effect in this module; moving along a
    ''' playlist happens in the end handler.
    ''' </summary>
    Public Overrides Sub [next](ByVal e_param As Object, ByVal e_param2 As Object)

    End Sub

    Public Overrides Sub previous(ByVal e_param As Object, ByVal e_param2 As Object)

    End Sub

    ''' <summary>
    ''' Saves the player's current time for the file in current_video_path and does nothing while
    ''' that path is Nothing. e_param is not read.
    ''' </summary>
    Public Sub store_movie_progress(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(Me.current_video_path) Then
            Me.video_lib.store_movie_progress(Me.current_video_path, CInt(obj_sources.current_source.CurrentTime))

        End If

    End Sub

    ''' <summary>
    ''' Resets the indexer's roots to the non-empty folder slots and starts an analysis. Used at
    ''' start-up, after slot changes and after a database reset.
    ''' </summary>
    Private Sub init_and_launch_analyse()
        obj_indexer.clear_root_folders()
        Dim i As Byte
        For i = 1 To k_directory_count
            Dim tmp As String = pref.get_param("video_dir" & i.ToString)
            If tmp <> "" AndAlso Not IsNothing(tmp) Then
                obj_indexer.add_root_folder(tmp)

            End If

        Next
        obj_indexer.analyse()

    End Sub

    ''' <summary>
    ''' Stores the progress or the seen value for the file that ended, raises the module's
    ''' "video_end" event, and then continues the playlist. In Visual Basic a Nothing string
    ''' compares equal to "", so both checks below skip a path that is Nothing as well as an empty
    ''' one.
    ''' </summary>
    Private Sub obj_sources_evt_on_end() Handles obj_sources.evt_on_end
        ' The end handler treats a stop with more than 300 s left (TotalTime minus CurrentTime, in
        ' milliseconds) as unfinished and keeps the position; otherwise it stores the fixed value
        ' 99999. For example, TotalTime 5400000 and CurrentTime 4000000 leaves 1400000, so 4000000
        ' is stored; CurrentTime 5200000 leaves 200000, so 99999 is stored.
        If obj_sources.current_source.TotalTime - obj_sources.current_source.CurrentTime > 300000 Then
            If Me.current_video_path <> "" Then
                Me.video_lib.store_movie_progress(Me.current_video_path, CInt(obj_sources.current_source.CurrentTime))
            End If
        Else
            If Me.current_video_path <> "" Then
                Me.video_lib.store_movie_progress(Me.current_video_path, cls_video_lib.k_seen)
            End If
        End If
        Me.raise_event("video_end", "")
        ' In a playlist, the next film follows the one that ended.
        If Me.main_explorer.playlist_explorer.current_index > -1 Then Me.main_explorer.playlist_explorer.play_item(Me.main_explorer.playlist_explorer.current_index + 1)

    End Sub

    ''' <summary>
    ''' Copies the player's progress report into the base player properties, the percentage as a
    ''' number and the three times as the strings the source supplies.
    ''' </summary>
    Private Sub obj_sources_evt_playing_progress_info(ByVal e_progress_purcent As Integer, ByVal e_elapsed_time As String, ByVal e_total_time As String, ByVal e_remaining_time As String) Handles obj_sources.evt_playing_progress_info
        Me.remaining_time.value = e_remaining_time
        Me.total_time.value = e_total_time
        Me.elapsed_time.value = e_elapsed_time
        Me.progress.value = e_progress_purcent

    End Sub

    ''' <summary>
    ''' Each of the three known states sets exactly one of is_playing, is_pause and is_stop to True;
    ''' any other state leaves all three as they were.
    ''' </summary>
    Private Sub obj_sources_evt_playing_state_change(ByVal e_state As cls_video_player_base.enum_play_state) Handles obj_sources.evt_playing_state_change
        Select Case e_state
            Case cls_video_player_base.enum_play_state.pause
                Me.is_playing.value = False
                Me.is_pause.value = True
                Me.is_stop.value = False
            Case cls_video_player_base.enum_play_state.playing
                Me.is_playing.value = True
                Me.is_pause.value = False
                Me.is_stop.value = False
            Case cls_video_player_base.enum_play_state.stopped
                Me.is_playing.value = False
                Me.is_pause.value = False
                Me.is_stop.value = True

        End Select

    End Sub

#End Region
    ''' <summary>
    ''' Always returns False for this module.
    ''' </summary>
    Public Overrides Function enable_sleep() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Adds three module events to the base ones; only "video_end" is raised in this class, from
    ''' the end handler.
    ''' </summary>
    Public Overrides Sub declare_events(ByRef e_events As ZalviVo.DomotixEvent.col_event)
        MyBase.declare_events(e_events)
        e_events.add(Me.module_name, "before_video_start", "Avant qu'une vidéo commence")
        e_events.add(Me.module_name, "after_video_start", "Apres qu'une video ait commencé")
        e_events.add(Me.module_name, "video_end", "Fin d'une vidéo")

    End Sub

    ''' <summary>
    ''' Registers the eight folder slots and the extension list as preferences, makes sure a
    ''' database file exists, then builds the library, explorer, search manager and indexer. The
    ''' library is shared by the explorer and the indexer, and the explorer, library and indexer all
    ''' receive the same extension list. It ends by launching the first folder analysis.
    ''' </summary>
    Public Overrides Sub create_objects()
        Dim i As Byte
        For i = 1 To k_directory_count
            pref.add_parameter("video_dir" & i.ToString, "", cls_pref.enum_parameter_type.directory, "Répertoire " & i.ToString, "Répertoire " & i.ToString & " contenant des images ou photos", True, "", "Tous")
        Next
        ' The default extension list is semicolon-separated, with a semicolon at each end as well.
        pref.add_parameter("allowed_extensions", ";avi;mpeg;mpg;mkv;wmv;dvix;divx;xvid;ps;ts;dvdmtx;ifo;iso;", cls_pref.enum_parameter_type.directory, "allowed_extensions", "extensions autorisées", True, "", "Tous")
        pref.save()

        Me.obj_sources = New DalsaZa.LansaVan.cls_video_source_manager

        'on verifie si le fichier db existe sinon on le crée
        Dim db_file As String = pref_directory & "movie_info.mdb"
        ' When the database file is missing from the preferences folder, a copy of the one in the
        ' module folder is placed there. A failed copy is only logged, and construction continues
        ' with the library pointed at the preferences folder.
        If IO.File.Exists(db_file) = False Then
            Try
                Dim default_db As String = Me.module_directory & "movie_info.mdb"
                IO.File.Copy(default_db, db_file)
            Catch ex As Exception
                ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "impossible de copier la base de données vidéo: " & ex.Message)
            End Try

        End If

        Me.video_lib = New cls_video_lib(Me.pref_directory, pref.get_param("allowed_extensions"))
        Me.main_explorer = New cls_main_video_explorer(Me.pref_directory, Me.video_lib, pref.get_param("allowed_extensions"))
        Me.obj_search = New DalsaZa.cls_film_search_manager(DomotixTools.cls_translation.language)
        Me.obj_indexer = New cls_video_file_indexer(pref.get_param("allowed_extensions"), Me.pref_directory, Me.video_lib, Me.obj_search)
        ' A playlist item always starts from position 0, the same way play_file does.
        AddHandler Me.main_explorer.playlist_explorer.evt_play_item, Sub(e_path As String) launch_video(e_path, 0)
        ' This handler uses video_explorer, which declare_properties creates, so it relies on that
        ' property existing by the time the playlist changes.
        AddHandler Me.main_explorer.playlist_explorer.evt_playlist_change, Sub() Me.video_explorer.update_your_target()
        init_and_launch_analyse()

    End Sub

#Region "explorer"
    ''' <summary>
    ''' Rebuilds the disk explorer roots from the non-empty folder slots. When none are set, it
    ''' falls back to partitions, the desktop, removable drives and CD drives so the explorer is
    ''' never left without roots.
    ''' </summary>
    Private Sub init_explorer_root_folders()
        Me.main_explorer.disk_explorer.remove_all_root_folder()
        Dim i As Byte

        For i = 1 To k_directory_count
            Dim directory As String = pref.get_param("video_dir" & i.ToString)
            If directory <> "" Then
                Me.main_explorer.disk_explorer.add_root_folder(directory)

            End If
        Next

        If Me.main_explorer.disk_explorer.root_folders.Count = 0 Then
            Me.main_explorer.disk_explorer.add_partitions()
            Me.main_explorer.disk_explorer.add_desktop()
            Me.main_explorer.disk_explorer.add_amovible_drives()
            Me.main_explorer.disk_explorer.add_cdrom()

        End If
        Me.video_explorer.update_your_target()

    End Sub
#End Region


#Region "player"

    Public Overrides Sub pause(ByVal e_param As Object, ByVal e_param2 As Object)
        obj_sources.current_source.pause()

    End Sub

    ''' <summary>
    ''' Resetting current_index to -1 first makes the end handler skip its playlist step, so an end
    ''' event after a user stop does not start the next item.
    ''' </summary>
    Public Overrides Sub [stop](ByVal e_param As Object, ByVal e_param2 As Object)
        Me.main_explorer.playlist_explorer.current_index = -1
        obj_sources.current_source.stop()

    End Sub

    Public Overrides Sub play(ByVal e_param As Object, ByVal e_param2 As Object)
        obj_sources.current_source.play()
    End Sub
#End Region

    ''' <summary>
    ''' Returns True at the first non-empty folder slot and False only when all eight are empty.
    ''' </summary>
    Private Function does_directories_are_set() As Boolean
        Dim i As Byte
        For i = 1 To k_directory_count
            Dim directory As String = pref.get_param("video_dir" & i.ToString)
            If directory <> "" Then
                Return True

            End If
        Next
        Return False


    End Function

End Class
