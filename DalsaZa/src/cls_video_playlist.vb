''' <summary>
''' cls_video_playlist (implement i_explorer)
''' </summary>
Public Class cls_video_playlist
    Implements ZalviVo.i_explorer

#Region "variables"
    'dataset
    Private xml_path As String
    Private ds As ds_playlist

    'classe
    Private video_lib As cls_video_lib
#End Region

#Region "events"
    Public Event evt_data_changed() Implements ZalviVo.i_explorer.evt_data_changed
    Public Event evt_playlist_change()
    Public Event evt_play_item(ByVal e_path As String)
#End Region

    ''' <summary>
    ''' Index of the item playing, -1 while the playlist is not being played.
    ''' </summary>
    Public current_index As Integer = -1

#Region "new"
    ''' <summary>
    ''' default constructor (load xml)
    ''' </summary>
    Public Sub New(ByVal e_directory As String, ByRef e_video_lib As cls_video_lib)
        'object
        Me.video_lib = e_video_lib

        'load xml
        Me.xml_path = e_directory & "playlist_video.xml"
        Me.ds = New ds_playlist

        'if file doesnt exist, write it
        If IO.File.Exists(Me.xml_path) = False Then
            ' e_directory must end with a path separator, since the file name is appended
            ' directly. On first run this writes an empty playlist.
            Me.ds.WriteXml(Me.xml_path)

            'else read it
        Else
            Me.ds.ReadXml(Me.xml_path)
        End If
    End Sub

#End Region

#Region "i_explorer implementation"
    ''' <summary>
    ''' return files list for "playlist_path" path
    ''' </summary>
    Public Function get_file_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.get_file_list
        'variables
        Dim col As New ZalviVo.col_explorer_item
        Dim item As ZalviVo.cls_explorer_item
        Dim video As DalsaZa.cls_movie_tags

        'display files
        For Each row As ds_playlist.tbl_playlistRow In Me.ds.tbl_playlist.Rows
            'get item
            item = New ZalviVo.cls_explorer_item
            item.type = ZalviVo.enum_explorer_item_type.file
            ' Reading play_path throws StrongTypingException if the row holds no path, for example
            ' in an edited XML file.
            item.path = row.play_path
            ' Files the video library does not know return Nothing and fall back to the file name.
            video = Me.video_lib.get_video_info(item.path)

            'get item information
            If IsNothing(video) = False Then
                item.image = video.image
                item.text = video.title
                ' Each item is new, so these keys are never added twice.
                item.t_info.Add("list_item_duration", video.duration)
                item.t_info.Add("list_item_year", video.year)
                item.t_info.Add("list_item_category", video.category)
                item.t_info.Add("list_item_director", video.realisator)
                item.t_info.Add("list_item_actors", video.actors)
                item.t_info.Add("list_item_summary", video.synopsis)
            Else
                ' Only the part after the last backslash is shown, e.g. "C:\films\a.avi" gives
                ' "a.avi". With no backslash, -1 + 1 = 0 keeps the whole path.
                item.text = item.path.Substring(item.path.LastIndexOf("\") + 1)
            End If

            ' Items keep the table's row order, and clear_item_in_playlist takes an index in that
            ' same order.
            col.add(item)
        Next

        'return collection
        Return col
    End Function

    ''' <summary>
    ''' no folder in playlists
    ''' </summary>
    Public Function get_folder_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.get_folder_list
        'return folders list
        Return New ZalviVo.col_explorer_item
    End Function

    ''' <summary>
    ''' get root folder
    ''' </summary>
    Public Property root_folders() As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.root_folders
        'get
        Get
            'root folder
            Return New ZalviVo.col_explorer_item
        End Get

        'set
        Set(ByVal ipVal As ZalviVo.col_explorer_item)
            'fail silently
        End Set
    End Property

    ''' <summary>
    ''' show or not extension
    ''' </summary>
    Public Property show_extension() As Boolean Implements ZalviVo.i_explorer.show_extension
        'get
        Get
            'never show extension
            Return False
        End Get

        'set
        Set(ByVal ipVal As Boolean)
            'fail silently
        End Set
    End Property

    ''' <summary>
    ''' add to playlist
    ''' </summary>
    Public Sub add_item_in_playlist(ByVal e_param As Object, ByVal e_param2 As Object)
        'variables
        Dim row As ds_playlist.tbl_playlistRow

        'new row 
        row = Me.ds.tbl_playlist.Newtbl_playlistRow
        ' Duplicates are accepted, since the column has no unique constraint. A Nothing parameter
        ' fails on ToString.
        row.play_path = e_param.ToString
        Me.ds.tbl_playlist.Rows.Add(row)

        'save playlist
        Me.save()

        'event
        RaiseEvent evt_playlist_change()
    End Sub

    ''' <summary>
    ''' clear action
    ''' </summary>
    Public Sub clear_item_in_playlist(ByVal e_param As Object, ByVal e_param2 As Object)
        'remove selected item in playlist
        Me.ds.tbl_playlist.Rows(CInt(e_param)).Delete()

        'save playlist
        Me.save()

        'event
        RaiseEvent evt_playlist_change()
    End Sub

    ''' <summary>
    ''' validate action
    ''' </summary>
    Public Sub validate_playlist(ByVal e_param As Object, ByVal e_param2 As Object)
        'e_param = index value in playlist of item selected
        'e_param2 = col_explorer_items  (playlist content)
        play_item(CInt(e_param))
    End Sub

    ''' <summary>
    ''' Plays the item at e_index through evt_play_item; past the end the playlist stops.
    ''' </summary>
    Public Sub play_item(ByVal e_index As Integer)
        If e_index < 0 Or e_index >= Me.ds.tbl_playlist.Rows.Count Then
            current_index = -1
            Exit Sub
        End If
        current_index = e_index
        RaiseEvent evt_play_item(Me.ds.tbl_playlist(e_index).play_path)
    End Sub

    ''' <summary>
    ''' long loading list ?
    ''' </summary>
    Public Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements ZalviVo.i_explorer.does_list_loading_gonna_be_long
        'always false
        Return False
    End Function

#End Region

#Region "private methods"
    ''' <summary>
    ''' save xml 
    ''' </summary>
    Private Sub save()
        ' Delete only marks the row, so it would stay in Rows until AcceptChanges removes it.
        ' Removing it keeps the row indexes in step with the order get_file_list shows, and keeps
        ' the loop there from reading a deleted row.
        Me.ds.tbl_playlist.AcceptChanges()
        Me.ds.WriteXml(Me.xml_path)
    End Sub
#End Region

End Class
