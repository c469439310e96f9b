' Runs an audio CD as a player module: it lists the drive's .cda tracks into a property list,
' plays them through an audio player and rips the disc through a ripper object. Disc insert and
' remove events recheck the drive and set cd_audio_inserted. Its change handler either rebuilds
' the track list or stops playback and clears album, author, cover and title. Each rebuild starts
' a single background lookup that uses cls_cddb to query a freedb server and writes the returned
' titles and track lengths onto the listed tracks by position. Player state events keep the pause,
' playing and stop flags in step with the player.
Imports ZalviVo
Imports DomotixTools
Imports ZalviVo.DomotixProperties
Imports Freedb


Public Class cdaudio
    Inherits ZalviVo.DomotixModules.cls_module_player

    Public list_tracks As cls_property_list

    ''' <summary>
    ''' A new ripper is assigned on each rip_cd call; because the field is WithEvents, the Handles
    ''' clause on obj_rip_evt_progress_change follows the new instance automatically.
    ''' </summary>
    Public WithEvents obj_rip As cls_rip_cd
    Public rip_progress As cls_property_string
    Private obj_cddb As cls_cddb
    ''' <summary>
    ''' Holds the CDDB lookup thread while it runs. get_cddb_information sets it back to Nothing on
    ''' every exit path, so a non-Nothing value means a lookup is still in progress.
    ''' </summary>
    Private t As System.Threading.Thread
    Private WithEvents audio_player As WellaVik.cls_audio_player
    Public WithEvents cd_audio_inserted As cls_property_boolean
    Public is_looking_for_cddb As cls_property_boolean
    ''' <summary>
    ''' Index of the last track that play actually started; play compares it with the current
    ''' selection to choose between resuming and starting a track.
    ''' </summary>
    Private last_played_index As Integer = -1

    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("cdaudio", e_module_directory, e_pref_directory)
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        MyBase.declare_properties(e_properties)

        ' The drive letter is captured once here, while the other methods read
        ' cls_cd_drive.cd_drive_letter each time they run.
        obj_cddb = New cls_cddb(cls_cd_drive.cd_drive_letter)

        audio_player = New WellaVik.cls_audio_player(5)
        ' evt_info_has_change is wired by hand because its handler has no Handles clause; the
        ' player's other two events are bound through WithEvents.
        AddHandler audio_player.evt_info_has_change, AddressOf audio_player_evt_info_has_change

        
        list_tracks = New ZalviVo.DomotixProperties.cls_property_list("list_tracks", Me.module_name)
        e_properties.add(list_tracks)

        rip_progress = New ZalviVo.DomotixProperties.cls_property_string("rip_progress", Me.module_name)
        e_properties.add(rip_progress)

        is_looking_for_cddb = New ZalviVo.DomotixProperties.cls_property_boolean("is_looking_for_cddb", Me.module_name)
        is_looking_for_cddb.value = False
        e_properties.add(is_looking_for_cddb)

        cd_audio_inserted = New cls_property_boolean("cd_audio_inserted", Me.module_name)
        ' The initial state comes from scanning the drive at declaration time; later changes come
        ' from handler_cd_event.
        cd_audio_inserted.value = check_cd_audio_inserted()
        e_properties.add(cd_audio_inserted)

    End Sub
    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        MyBase.declare_methods(e_methods)

        e_methods.add("rip_cd", AddressOf rip_cd, "Rip un CD", "Aucun")
        e_methods.add("set_current_progress", AddressOf set_current_progress, "Avancer jusqu'a", "Pourcentage")

    End Sub
    Public Overrides Sub create_objects()
        MyBase.create_objects()
        ' The CD texts (here and in cls_rip_cd) are in the music module's file, which this module reads too.
        cls_translation.register_file("music", module_directory & "translation_music.xml")

        ' Insert and remove share one handler, because it just rescans the drive and lets the
        ' property's change event choose what to do.
        AddHandler cls_cd_detection.instance.cd_inserted, AddressOf handler_cd_event
        AddHandler cls_cd_detection.instance.cd_removed, AddressOf handler_cd_event

    End Sub
    

    'recupere les fichier sur la drive definie dans la config
    Public Sub update_cd_audio_tracks(ByVal e_param, ByVal e_param2)
        Dim drive_letter As String = cls_cd_drive.cd_drive_letter

        list_tracks.clear()

        If drive_letter <> "" Then ' La drive est valorisé
            Try

                If IO.Directory.Exists(drive_letter) Then
                    Dim filename As String
                    ' Listed in track order, as the drive lists them, so that the CDDB titles land on
                    ' their tracks.
                    Dim l_files As String() = IO.Directory.GetFiles(drive_letter, "*.cda")
                    Array.Sort(l_files)
                    For Each filename In l_files
                        ' Worked example: a path ending in "\Track01.cda" gives the display name
                        ' "Track01", which stays in place until CDDB supplies a title.
                        Dim file_title As String = filename.Substring(filename.LastIndexOf("\") + 1)
                        file_title = file_title.Replace(".cda", "")
                        Dim p_list_item_datas = New cls_listview_data
                        p_list_item_datas.add_info("list_item_path", filename)
                        p_list_item_datas.add_info("list_item_name", file_title)
                        p_list_item_datas.add_info("list_item_duration", "?") ' Calé ici pour l'instant car pas d'autre solutions...
                        list_tracks.add_item(p_list_item_datas, False)
                    Next
                End If
            Catch ex As Exception
                ' Tracks added before the failure stay in the list.
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible d'accéder au lecteur CD: " & drive_letter)
            End Try
        End If
        list_tracks.update_your_target()

        ' On lance la récuperation des données par cddb
        If IsNothing(t) Then
            ' Only one lookup runs at a time; a running lookup writes into whatever list_tracks
            ' holds when it reaches its loop.
            t = New System.Threading.Thread(AddressOf get_cddb_information)
            t.Name = "thread_cddb"
            ' As a background thread it does not keep the process alive at shutdown.
            t.IsBackground = True
            t.Start()
        Else
            cls_log.log(cls_log.enum_log_criticity.debug, "Une recherche cddb est déja en cours...")
        End If

    End Sub

    Public Sub rip_cd(ByVal e_param, ByVal e_param2)
        obj_rip = New cls_rip_cd
        obj_rip.cd_path = cls_cd_drive.cd_drive_letter
        obj_rip.lame_path = module_directory & "lame\"

        ' Création du répertoire temporaire
        Dim temp_output As String = Environment.GetEnvironmentVariable("TEMP") & "\wave\"
        ' The temporary wave folder is deleted with all its contents and then recreated, so no
        ' files from an earlier rip remain.
        If IO.Directory.Exists(temp_output) Then
            IO.Directory.Delete(temp_output, True)
        End If
        IO.Directory.CreateDirectory(temp_output)

        obj_rip.rip(temp_output, obj_cddb)

    End Sub
    Private Sub obj_rip_evt_progress_change(ByVal e_message As String) Handles obj_rip.evt_progress_change
        rip_progress.value = e_message
    End Sub

    ''' <summary>
    ''' Runs on thread t. is_looking_for_cddb is true for the duration of the lookup and is set back
    ''' to false on each way out.
    ''' </summary>
    Private Sub get_cddb_information()
        Dim t_track_cpt As Integer
        Dim p_list_item_datas As cls_listview_data
        Try
            is_looking_for_cddb.value = True

            ' On failure the list keeps its file names and "?" durations.
            If Not obj_cddb.get_list() Then
                t = Nothing
                is_looking_for_cddb.value = False
                Exit Sub
            End If

            ' on set le titre de l'album
            current_album.value = obj_cddb.cdEntry.Title

            ' on set le nom de l'auteur
            current_author.value = obj_cddb.cdEntry.Artist

            ' On va renseigner la liste avec les infos fournies par cddb
            For t_track_cpt = 0 To obj_cddb.cdEntry.NumberOfTracks - 1
                ' On récupere l'item en cours
                p_list_item_datas = list_tracks.value.item(t_track_cpt)
                ' Titles are matched purely by position in the sorted list, and only entries that
                ' exist at that index are updated.
                If Not IsNothing(p_list_item_datas) Then
                    ' On set le nom de la track
                    p_list_item_datas.t_info("list_item_name") = obj_cddb.cdEntry.Tracks(t_track_cpt).Title
                    ' On set la durée de la track
                    If obj_cddb.t_duration.Count > t_track_cpt Then
                        ' t_duration holds one value in seconds per disc track, recorded by
                        ' get_list. The Count check keeps an entry with more tracks than recorded
                        ' durations from indexing past the end.
                        p_list_item_datas.t_info("list_item_duration") = cls_tools.second_to_time(CInt(obj_cddb.t_duration(t_track_cpt)), False, False)
                    End If
                End If
            Next
            ' The target is refreshed once, after all titles and durations have been written.
            list_tracks.update_your_target()
            is_looking_for_cddb.value = False

            ' The cover is fetched after the lookup flag is cleared, so the list shows as finished
            ' before the cover arrives.
            current_cover.value = cls_cover.get_cover(current_author.value, current_album.value, "")
            t = Nothing
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la recherche cddb: " & ex.Message)
            ' get_list closes the drive on its own exit paths; this call covers exceptions raised
            ' after it returned.
            obj_cddb.UnloadCD()
            t = Nothing
        End Try
        ' Clears the flag again, covering the exception path.
        is_looking_for_cddb.value = False

    End Sub

    ''' <summary>
    ''' Moving the selection changes the index that play compares with last_played_index, so the new
    ''' track starts instead of resuming.
    ''' </summary>
    Public Overrides Sub [next](ByVal e_param, ByVal e_param2)
        list_tracks.select_next(Nothing, Nothing)
        play(Nothing, Nothing)
    End Sub
    Public Overrides Sub previous(ByVal e_param, ByVal e_param2)
        list_tracks.select_previous(Nothing, Nothing)
        play(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Plays the selected track; on the track that was paused, playing goes on from there.
    ''' </summary>
    Public Overrides Sub play(ByVal e_param, ByVal e_param2)
        Dim l_track As cls_listview_data = list_tracks.value.get_current_item()
        If IsNothing(l_track) Then Exit Sub
        ' When paused on the track that was last started, only the player's pause is called. The
        ' base play, the title and the start event are skipped.
        If is_pause.value AndAlso last_played_index = list_tracks.value.selected_index Then
            audio_player.pause()
            Exit Sub
        End If
        MyBase.play(e_param, e_param2)
        ' If the player rejects the path, the base play has already run, but the index, title,
        ' current source and event keep their old values.
        If Not audio_player.play(l_track.t_info("list_item_path").ToString) Then Exit Sub
        last_played_index = list_tracks.value.selected_index
        current_title.value = l_track.t_info("list_item_name").ToString
        cls_current_playing.set_current_source(Me)
        raise_event("cd_audio_start", current_title.value)
    End Sub
    Public Overrides Sub [stop](ByVal e_param, ByVal e_param2)
        ' last_played_index is not reset here. The Stopped state event clears is_pause, so the
        ' next play starts the track again.
        audio_player.stop()
        raise_event("cd_audio_stop", "")
    End Sub
    Public Overrides Sub pause(ByVal e_param, ByVal e_param2)
        audio_player.pause()
    End Sub
    

    Overrides Sub Dispose()
        MyBase.Dispose()
        obj_cddb = Nothing
        obj_rip = Nothing
        audio_player.Dispose()
        ' The detection object is shared through its instance. Its handlers are removed before it
        ' is disposed, so no further disc events reach this module.
        If Not IsNothing(cls_cd_detection.instance) Then
            RemoveHandler cls_cd_detection.instance.cd_inserted, AddressOf handler_cd_event
            RemoveHandler cls_cd_detection.instance.cd_removed, AddressOf handler_cd_event
            cls_cd_detection.instance.Dispose()
        End If
    End Sub
    Private Sub audio_player_evt_playing_state_change(ByVal e_state As WellaVik.cls_audio_player.enum_play_state) Handles audio_player.evt_playing_state_change
        ' Updates are skipped until is_pause exists. For each known state the three flags are set
        ' together, so exactly one of them is true.
        If Not IsNothing(is_pause) Then
            Select Case e_state
                Case WellaVik.cls_audio_player.enum_play_state.unknown
                    ' On ne sait pas qui fait quoi, donc on change rien!
                Case WellaVik.cls_audio_player.enum_play_state.Stopped
                    is_pause.value = False
                    is_playing.value = False
                    is_stop.value = True
                Case WellaVik.cls_audio_player.enum_play_state.Playing
                    is_pause.value = False
                    is_playing.value = True
                    is_stop.value = False
                Case WellaVik.cls_audio_player.enum_play_state.pause
                    is_pause.value = True
                    is_playing.value = False
                    is_stop.value = False
            End Select
        End If
    End Sub

    Private Sub audio_player_evt_audio_song_has_ended() Handles audio_player.evt_audio_song_has_ended
        ' When a song ends, playback moves on to the next selected track.
        [next](Nothing, Nothing)
    End Sub

    Private Function check_cd_audio_inserted() As Boolean
        Dim has_cda_track As Boolean = False
        Dim letter As String = cls_cd_drive.cd_drive_letter

        ' An empty or missing drive letter fails this check and yields False. The extension test
        ' ignores case, so ".CDA" also counts.
        If IO.Directory.Exists(letter) Then
            For Each filepath As String In IO.Directory.GetFiles(letter)
                Dim str_extension As String = IO.Path.GetExtension(filepath)
                If str_extension.ToLower() = ".cda" Then
                    has_cda_track = True
                    Exit For
                End If
            Next
        End If

        Return has_cda_track
    End Function

    Public Sub set_current_progress(ByVal e_param, ByVal e_param2)
        ' e_param must convert to 0–255; for example "50" seeks to 50 percent, while 300 makes
        ' CByte throw an OverflowException.
        audio_player.goto_purcent(CByte(e_param))
    End Sub

    Private Sub handler_cd_event()
        cd_audio_inserted.value = check_cd_audio_inserted()
    End Sub

    Private Sub cd_audio_inserted_evt_value_has_changed() Handles cd_audio_inserted.evt_value_has_changed
        ' On removal, playback stops, the tracks go and album, author, cover and title are cleared.
        If cd_audio_inserted.value Then
            ' A disc insertion rebuilds the list and starts a CDDB lookup.
            update_cd_audio_tracks(Nothing, Nothing)
        Else
            ' The player is stopped before the list is emptied, so nothing keeps playing a track
            ' that is no longer listed.
            [stop](Nothing, Nothing)
            list_tracks.clear()
            list_tracks.update_your_target()
            current_album.value = ""
            current_author.value = ""
            current_cover.value = Nothing
            current_title.value = ""
        End If
    End Sub

    Private Sub audio_player_evt_info_has_change()
        Try
            ' All four values are read from the player on each notification. An exception is
            ' logged and leaves the remaining values at their previous state.
            remaining_time.value = audio_player.remaining_time()
            elapsed_time.value = audio_player.elapsed_time()
            total_time.value = audio_player.total_time()
            progress.value = audio_player.progress_purcent()
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur dans " & _
                    "audio_player_evt_info_has_change : " & ex.Message)
        End Try
    End Sub

    Public Overrides Function enable_sleep() As Boolean
        Return True
    End Function

    Public Overrides Sub declare_events(ByRef e_events As ZalviVo.DomotixEvent.col_event)
        MyBase.declare_events(e_events)
        e_events.add(module_name, "cd_audio_start", "Lecture d'un cd audio")
        e_events.add(module_name, "cd_audio_stop", "Fin de lecture d'un cd audio")
    End Sub

End Class

''' <summary>
''' A CD drive wrapper that reads the disc's track layout and asks freedb for the matching album
''' entry, leaving the entry and per-track seconds in public fields for cdaudio to read.
''' </summary>
Public Class cls_cddb
    Inherits Ripper.CDDrive
    Public t_tracks As New ArrayList
    Public t_duration As New ArrayList
    Private cd_letter As String
    Private m_freedb As FreedbHelper

    Public queryResult As QueryResult
    Public cdEntry As CDEntry
    Public track_nb As Integer

    ''' <summary>
    ''' Only configures the freedb client; no server is contacted until get_list runs.
    ''' </summary>
    Sub New(ByVal e_cd_letter As String)
        cd_letter = e_cd_letter
        Me.m_freedb = New FreedbHelper()
        Me.m_freedb.UserName = "test"
        Me.m_freedb.Hostname = "abc.company"
        Me.m_freedb.ClientName = "FreedbDemo"
        Me.m_freedb.Version = "1.0"
        Me.m_freedb.SetDefaultSiteAddress("us.freedb.org")
    End Sub
    ''' <summary>
    ''' Steps: open the disc, count its tracks, build the CDDB query, query the server, take the
    ''' first match, record durations, then read the full entry. Every failure after LoadCD closes
    ''' the drive, and LoadCD closes it itself when the disc is not ready.
    ''' </summary>
    Public Function get_list() As Boolean
        If Not LoadCD() Then
            Return False
        End If

        Me.track_nb = Me.GetNumTracks()
        Dim res As String = String.Empty
        Dim query As String

        Dim results As QueryResultCollection
        Try
            ' get CDDB query string
            query = Me.GetCDDBQuery()
        Catch
            UnloadCD()
            Return False
        End Try

        Try
            ' query CDDB server
            res = Me.m_freedb.Query(query, queryResult, results)
        Catch
            UnloadCD()
            Return False
        End Try

        ' since we searched not by category, queryResult should be the first 
        ' item in the collection
        If Not (results Is Nothing) AndAlso results.Count > 0 Then
            ' With several matches, the first one is used.
            queryResult = results(0)
        End If

        ' Durations are recorded before the match check. Disc track 1 is stored at index 0,
        ' matching list position 0.
        t_duration = New ArrayList
        For i As Integer = 1 To track_nb
            t_duration.Add(GetSeconds(i))
        Next

        If queryResult Is Nothing Then
            UnloadCD()
            Return False
        End If

        res = Me.m_freedb.Read(queryResult, cdEntry)
    
        ' Only the reply code "210" counts as a successful read; any other code closes the drive
        ' and returns False.
        If res <> "210" Then
            UnloadCD()
            Return False
        End If

        UnloadCD()
        Return True
    End Function
    Public Sub reset_info()
        ' Clears the track count and match so a later reader does not see data from a previous
        ' disc.
        Me.track_nb = -1
        Me.queryResult = Nothing
    End Sub


    Private Function LoadCD() As Boolean
        ' Open failing needs no Close, but a drive that opens and is not ready is closed before
        ' returning False.
        If Not Me.Open(Me.cd_letter) Then
            Return False
        End If

        If Not Me.IsCDReady() Then
            Me.Close()
            Return False
        End If

        Me.LockCD()
        Me.Refresh()
        Me.UnLockCD()

        Return True
    End Function
    Public Function UnloadCD() As Boolean
        Me.Close()

        Return True
    End Function
    ''' <summary>
    ''' The index is passed straight through, so callers use the same 1-based track numbers as
    ''' get_list.
    ''' </summary>
    Public Function get_duration(ByVal e_track_index As Integer) As Integer
        Return Me.GetSeconds(e_track_index)
    End Function

End Class
