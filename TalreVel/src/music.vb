' A music player module for the host's player base. create_objects builds the audio player, music
' database, folder explorer, playlist, lyrics holder and file indexer, and starts indexing. The
' host then calls declare_properties and declare_methods, which publish and bind those objects, so
' create_objects must run first, and declare_properties before declare_methods because is_random
' is created there. Up to eight music folders live in the preferences audio_dir1 to audio_dir8;
' the same slots feed the explorer roots and the indexer. play reads the selected playlist entry,
' and the player's end-of-song event calls next, which selects another entry and plays it.
Imports ZalviVo
Imports DomotixTools
Imports Ripper


Public Class music
    Inherits DomotixModules.cls_module_player

    ''' <summary>
    ''' Explorer property wrapping main_explorer, created in declare_properties;
    ''' init_explorer_root_folders refreshes it, so that routine can only run once this field is
    ''' set.
    ''' </summary>
    Public music_explorer As DomotixProperties.cls_property_explorer

    ''' <summary>
    ''' Number of folder slots, keyed audio_dir1 to audio_dir8. The choice list in set_directories
    ''' has this many entries, so the zero-based index i picked there maps to the key
    ''' audio_dir(i+1).
    ''' </summary>
    Const k_directory_count As Integer = 8

    Dim audio_lib As cls_audio_lib
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to this player; evt_info_has_change is wired
    ''' separately with AddHandler in create_objects.
    ''' </summary>
    Private WithEvents audio_player As WellaVik.cls_audio_player
    Dim main_explorer As cls_main_music_explorer

    Dim obj_explorer As cls_audio_explorer
    Public current_song_genre As DomotixProperties.cls_property_string

    Dim obj_playlist As cls_playlist
    Dim obj_lyrics As cls_lyrics
    Dim obj_indexer As cls_audio_file_indexer

    Dim t_picture As System.Threading.Thread
    ''' <summary>
    ''' Replaced on each play; get_song_picture reads whichever tag object is current when it runs.
    ''' </summary>
    Dim current_mp3 As New cls_mp3tag

    ''' <summary>
    ''' Copied once from the preference in create_objects, in the form ";mp3;wma;...;" so each
    ''' extension sits between semicolons.
    ''' </summary>
    Public Shared allowed_extensions As String

    Dim playlist_directory As String

    Public is_random As DomotixProperties.cls_property_boolean

    Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("music", e_module_directory, e_pref_directory)
    End Sub

    ''' <summary>
    ''' Acts only when cls_audio_lib.empty_db returns True; otherwise nothing happens. The indexer's
    ''' scan date is cleared before the analysis is relaunched over the saved folders.
    ''' </summary>
    Sub reinit_db(ByVal e_param As Object, ByVal e_param2 As Object)
        If cls_audio_lib.empty_db() Then
            obj_indexer.clear_scan_date()
            init_and_launch_analyse()
        End If
    End Sub

    ''' <summary>
    ''' Dialog loop over the folder slots. Each pass lets the user pick a slot, then change or clear
    ''' it, saving the preference at once, until any dialog is cancelled.
    ''' </summary>
    Sub set_directories(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim i, i_pref As Integer
        Dim l_directories As ArrayList
        Dim is_delete_action As Boolean


        ' Starting at 0 lets the loop run at least once; -1 is the value show_choice returns on
        ' cancel.
        i = 0
        Do While i <> -1


            ' Rebuilt on each pass, so folders saved in an earlier pass show up in the next list.
            l_directories = New ArrayList
            For i_pref = 1 To k_directory_count
                Dim name As String
                name = pref.get_param("audio_dir" & i_pref)
                If name = "" Then
                    ' Empty slots are shown with a translated placeholder so the list always has
                    ' k_directory_count entries and positions stay aligned with the slot numbers.
                    name = DomotixTools.cls_translation.get_translation("music", "free_directory_place")
                End If
                l_directories.Add(name)
            Next i_pref

            'demande la place
            i = cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("music", "title_select_directory_place_to_set"), l_directories)
            ' Cancelling the slot choice ends the loop; the slots already saved are still applied
            ' after it.
            If i = -1 Then
                Exit Do

            End If
            'si une place libre a été sélectionnée, effacer le répertoire, sinon demander l'action à effectuer
            If pref.get_param("audio_dir" & i + 1) <> "" Then
                'demande s'il faut modifier ou supprimer le répertoire
                Dim l_actions As New ArrayList
                l_actions.Add(DomotixTools.cls_translation.get_translation("music", "change_directory"))
                l_actions.Add(DomotixTools.cls_translation.get_translation("music", "delete_directory"))

                Dim i_action As Integer
                i_action = cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("music", "title_action_for_directory"), l_actions)
                If i_action = -1 Then
                    'sortir !
                    Exit Do
                End If
                ' Index 0 is "change" and 1 is "delete", matching the order in which l_actions was
                ' filled.
                If i_action = 0 Then
                    is_delete_action = False
                End If
                If i_action = 1 Then
                    is_delete_action = True
                End If
            Else
                ' An empty slot has nothing to delete, so it goes straight to the folder selector.
                is_delete_action = False
            End If


            If is_delete_action Then
                ' Clearing a slot leaves a gap; the other slots keep their numbers, and every
                ' reader of audio_dir skips empty values.
                pref.set_param("audio_dir" & i + 1, "")
                pref.save()

            Else 'cas ou c'est une modif 

                Dim l_select_directory As String
                l_select_directory = cls_binder.dialog_manager.show_directory_selector(cls_translation.get_translation("music", "select_directory_to_add"))
                ' A cancelled choice ends the loop; the slots saved in earlier passes are applied
                ' below.
                If l_select_directory = "" Then
                    Exit Do
                End If

                ' E.g. picking the third list entry gives i = 2, so the folder is saved under
                ' audio_dir3.
                pref.set_param("audio_dir" & i + 1, l_select_directory)
                pref.save()

            End If
        Loop


        ' Runs after every exit from the loop, including cancel, so the explorer roots and the
        ' indexer always follow the saved slots.
        init_explorer_root_folders()
        init_and_launch_analyse()
    End Sub

    ''' <summary>
    ''' Asks only when all eight slots are empty. The wait dialog is closed before the yes/no
    ''' question, and a "yes" opens set_directories.
    ''' </summary>
    Sub check_directories_exist(ByVal e_param As Object, ByVal e_param2 As Object)
        If does_directories_are_set() = False Then
            cls_binder.dialog_manager.close_wait()
            If cls_binder.dialog_manager.show_yes_no(DomotixTools.cls_translation.get_translation("music", "alert_no_directory_set")) Then
                set_directories(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one file, or the matching files of one folder, to the playlist. The path comes from
    ''' e_param.
    ''' </summary>
    Sub add_item_in_playlist(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_path As String

        l_path = e_param.ToString
        If l_path.StartsWith("disk\") Then
            ' Replace removes every "disk\" in the string, not only the leading one; e.g.
            ' "disk\C:\Music\a.mp3" becomes "C:\Music\a.mp3".
            l_path = l_path.Replace("disk\", "")
        End If

        'on verifie que l'objet existe afin d'éviter d'alourdir la liste
        If System.IO.File.Exists(l_path) = True Then
            obj_playlist.add_item_in_playlist(l_path)
        End If

        If System.IO.Directory.Exists(l_path) Then
            For Each i_filename As String In System.IO.Directory.GetFiles(l_path)
                ' Files with no dot in their name have no extension and are skipped.
                If i_filename.LastIndexOf(".") > -1 Then
                    Dim extension As String
                    extension = i_filename.Substring(i_filename.LastIndexOf(".") + 1)
                    ' The extension, lowercased, is searched between ';' in the preference,
                    ' e.g. "FLAC" as ";flac;" in ";mp3;...;flac;". Only files directly in the folder
                    ' are added, not subfolders.
                    If pref.get_param("allowed_extensions").ToString.IndexOf(";" & extension.ToLower & ";") > -1 Then
                        obj_playlist.add_item_in_playlist(i_filename)
                    End If
                End If
            Next i_filename
        End If

        ' The list view is refreshed once after all additions, even when nothing was added.
        obj_playlist.list_playlist.update_your_target()

    End Sub


    Sub set_current_progress(ByVal e_param As Object, ByVal e_param2 As Object)
        ' CByte rounds a fractional value and throws for values outside 0 to 255; e.g. "50" seeks
        ' to 50 percent.
        audio_player.goto_purcent(CByte(e_param))
    End Sub

    Sub add_folder_in_playlist(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Replaces the playlist. Every path that main_explorer.get_file_list returns for the
        ' folder is added, with no extension filter here.
        obj_playlist.clear_playlist(Nothing, Nothing)
        For Each item As cls_explorer_item In main_explorer.get_file_list(e_param.ToString)
            obj_playlist.add_item_in_playlist(item.path)
        Next
    End Sub


    ''' <summary>
    ''' Needs create_objects to have run, since it fills fields of obj_playlist and obj_lyrics and
    ''' passes main_explorer to the explorer property.
    ''' </summary>
    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        MyBase.declare_properties(e_properties)
        obj_playlist.list_playlist = New DomotixProperties.cls_property_list("list_playlist", module_name)
        e_properties.add(obj_playlist.list_playlist)

        obj_playlist.list_saved_playlists = New DomotixProperties.cls_property_list("list_saved_playlists", module_name)
        e_properties.add(obj_playlist.list_saved_playlists)

        music_explorer = New DomotixProperties.cls_property_explorer("music_explorer", MyBase.module_name, main_explorer)
        e_properties.add(music_explorer)

        current_song_genre = New DomotixProperties.cls_property_string("current_song_genre", MyBase.module_name)
        e_properties.add(current_song_genre)

        obj_lyrics.current_song_lyrics = New DomotixProperties.cls_property_string("current_song_lyrics", MyBase.module_name)
        e_properties.add(obj_lyrics.current_song_lyrics)

        is_random = New DomotixProperties.cls_property_boolean("is_random", MyBase.module_name)
        e_properties.add(is_random)


        ' Placed after music_explorer is created, because init_explorer_root_folders calls its
        ' update_your_target.
        init_explorer_root_folders()

        ' The saved playlists can only be restored once their list properties exist.
        obj_playlist.restore_playlist()
        obj_playlist.fill_list_saved_playlist()
    End Sub


    Public Overrides Sub create_objects()
        For i_dir As Byte = 1 To k_directory_count
            pref.add_parameter("audio_dir" & i_dir, "", DomotixTools.cls_pref.enum_parameter_type.[string], "Répertoire " & i_dir, "Répertoire " & i_dir, True, "", "Tous")
        Next i_dir
        ' The leading and trailing semicolons of the default are what let add_item_in_playlist
        ' match ";ext;" for the first and last extensions.
        pref.add_parameter("allowed_extensions", ";mp3;wma;cda;ogg;ape;flac;m3u;m4a;mp4;mpc;", DomotixTools.cls_pref.enum_parameter_type.[string], "allowed_extensions", "extensions autorisées", True, "", "Tous")
        pref.save()

        audio_player = New WellaVik.cls_audio_player(45)
        ' Updates timing and progress properties each time the player reports new information.
        AddHandler audio_player.evt_info_has_change, AddressOf audio_player_evt_info_has_change

        Dim file_to_copy, file_destination As String
        Dim e_copy As Exception

        file_destination = pref_directory & "lorvelor_audio.mdb"

        ' The database is copied from the module folder only when the preferences folder has none,
        ' so an existing database is never overwritten. A failed copy is logged and startup
        ' continues.
        If System.IO.File.Exists(file_destination) = False Then
            Try
                file_to_copy = module_directory & "lorvelor_audio.mdb"
                System.IO.File.Copy(file_to_copy, file_destination)
            Catch e_copy
                cls_log.log(cls_log.enum_log_criticity.error, "impossible de copier la base de données audio: " & e_copy.Message)
            End Try

        End If

        allowed_extensions = pref.get_param("allowed_extensions")

        'create audio lib
        audio_lib = New cls_audio_lib(pref_directory, audio_player)

        obj_explorer = New cls_audio_explorer(audio_lib, pref.get_param("allowed_extensions"))
        obj_explorer.show_extension = False

        playlist_directory = module_directory & "playlist\"
        ' The playlist folder is created before cls_playlist and the main explorer are given its
        ' path.
        If System.IO.Directory.Exists(playlist_directory) = False Then
            System.IO.Directory.CreateDirectory(playlist_directory)
        End If
        obj_playlist = New cls_playlist(pref_directory, audio_player, audio_lib, playlist_directory, allowed_extensions)
        obj_lyrics = New cls_lyrics

        main_explorer = New cls_main_music_explorer(audio_lib, obj_explorer, playlist_directory)


        obj_indexer = New cls_audio_file_indexer(pref.get_param("allowed_extensions"), pref_directory, audio_lib)

        ' Indexing starts as soon as the objects exist, using the folder slots already saved.
        init_and_launch_analyse()
    End Sub

    ''' <summary>
    ''' Rebuilds the explorer roots from the non-empty slots. When none is set, it falls back to the
    ''' partitions, desktop, removable drives and CD drives.
    ''' </summary>
    Private Sub init_explorer_root_folders()
        obj_explorer.remove_all_root_folder()
        For i_dir As Byte = 1 To k_directory_count
            If pref.get_param("audio_dir" & i_dir) <> "" Then
                obj_explorer.add_root_folder(pref.get_param("audio_dir" & i_dir))
            End If
        Next i_dir
        If obj_explorer.root_folders.Count = 0 Then
            obj_explorer.add_partitions()
            obj_explorer.add_desktop()
            obj_explorer.add_amovible_drives()
            obj_explorer.add_cdrom()
        End If


        music_explorer.update_your_target()
    End Sub

    ''' <summary>
    ''' The player's transport, then the music folders, the playlist (with its list commands),
    ''' seeking and the random switch.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        MyBase.declare_methods(e_methods)
        e_methods.add("set_directories", AddressOf set_directories, "Choisir les dossiers de musique", "Aucun")
        e_methods.add("check_directories_exist", AddressOf check_directories_exist, "Demander les dossiers s'il n'y en a pas", "Aucun")
        e_methods.add("reinit_db", AddressOf reinit_db, "Réindexer la musique", "Aucun")
        e_methods.add("add_item_in_playlist", AddressOf add_item_in_playlist, "Ajouter un fichier ou un dossier à la playlist", "Chemin")
        e_methods.add("add_folder_in_playlist", AddressOf add_folder_in_playlist, "Remplacer la playlist par un dossier", "Chemin")
        e_methods.add("set_current_progress", AddressOf set_current_progress, "Avancer jusqu'a", "Pourcentage")
        e_methods.add("small_forward", AddressOf small_forward, "Avancer de 5 secondes", "Aucun")
        e_methods.add("big_forward", AddressOf big_forward, "Avancer de 20 secondes", "Aucun")
        e_methods.add("small_backward", AddressOf small_backward, "Reculer de 5 secondes", "Aucun")
        e_methods.add("big_backward", AddressOf big_backward, "Reculer de 20 secondes", "Aucun")
        e_methods.add("clear_playlist", AddressOf obj_playlist.clear_playlist, "Vider la playlist", "Aucun")
        e_methods.add("delete_current_item", AddressOf obj_playlist.delete_current_item, "Retirer le morceau choisi de la playlist", "Aucun")
        e_methods.add("save_playlist_to_m3u", AddressOf obj_playlist.save_playlist_to_m3u, "Enregistrer la playlist", "Aucun")
        e_methods.add("generate_playlist", AddressOf obj_playlist.generate_playlist, "Générer une playlist", "Aucun")
        e_methods.add("create_from_folder", AddressOf obj_playlist.create_from_folder, "Créer la playlist d'un dossier", "Chemin")
        e_methods.add("create_playlist_from_directory", AddressOf obj_playlist.create_playlist_from_directory, "Ajouter un dossier et ses sous-dossiers", "Chemin")
        obj_playlist.list_playlist.declare_methods(e_methods)
        is_random.declare_methods(e_methods)
    End Sub

    ''' <summary>
    ''' Plays the selected song of the playlist, shows its tags and hands the player to
    ''' current_playing.
    ''' </summary>
    Public Overrides Sub play(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Returns silently when no playlist entry is selected; the base play is reached only with
        ' an item.
        Dim l_item As DomotixProperties.cls_listview_data = obj_playlist.list_playlist.value.get_current_item()
        If IsNothing(l_item) Then Exit Sub
        MyBase.play(e_param, e_param2)
        current_mp3 = New cls_mp3tag
        current_mp3.init(audio_player, l_item.t_info("list_item_path").ToString)
        ' If the player refuses the file, the tags are not published, the current source is not
        ' changed and no music_start event is raised, although current_mp3 already points to the
        ' new file.
        If Not audio_player.play(current_mp3.path) Then Exit Sub
        current_title.value = current_mp3.title
        current_author.value = current_mp3.artist
        current_album.value = current_mp3.album
        current_song_genre.value = current_mp3.genre
        ' Registers this module as the active player.
        cls_current_playing.set_current_source(Me)
        raise_event("music_start", current_mp3.path)
    End Sub

    Public Overrides Sub pause(ByVal e_param As Object, ByVal e_param2 As Object)
        audio_player.pause()
    End Sub

    Public Overrides Sub [stop](ByVal e_param As Object, ByVal e_param2 As Object)
        audio_player.stop()
        Me.raise_event("music_stop", "")
    End Sub

    Private Sub small_forward(ByVal e_param As Object, ByVal e_param2 As Object)
        audio_player.small_forward()
    End Sub

    Private Sub big_forward(ByVal e_param As Object, ByVal e_param2 As Object)
        audio_player.big_forward()
    End Sub

    Private Sub small_backward(ByVal e_param As Object, ByVal e_param2 As Object)
        audio_player.small_backward()
    End Sub

    Private Sub big_backward(ByVal e_param As Object, ByVal e_param2 As Object)
        audio_player.big_backward()
    End Sub

    Private Sub audio_player_evt_playing_state_change(ByVal e_state As WellaVik.cls_audio_player.enum_play_state) Handles audio_player.evt_playing_state_change
        'poutre permettant de changer l'état des properties
        If IsNothing(is_pause) = False Then
            Select Case e_state
                Case WellaVik.cls_audio_player.enum_play_state.stopped
                    is_pause.value = False
                    is_playing.value = False
                    is_stop.value = True
                Case WellaVik.cls_audio_player.enum_play_state.playing
                    is_pause.value = False
                    is_playing.value = True
                    is_stop.value = False
                Case WellaVik.cls_audio_player.enum_play_state.pause
                    is_pause.value = True
                    is_playing.value = False
                    is_stop.value = False
                Case WellaVik.cls_audio_player.enum_play_state.unknown
            End Select
        End If
    End Sub

    Private Sub audio_player_evt_info_has_change()
        ' Errors from the player are logged here so they do not escape the event handler.
        Try
            remaining_time.value = audio_player.remaining_time()
            elapsed_time.value = audio_player.elapsed_time()
            total_time.value = audio_player.total_time()
            progress.value = audio_player.progress_purcent()
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur dans audio_player_evt_info_has_change : " & ex.Message)
        End Try
    End Sub

    Private Sub launch_picture_thread()
        ' The cover is cleared first, and any running lookup is aborted, so only one lookup runs
        ' and a late result for the previous song is not shown.
        current_cover.value = Nothing
        If Not (IsNothing(t_picture)) Then
            t_picture.Abort()
            t_picture = Nothing
        End If
        t_picture = New System.Threading.Thread(AddressOf get_song_picture)
        t_picture.Name = "thread_rechecher_image_chanson"
        t_picture.IsBackground = True
        t_picture.Start()
    End Sub

    Private Sub get_song_picture()
        Try
            ' Runs on the background thread and reads current_mp3 at that moment; failures are
            ' logged.
            current_cover.value = current_mp3.get_picture()
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la recherche de l'image pour la chanson: " & ex.Message)
        End Try

    End Sub

    'jouer la suivante quand la chanson est finie
    Private Sub audio_player_evt_audio_end() Handles audio_player.evt_audio_song_has_ended
        ' Because next calls play, playback keeps running through the playlist until play finds no
        ' selected entry.
        Me.next(Nothing, Nothing)
    End Sub

    'demande si les dossiers musiques sont configurés
    Private Function does_directories_are_set() As Boolean
        ' Returns True at the first non-empty slot; False only when all eight are empty.
        For i_dir As Byte = 1 To k_directory_count
            If pref.get_param("audio_dir" & i_dir) <> "" Then
                Return True
            End If
        Next

        Return False
    End Function

    'methodes hérité de l'interface IDisposable
    Public Overrides Sub Dispose()
        ' The database, the playlist and the player are released before the base class.
        audio_lib.Dispose()
        obj_playlist.Dispose()
        audio_player.Dispose()
        MyBase.Dispose()
    End Sub

    'prochaine chanson
    Public Overrides Sub [next](ByVal e_param As Object, ByVal e_param2 As Object)
        ' With random on, an entry is picked at random; otherwise the next one. Either way the
        ' selection is played at once.
        If is_random.value = False Then
            obj_playlist.list_playlist.select_next(Nothing, Nothing)
        Else
            obj_playlist.list_playlist.select_randomly(Nothing, Nothing)
        End If
        play(Nothing, Nothing)
    End Sub

    'recule d'une chanson dans la playlist
    Public Overrides Sub previous(ByVal e_param As Object, ByVal e_param2 As Object)
        ' With random on, "previous" also picks at random rather than going back through a
        ' history.
        If is_random.value = False Then
            obj_playlist.list_playlist.select_previous(Nothing, Nothing)
        Else
            obj_playlist.list_playlist.select_randomly(Nothing, Nothing)
        End If
        play(Nothing, Nothing)
    End Sub

    'lance l'analyse des dossiers, directories...
    Private Sub init_and_launch_analyse()
        ' Roots are cleared first so that slots emptied since the last run stop being indexed.
        obj_indexer.clear_root_folders()
        For i_dir As Byte = 1 To k_directory_count
            Dim directory_name As String

            directory_name = pref.get_param("audio_dir" & i_dir)
            If directory_name <> "" AndAlso Not (IsNothing(directory_name)) Then
                obj_indexer.add_root_folder(directory_name)
            End If

        Next i_dir

        obj_indexer.analyse()
    End Sub

    Public Overrides Function enable_sleep() As Boolean
        ' Always allows sleep while this module is loaded.
        Return True
    End Function

    Public Overrides Sub declare_events(ByRef e_events As DomotixEvent.col_event)
        MyBase.declare_events(e_events)
        ' music_start carries the played file's path; music_stop is raised from stop with an empty
        ' string.
        e_events.add(module_name, "music_start", "Lecture d'un fichier audio")
        e_events.add(module_name, "music_stop", "Fin de lecture d'un fichier audio")
    End Sub

End Class
