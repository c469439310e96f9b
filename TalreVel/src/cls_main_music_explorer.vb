' Presents one virtual tree over two sources, a disk explorer and an audio library, chosen by the
' first segment of the path. Paths look like source\rest, e.g. genre\Rock; the first segment picks
' the source and the rest is passed on. Before that call, genre, artist, search and playlist also
' set the library's shared view type, so the library reads the rest in that view. Folder lists get
' the source segment prefixed to every path, so the next request routes back to the same source.
' Data-change events from both sources are forwarded as this explorer's own event.
Imports yeti.Mmedia.Mp3
Imports DomotixTools.db.db_requests_audio_tags
Imports ZalviVo

Public Class cls_main_music_explorer : Implements i_explorer
    Dim WithEvents audio_lib As cls_audio_lib
    Dim WithEvents disk_explorer As cls_audio_explorer
    ''' <summary>
    ''' This is the folder whose files are listed for the playlist source.
    ''' </summary>
    Dim playlist_directory As String

    ''' <summary>
    ''' Raised when either source reports changed data, exposed as the interface's data-changed
    ''' event.
    ''' </summary>
    Private Event evt_clear_cache() Implements ZalviVo.i_explorer.evt_data_changed

    Public Sub New(ByRef e_audio_lib As cls_audio_lib, _
                   ByRef e_disk_explorer As cls_audio_explorer, _
                   ByVal e_playlist_directory As String)
        Me.audio_lib = e_audio_lib
        Me.disk_explorer = e_disk_explorer
        Me.playlist_directory = e_playlist_directory
    End Sub

    Function get_file_list(ByVal e_current_path As String) As col_explorer_item Implements i_explorer.get_file_list
        Dim main As String
        Dim sub_folder As String
        Dim ar As ZalviVo.col_explorer_item
        ' For a path with no backslash, sub_folder stays Nothing, which compares equal to an empty
        ' string below; e.g. genre alone lists no files.
        If e_current_path.IndexOf("\") > -1 Then
            main = e_current_path.Substring(0, e_current_path.IndexOf("\"))
        Else
            main = e_current_path
        End If
        If e_current_path.IndexOf("\") > -1 Then
            sub_folder = e_current_path.Substring(e_current_path.IndexOf("\") + 1)
        End If
        Select Case main
            Case "disk" : ar = disk_explorer.get_file_list(sub_folder)
            Case "genre" : cls_audio_lib.current_view = cls_audio_lib.enum_view_type.Genre : If sub_folder <> "" Then ar = audio_lib.get_file_list(sub_folder)
            Case "artist" : cls_audio_lib.current_view = cls_audio_lib.enum_view_type.Artiste : If sub_folder <> "" Then ar = audio_lib.get_file_list(sub_folder)
            ' Search ignores the rest of the path and always asks the library for new_search.
            Case "search" : cls_audio_lib.current_view = cls_audio_lib.enum_view_type.Recherche : ar = audio_lib.get_file_list("new_search")
            ' Playlist lists the files of the fixed playlist directory through the disk explorer,
            ' whatever follows the segment.
            Case "playlist" : cls_audio_lib.current_view = cls_audio_lib.enum_view_type.Playlist : ar = disk_explorer.get_file_list(playlist_directory)
            Case Else : ar = New col_explorer_item
        End Select
        ' Unknown segments and empty genre or artist requests end as an empty collection, never as
        ' Nothing.
        If IsNothing(ar) Then ar = New col_explorer_item
        Return ar
    End Function
    Function get_folder_list(ByVal e_current_path As String) As col_explorer_item Implements i_explorer.get_folder_list
        Dim main As String
        Dim sub_folder As String
        Dim ar As col_explorer_item
        Dim elem As cls_explorer_item
        If e_current_path.IndexOf("\") > -1 Then
            main = e_current_path.Substring(0, e_current_path.IndexOf("\"))
        Else
            main = e_current_path
        End If
        If e_current_path.IndexOf("\") > -1 Then
            sub_folder = e_current_path.Substring(e_current_path.IndexOf("\") + 1)
        End If
        Select Case main
            ' A bare disk path lists the disk explorer's roots; otherwise the rest, e.g. c:\music,
            ' goes to the disk explorer.
            Case "disk" : If sub_folder = "" Then ar = disk_explorer.root_folders.Clone Else ar = disk_explorer.get_folder_list(sub_folder)
            Case "genre" : cls_audio_lib.current_view = cls_audio_lib.enum_view_type.Genre : If sub_folder = "" Then ar = audio_lib.root_folders Else ar = audio_lib.get_folder_list(sub_folder)
            Case "artist" : cls_audio_lib.current_view = cls_audio_lib.enum_view_type.Artiste : If sub_folder = "" Then ar = audio_lib.root_folders Else ar = audio_lib.get_folder_list(sub_folder)
        End Select
        ' Search, playlist and any other segment have no folder case, so they reach this line with
        ' Nothing and get an empty list.
        If IsNothing(ar) Then ar = New col_explorer_item
        For Each elem In ar
            ' Root items from a source become plain folders here, so only this explorer's own top
            ' entries are roots.
            If elem.type = enum_explorer_item_type.root Then elem.type = enum_explorer_item_type.folder
            ' Prefixing turns e.g. c:\music into disk\c:\music, which later comes back through the
            ' disk case; paths already prefixed are left as they are.
            If Not elem.path.StartsWith(main & "\") Then elem.path = main & "\" & elem.path
        Next
        Return ar
    End Function
    ''' <summary>
    ''' Returns a fixed top level of four entries whose captions come from the translation table;
    ''' playlist can be reached by path but is not listed here. The setter ignores its value.
    ''' </summary>
    Public Property root_folders() As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.root_folders
        Get
            Dim elem As ZalviVo.cls_explorer_item
            Dim ret As New col_explorer_item
            elem = New ZalviVo.cls_explorer_item
            elem.type = enum_explorer_item_type.root
            elem.text = cls_translation.get_translation("music", "explore_per_disk")
            elem.path = "disk"
            ret.add(elem)
            elem = New ZalviVo.cls_explorer_item
            elem.type = enum_explorer_item_type.root
            elem.text = cls_translation.get_translation("music", "explore_per_genre")
            elem.path = "genre"
            ret.add(elem)
            elem = New ZalviVo.cls_explorer_item
            elem.type = enum_explorer_item_type.root
            elem.text = cls_translation.get_translation("music", "explore_per_artist")
            elem.path = "artist"
            ret.add(elem)
            elem = New ZalviVo.cls_explorer_item
            elem.type = enum_explorer_item_type.root
            elem.text = cls_translation.get_translation("music", "explore_per_search")
            elem.path = "search"
            ret.add(elem)
            Return ret
        End Get
        Set(ByVal Value As ZalviVo.col_explorer_item)
        End Set
    End Property
    ''' <summary>
    ''' Extensions are never shown, and the setter has no effect.
    ''' </summary>
    Public Property show_extension() As Boolean Implements ZalviVo.i_explorer.show_extension
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Only disk paths can be slow here; library paths and Nothing always report False.
    ''' </summary>
    Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements i_explorer.does_list_loading_gonna_be_long
        If Not IsNothing(e_path) Then
            Dim sub_folder As String
            If e_path.StartsWith("disk") Then
                If e_path.IndexOf("\") > -1 Then
                    sub_folder = e_path.Substring(e_path.IndexOf("\") + 1)
                End If
                ' For the bare disk path, sub_folder is passed on as Nothing.
                Return disk_explorer.does_list_loading_gonna_be_long(sub_folder)

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' A single handler serves the change events of both sources.
    ''' </summary>
    Private Sub audio_lib_evt_data_changed() Handles audio_lib.evt_data_changed, disk_explorer.evt_data_changed
        RaiseEvent evt_clear_cache()
    End Sub
End Class
