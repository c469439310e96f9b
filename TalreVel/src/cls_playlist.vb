' Keeps an audio playlist in a shared property list, fills it from single files, .m3u lists,
' folder trees or randomly generated selections, and persists it between runs. Every entry passes
' through add_item_in_playlist, which reads tags with cls_mp3tag and stores path, artist, title,
' album and duration under "list_item_*" keys. save_playlist writes only the paths to playlist.xml
' and restore_playlist reads them back; Dispose triggers that save. Named playlists are .m3u files
' in a separate directory, listed by fill_list_saved_playlist. The constructor never assigns
' list_playlist or list_saved_playlists, so both must be set from outside before any method runs.
Imports ZalviVo
Imports DomotixTools
Imports WellaVik

Public Class cls_playlist
    Implements IDisposable
    Private playlist_path As String 'chemin du fichier sauvegardant la playlist
    ''' <summary>
    ''' Current playlist; each item is a cls_listview_data whose "list_item_path" key is the one
    ''' read back by save_playlist and save_playlist_to_m3u.
    ''' </summary>
    Public list_playlist As DomotixProperties.cls_property_list
    Private audio_player As cls_audio_player
    Private audio_lib As cls_audio_lib
    Private playlist_directory As String 'répertoire contenant les playlist
    ''' <summary>
    ''' Holds one entry per .m3u file found in playlist_directory, with "list_item_name" and
    ''' "list_item_path" keys.
    ''' </summary>
    Public list_saved_playlists As DomotixProperties.cls_property_list
    ''' <summary>
    ''' Lookups search for ";ext;", so the string must also begin and end with ';' for its first and
    ''' last extensions to match.
    ''' </summary>
    Private extensions As String 'les extensions acceptées

    Public Sub New(ByVal e_directory As String, ByRef e_audio_player As cls_audio_player, ByRef e_audio_lib As cls_audio_lib, ByVal e_playlist_directory As String, ByVal e_extensions As String)
        ' Plain concatenation, so e_directory must end with a separator: "C:\data\" gives
        ' "C:\data\playlist.xml". playlist_directory is joined the same way when saving .m3u
        ' files.
        playlist_path = e_directory + "playlist.xml"
        audio_player = e_audio_player
        audio_lib = e_audio_lib
        playlist_directory = e_playlist_directory
        extensions = e_extensions
    End Sub

    'sauvegarde de la playlist
    Public Sub save_playlist()
        Dim t_data As DomotixProperties.cls_listview_data
        Dim row_playlist As ds_playlist.tbl_playlistRow
        Dim ds_playlist As New ds_playlist

        ' Only the path is written; tags are read again from the file on restore.
        For Each t_data In list_playlist.value
            row_playlist = ds_playlist.tbl_playlist.Newtbl_playlistRow
            row_playlist.play_path = t_data.t_info("list_item_path").ToString
            ds_playlist.tbl_playlist.Rows.Add(row_playlist)
        Next
        ds_playlist.WriteXml(playlist_path)
        fill_list_saved_playlist()
    End Sub

    'restaure la playlist
    Public Sub restore_playlist()
        ' With no saved file the list is left untouched.
        If Not IO.File.Exists(playlist_path) Then Exit Sub
        Dim row_playlist As ds_playlist.tbl_playlistRow
        Dim ds_playlist As New ds_playlist

        Try
            ds_playlist.ReadXml(playlist_path)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Music: impossible de charger la playlist: " & vbCrLf & ex.Message)
            ' Deleting the unreadable file means the next restore finds no file and returns early;
            ' the current list is not changed.
            IO.File.Delete(playlist_path)
            Exit Sub
        End Try

        ' Entries are appended to whatever list_playlist already holds; it is not cleared first.
        For Each row_playlist In ds_playlist.tbl_playlist.Rows
            ' Files that no longer exist on disk are dropped silently.
            If IO.File.Exists(row_playlist.play_path) Then
                add_item_in_playlist(row_playlist.play_path)
            End If
        Next
    End Sub

    'crée la playlist à partir d'un dossier
    Public Sub create_from_folder(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The list is cleared even when the folder does not exist, which leaves it empty.
        list_playlist.clear()
        If IO.Directory.Exists(e_param.ToString) Then
            add_folder_to_playlist(e_param.ToString)
        End If
    End Sub

    'ajout d'un dossier dans la playlist
    Private Sub add_folder_to_playlist(ByVal e_path As String)
        Dim str_file As String
        Dim str_directory As String
        Dim str_extension As String

        ' Each folder's own files are added before its subfolders are visited, giving a
        ' depth-first order.
        For Each str_file In IO.Directory.GetFiles(e_path)
            str_extension = IO.Path.GetExtension(str_file)
            ' GetExtension keeps the dot, so ".MP3" is searched as ";mp3;" in the extensions
            ' string. Empty extensions are skipped, as they name no allowed type.
            If str_extension <> "" AndAlso extensions.IndexOf(";" & str_extension.Substring(1).ToLower & ";") > -1 Then add_item_in_playlist(str_file)
        Next


        For Each str_directory In IO.Directory.GetDirectories(e_path)
            add_folder_to_playlist(str_directory)
        Next

    End Sub

    'ajout d'un fichier mp3 dans la playlist
    Public Sub add_item_in_playlist(ByVal e_path As String)
        ' Text after the last dot, case kept: "a.M3U" gives "M3U" and falls to Case Else. A path
        ' with no dot yields the whole path, which also goes to Case Else.
        Dim extension As String = e_path.Substring(e_path.LastIndexOf(".") + 1)
        Dim i As Integer
        Dim temp_list_track As ArrayList
        Dim temp_t_data As DomotixProperties.cls_listview_data
        Dim temp_oMp3Tag As cls_mp3tag

        Select Case extension
            ' A .m3u file is expanded into its tracks; the list file itself is never added as an
            ' entry.
            Case "m3u"
                Try
                    temp_list_track = cls_m3u.transform_m3u_to_arraylist(e_path)
                    For i = 0 To temp_list_track.Count - 1
                        temp_oMp3Tag = New cls_mp3tag
                        temp_oMp3Tag.init(audio_player, temp_list_track.Item(i).ToString)
                        temp_t_data = New DomotixProperties.cls_listview_data
                        temp_t_data.add_info("list_item_path", temp_oMp3Tag.path)
                        temp_t_data.add_info("list_item_artist", temp_oMp3Tag.artist)
                        temp_t_data.add_info("list_item_title", temp_oMp3Tag.title)
                        temp_t_data.add_info("list_item_album", temp_oMp3Tag.album)
                        temp_t_data.add_info("list_item_duration", temp_oMp3Tag.duration)
                        list_playlist.add_item(temp_t_data, True)
                    Next
                Catch ex As Exception
                    ' Any failure stops the expansion; tracks already added before it stay in the
                    ' playlist.
                    cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors du chargement de la playlist :" & ex.Message)
                End Try
            Case Else
                ' Every non-"m3u" path is treated as an audio file with no extension check, and
                ' exceptions from init are not caught here but reach the caller.
                Dim oMp3Tag As New cls_mp3tag
                oMp3Tag.init(audio_player, e_path)

                Dim t_data As New DomotixProperties.cls_listview_data
                t_data.add_info("list_item_path", oMp3Tag.path)
                t_data.add_info("list_item_artist", oMp3Tag.artist)
                t_data.add_info("list_item_title", oMp3Tag.title)
                t_data.add_info("list_item_album", oMp3Tag.album)
                t_data.add_info("list_item_duration", oMp3Tag.duration)
                list_playlist.add_item(t_data, True)
        End Select

    End Sub

    'vide la playlist
    Public Sub clear_playlist(ByVal e_param As Object, ByVal e_param2 As Object)
        list_playlist.clear()
        ' clear_playlist and delete_current_item call update_your_target after changing the list;
        ' add_item_in_playlist does not.
        list_playlist.update_your_target()
    End Sub

    'efface l'item actuellement sélectionner dans la playlist
    Public Sub delete_current_item(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Guards only the empty list; selected_index is used as given for the removal.
        If list_playlist.value.Count = 0 Then Exit Sub
        list_playlist.value.RemoveAt(list_playlist.value.selected_index)
        list_playlist.update_your_target()
    End Sub

    Public Sub save_playlist_to_m3u(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim selected_item As DomotixProperties.cls_listview_data
        Dim str_playlist_name As String
        Dim arraylist_playlist As ArrayList
        Dim str_playlist_path As String

        str_playlist_name = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("music", "title_playlist_name"), "")
        ' An empty result, whether from cancelling or a blank entry, aborts before anything is
        ' written. The name is used directly as the file name.
        If str_playlist_name = "" Then Exit Sub

        arraylist_playlist = New ArrayList

        For Each selected_item In list_playlist.value
            arraylist_playlist.Add(selected_item.t_info("list_item_path"))
        Next

        ' "C:\lists\" and "rock" give "C:\lists\rock.m3u".
        str_playlist_path = playlist_directory & str_playlist_name & ".m3u"
        If cls_m3u.transform_arraylist_to_m3u(str_playlist_path, arraylist_playlist) Then
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "playlist_successfully_saved"))
        Else
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "playlist_saving_failed"))
        End If

        ' The saved-playlist list is refreshed whether or not the write succeeded.
        fill_list_saved_playlist()

    End Sub

    'génère une playlist
    Public Sub generate_playlist(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim list_type_of_generation As New ArrayList
        list_type_of_generation.Add(cls_translation.get_translation("music", "playlist_generation_mode_random"))
        list_type_of_generation.Add(cls_translation.get_translation("music", "playlist_generation_mode_random_from_directory"))
        list_type_of_generation.Add(cls_translation.get_translation("music", "playlist_generation_mode_random_from_genre"))

        Dim index As Integer
        Dim item_to_add As DictionaryEntry
        index = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("music", "title_playlist_generation_mode"), list_type_of_generation)
        ' index is the position in list_type_of_generation: 0 random, 1 from a directory, 2 from
        ' genres. -1 returns before the current playlist is touched.
        If index = -1 Then Exit Sub

        ' Once a mode is chosen the playlist is emptied, even if a later step is cancelled or
        ' fails.
        clear_playlist(Nothing, Nothing)

        ' Stays Nothing when the chosen generation throws, so nothing is added and the wait dialog
        ' is still closed below.
        Dim playlist As SortedList
        Try
            Select Case index
                Case 0
                    cls_binder.dialog_manager.show_wait(cls_translation.get_translation("music", "playlist_generation_in_progress"))
                    playlist = cls_audio_lib.get_random_mp3
                Case 1
                    Dim str_path As String
                    str_path = cls_binder.dialog_manager.show_directory_selector(cls_translation.get_translation("music", "title_directory_to_select_to_generate_playlist"))
                    If str_path = "" Then
                        cls_binder.dialog_manager.close_wait()
                        Exit Sub
                    End If
                    cls_binder.dialog_manager.show_wait(cls_translation.get_translation("music", "playlist_generation_in_progress"))
                    playlist = cls_audio_lib.get_random_mp3_from_path(str_path)
                Case 2
                    'récupère les genres déjà mise en base de données
                    Dim genre_list As ArrayList
                    genre_list = audio_lib.get_genre_list()
                    ' Returns before any wait dialog has been shown in this branch.
                    If genre_list.Count = 0 Then
                        cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "no_file_in_database"))
                        Exit Sub
                    End If

                    Dim selected_genre_list As ArrayList
                    selected_genre_list = cls_binder.dialog_manager.show_selector(cls_translation.get_translation("music", "title_genres_to_select_to_generate_playlist"), genre_list, Nothing)
                    cls_binder.dialog_manager.show_wait(cls_translation.get_translation("music", "playlist_generation_in_progress"))
                    playlist = cls_audio_lib.get_random_mp3_from_genre(selected_genre_list)
            End Select
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la création de la playlist: " & ex.Message)
        End Try

        If Not IsNothing(playlist) Then
            For Each item_to_add In playlist
                ' Each value is a cls_mp3tag; only its path is reused and add_item_in_playlist
                ' reads the tags again. Items follow the SortedList key order.
                add_item_in_playlist(CType(item_to_add.Value, cls_mp3tag).path)
            Next
        End If

        ' Reached both after a successful generation and after a logged exception.
        cls_binder.dialog_manager.close_wait()

    End Sub

    'remplit la liste des playlists sauvées
    Public Sub fill_list_saved_playlist()
        Dim str_playlist As String
        Dim t_data As DomotixProperties.cls_listview_data
        Dim str_playlist_name As String
        ' Cleared first; when the directory is missing the list stays empty and update_your_target
        ' is not called.
        list_saved_playlists.clear()

        If IO.Directory.Exists(playlist_directory) Then
            For Each str_playlist In IO.Directory.GetFiles(playlist_directory, "*.m3u")
                ' Keeps the text after the last separator without its extension:
                ' "C:\lists\rock.m3u" gives "rock".
                str_playlist_name = str_playlist.Substring(str_playlist.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
                ' Every file matched "*.m3u", so a dot is always present: "rock.m3u" gives "rock".
                str_playlist_name = str_playlist_name.Substring(0, str_playlist_name.LastIndexOf("."))
                t_data = New DomotixProperties.cls_listview_data
                t_data.add_info("list_item_name", str_playlist_name)
                t_data.add_info("list_item_path", str_playlist)
                list_saved_playlists.add_item(t_data, False)
            Next
            list_saved_playlists.update_your_target()
        End If


    End Sub

    'création d'une playlist à partir d'un répertoire
    Public Sub create_playlist_from_directory(ByVal e_directory As Object, ByVal e_param2 As Object)
        Dim str_file As String
        Dim str_extension As String
        Dim str_directory As String
        ' Removes every "disk\" occurrence before listing: "disk\music" becomes "music".
        e_directory = e_directory.ToString.Replace("disk" & "\", "")

        For Each str_file In IO.Directory.GetFiles(e_directory.ToString)
            ' Files without a dot are skipped, and a trailing dot gives an empty extension that
            ' the next test skips.
            If str_file.LastIndexOf(".") > -1 Then
                str_extension = str_file.Substring(str_file.LastIndexOf(".") + 1)
                If str_extension <> "" Then
                    ' Here the extension has no dot and is lowercased before lookup between ';'
                    ' in music.allowed_extensions.
                    If music.allowed_extensions.IndexOf(";" & str_extension.ToLower & ";") > -1 Then
                        add_item_in_playlist(str_file)
                    End If
                End If
            End If
        Next

        'créer aussi les sous répertoires
        For Each str_directory In IO.Directory.GetDirectories(e_directory.ToString)
            ' Subfolders are added recursively to the same list, which this method never clears,
            ' unlike create_from_folder.
            create_playlist_from_directory(str_directory, e_param2)
        Next

    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' Set after the first Dispose so later calls do not save again.
    ''' </summary>
    Private disposedValue As Boolean = False        ' Pour détecter les appels redondants

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The save runs whatever the disposing flag, and a failure is logged rather than thrown.
        If Not Me.disposedValue Then
            Try
                save_playlist()
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la sauvegarde de la playlist audio")
            End Try
        End If
        Me.disposedValue = True
    End Sub

    ' Ce Sub est ajouté par Visual Basic pour implémenter correctement le Modèle Dispose.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Placez le code de nettoyage dans Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
