' Presents the video collection as one virtual tree whose first path segment picks a browsing
' mode: disk, playlist, genre, year, progress, all, search or recent. get_file_list and
' get_folder_list split a backslash path into that head and the rest, then pass the rest to the
' disk explorer, the playlist explorer or the shared video library. For library modes,
' explore_mode is set first so the library reads the rest in that mode. Folder paths are returned
' with the head prefixed, so that a later call routes back to the same source. Data-change events
' from all three sources are relayed as one cache-clear event.
Imports DomotixTools

Public Class cls_main_video_explorer
    Implements ZalviVo.i_explorer

    ''' <summary>
    ''' This library is shared with both explorers; the library branches below overwrite its
    ''' explore_mode, so the mode reflects the last library branch taken.
    ''' </summary>
    Public WithEvents video_lib As cls_video_lib
    Public WithEvents disk_explorer As cls_video_explorer
    Public WithEvents playlist_explorer As cls_video_playlist

    ''' <summary>
    ''' e_directory reaches only the playlist, and e_allowed_extensions reaches only the disk
    ''' explorer.
    ''' </summary>
    Public Sub New(ByVal e_directory As String, ByRef e_video_lib As cls_video_lib, ByVal e_allowed_extensions As String)
        video_lib = e_video_lib
        disk_explorer = New cls_video_explorer(video_lib, e_allowed_extensions)
        playlist_explorer = New cls_video_playlist(e_directory, e_video_lib)
    End Sub

    Public Event evt_clear_cache() Implements ZalviVo.i_explorer.evt_data_changed

    Public Function get_file_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.get_file_list
        Dim head_path, tail_path As String
        ' For "genre\Action\x" the head is "genre" and the tail is "Action\x". With no backslash
        ' the tail stays Nothing, which VB compares as equal to "".
        If e_current_path.IndexOf("\") > -1 Then
            head_path = e_current_path.Substring(0, e_current_path.IndexOf("\"))
        Else
            head_path = e_current_path
        End If
        If e_current_path.IndexOf("\") > -1 Then
            tail_path = e_current_path.Substring(e_current_path.IndexOf("\") + 1)
        End If
        Dim result As ZalviVo.col_explorer_item
        Select Case head_path
            Case "playlist"
                result = playlist_explorer.get_file_list(tail_path)
            Case "disk"
                result = disk_explorer.get_file_list(tail_path)
            Case "genre"
                video_lib.explore_mode = cls_video_lib.enum_explore_mode.genre
                ' A bare "genre" lists no files; only a selected genre lists movies. Otherwise
                ' result stays Nothing and is replaced by an empty list below.
                If tail_path <> "" Then
                    result = video_lib.get_file_list(tail_path)
                End If
            Case "year"
                video_lib.explore_mode = cls_video_lib.enum_explore_mode.year
                If tail_path <> "" Then
                    result = video_lib.get_file_list(tail_path)
                End If
            ' Search and recent ignore the tail and ask the library with an empty path.
            Case "search"
                video_lib.explore_mode = cls_video_lib.enum_explore_mode.search
                result = video_lib.get_file_list("")
            Case "progress"
                video_lib.explore_mode = cls_video_lib.enum_explore_mode.progression
                If tail_path <> "" Then
                    result = video_lib.get_file_list(tail_path)
                End If
            ' The tail passed here can be Nothing when the path had no backslash.
            Case "all"

                video_lib.explore_mode = cls_video_lib.enum_explore_mode.all
                result = video_lib.get_file_list(tail_path)
            Case "recent"

                video_lib.explore_mode = cls_video_lib.enum_explore_mode.recent
                result = video_lib.get_file_list("")
            Case Else
                result = New ZalviVo.col_explorer_item()

        End Select
        ' Makes sure every branch that left result unset still returns a non-null collection.
        If IsNothing(result) Then result = New ZalviVo.col_explorer_item

        Return result
    End Function
    Public Function get_folder_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.get_folder_list
        Dim head_path, tail_path As String
        If e_current_path.IndexOf("\") > -1 Then
            head_path = e_current_path.Substring(0, e_current_path.IndexOf("\"))
        Else
            head_path = e_current_path
        End If
        If e_current_path.IndexOf("\") > -1 Then
            tail_path = e_current_path.Substring(e_current_path.IndexOf("\") + 1)
        End If
        Dim result As ZalviVo.col_explorer_item
        Select Case head_path
            Case "disk"
                ' The disk top level comes from the disk explorer's root_folders; the clone is
                ' what gets the path prefix below.
                If tail_path = "" Then
                    result = disk_explorer.root_folders.Clone
                Else
                    result = disk_explorer.get_folder_list(tail_path)
                End If
            Case "genre"
                video_lib.explore_mode = cls_video_lib.enum_explore_mode.genre
                If tail_path = "" Then
                    result = video_lib.root_folders
                Else
                    result = New ZalviVo.col_explorer_item()
                End If
            Case "progress"
                ' The three progress folders are fixed, and their paths end in a backslash. After
                ' prefixing, "progress\progress_unseen\" sends "progress_unseen\" back to the
                ' library as the tail.
                result = New ZalviVo.col_explorer_item()
                If tail_path = "" Then

                    Dim folder_explorer As New ZalviVo.cls_explorer_item()
                    folder_explorer.type = ZalviVo.enum_explorer_item_type.folder
                    folder_explorer.text = cls_translation.get_translation("video", "progress_unseen")
                    folder_explorer.path = "progress_unseen\"
                    result.add(folder_explorer)

                    folder_explorer = New ZalviVo.cls_explorer_item()
                    folder_explorer.type = ZalviVo.enum_explorer_item_type.folder
                    folder_explorer.text = cls_translation.get_translation("video", "progress_partial")
                    folder_explorer.path = "progress_partial\"
                    result.add(folder_explorer)

                    folder_explorer = New ZalviVo.cls_explorer_item()
                    folder_explorer.type = ZalviVo.enum_explorer_item_type.folder
                    folder_explorer.text = cls_translation.get_translation("video", "progress_seen")
                    folder_explorer.path = "progress_seen\"
                    result.add(folder_explorer)
                End If
            Case "year"
                video_lib.explore_mode = cls_video_lib.enum_explore_mode.year
                If tail_path = "" Then

                    result = video_lib.root_folders
                Else
                    result = New ZalviVo.col_explorer_item()
                End If
            ' All and recent have no subfolders; playlist, search and unknown heads have no case
            ' here and end up as the empty default.
            Case "all"
                video_lib.explore_mode = cls_video_lib.enum_explore_mode.all
                result = New ZalviVo.col_explorer_item()

            Case "recent"
                video_lib.explore_mode = cls_video_lib.enum_explore_mode.recent
                result = New ZalviVo.col_explorer_item()
        End Select
        If IsNothing(result) Then result = New ZalviVo.col_explorer_item
        Dim item_explorer As ZalviVo.cls_explorer_item
        ' Root-typed items from a source become plain folders inside this tree, and each path gets
        ' the head prefix: an item with path "x" under "year" becomes "year\x".
        For Each item_explorer In result
            If item_explorer.type = ZalviVo.enum_explorer_item_type.root Then
                item_explorer.type = ZalviVo.enum_explorer_item_type.folder
            End If
            item_explorer.path = head_path & "\" & item_explorer.path
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds eight new root entries with translated captions on each read; their paths are the
    ''' head names the Select Case branches above expect. The setter ignores its value.
    ''' </summary>
    Public Property root_folders() As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.root_folders
        Get
            Dim result As New ZalviVo.col_explorer_item
            Dim folder_explorer As ZalviVo.cls_explorer_item
            folder_explorer = New ZalviVo.cls_explorer_item()
            folder_explorer.type = ZalviVo.enum_explorer_item_type.root
            folder_explorer.text = cls_translation.get_translation("video", "browse_per_disk")
            folder_explorer.path = "disk"
            result.add(folder_explorer)

            folder_explorer = New ZalviVo.cls_explorer_item()
            folder_explorer.type = ZalviVo.enum_explorer_item_type.root
            folder_explorer.text = cls_translation.get_translation("video", "browse_per_genre")
            folder_explorer.path = "genre"
            result.add(folder_explorer)

            folder_explorer = New ZalviVo.cls_explorer_item()
            folder_explorer.type = ZalviVo.enum_explorer_item_type.root
            folder_explorer.text = cls_translation.get_translation("video", "browse_per_year")
            folder_explorer.path = "year"
            result.add(folder_explorer)

            folder_explorer = New ZalviVo.cls_explorer_item()
            folder_explorer.type = ZalviVo.enum_explorer_item_type.root
            folder_explorer.text = cls_translation.get_translation("video", "browse_per_progress")
            folder_explorer.path = "progress"
            result.add(folder_explorer)

            folder_explorer = New ZalviVo.cls_explorer_item()
            folder_explorer.type = ZalviVo.enum_explorer_item_type.root
            folder_explorer.text = cls_translation.get_translation("video", "my_playlist")
            folder_explorer.path = "playlist"
            result.add(folder_explorer)

            folder_explorer = New ZalviVo.cls_explorer_item()
            folder_explorer.type = ZalviVo.enum_explorer_item_type.root
            folder_explorer.text = cls_translation.get_translation("video", "all_movie")
            folder_explorer.path = "all"
            result.add(folder_explorer)

            folder_explorer = New ZalviVo.cls_explorer_item()
            folder_explorer.type = ZalviVo.enum_explorer_item_type.root
            folder_explorer.text = cls_translation.get_translation("video", "search")
            folder_explorer.path = "search"
            result.add(folder_explorer)

            folder_explorer = New ZalviVo.cls_explorer_item()
            folder_explorer.type = ZalviVo.enum_explorer_item_type.root
            folder_explorer.text = cls_translation.get_translation("video", "recent")
            folder_explorer.path = "recent"
            result.add(folder_explorer)

            Return result
        End Get
        Set(ByVal Value As ZalviVo.col_explorer_item)

        End Set
    End Property

    ''' <summary>
    ''' Extensions are never shown, and the setter ignores its value.
    ''' </summary>
    Public Property show_extension() As Boolean Implements ZalviVo.i_explorer.show_extension
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Reports a quick load for every path.
    ''' </summary>
    Public Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements ZalviVo.i_explorer.does_list_loading_gonna_be_long
        Return False
    End Function

    ''' <summary>
    ''' One handler for the data-change events of all three sources; it re-raises them as
    ''' evt_clear_cache, which implements the interface's evt_data_changed.
    ''' </summary>
    Private Sub disk_explorer_evt_data_changed() Handles video_lib.evt_data_changed, disk_explorer.evt_data_changed, playlist_explorer.evt_data_changed
        RaiseEvent evt_clear_cache()
    End Sub

    ''' <summary>
    ''' Lets outside code raise the same cache-clear notification without any source changing.
    ''' </summary>
    Public Sub raise_evt_clear_cache()
        RaiseEvent evt_clear_cache()
    End Sub
End Class
