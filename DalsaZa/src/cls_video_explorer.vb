''' <summary>
''' Extends the base disk explorer so that file listings carry the video library's metadata for each
''' file, and keeps a cache of listings keyed by item type and path. Each list call checks the cache
''' first; otherwise it asks the base class, adds the metadata to file items, and caches only
''' listings with more than 30 items. Any data change reported by the library empties the whole
''' cache, so listings built from older metadata are not served afterwards.
''' </summary>
Public Class cls_video_explorer
    Inherits ZalviVo.cls_disk_explorer

    Private WithEvents video_lib As cls_video_lib
    Dim obj_cache As ZalviVo.cls_explorer_cache_manager

    Public Sub New(ByRef e_video_lib As cls_video_lib, ByVal e_allowed_extensions As String)
        MyBase.New(e_allowed_extensions)

        video_lib = e_video_lib
        obj_cache = New ZalviVo.cls_explorer_cache_manager
    End Sub

    Public Overrides Function get_file_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item
        ' A cache hit skips both the disk read and the metadata lookup.
        If obj_cache.contains_data(ZalviVo.enum_explorer_item_type.file, e_current_path) Then
            Return obj_cache.get_data(ZalviVo.enum_explorer_item_type.file, e_current_path)
        End If
        Dim result As ZalviVo.col_explorer_item = MyBase.get_file_list(e_current_path)

        Dim item_explorer As ZalviVo.cls_explorer_item
        For Each item_explorer In result
            ' Files the library does not know get no extra info. A known file keeps its own image
            ' if it already has one and takes the library poster only otherwise.
            Dim movie_tags As cls_movie_tags = video_lib.get_video_info(item_explorer.path)
            If Not IsNothing(movie_tags) Then
                If Not IsNothing(movie_tags.image) AndAlso IsNothing(item_explorer.image) Then
                    item_explorer.image = movie_tags.image

                End If
                item_explorer.t_info.Add("list_item_duration", movie_tags.duration)
                item_explorer.t_info.Add("list_item_year", movie_tags.year)
                item_explorer.t_info.Add("list_item_category", movie_tags.category)
                item_explorer.t_info.Add("list_item_director", movie_tags.realisator)
                item_explorer.t_info.Add("list_item_actors", movie_tags.actors)
                item_explorer.t_info.Add("list_item_summary", movie_tags.synopsis)
                item_explorer.t_info.Add("list_item_seen", movie_tags.seen_duration)
                item_explorer.t_info.Add("list_item_description", movie_tags.get_text)
            End If
        Next

        ' Listings of 30 items or fewer are rebuilt on every call; only larger ones are cached.
        If result.Count > 30 Then
            obj_cache.add(ZalviVo.enum_explorer_item_type.file, e_current_path, result)
        End If

        Return result
    End Function
    Public Overrides Function get_folder_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item
        If obj_cache.contains_data(ZalviVo.enum_explorer_item_type.folder, e_current_path) Then
            Return obj_cache.get_data(ZalviVo.enum_explorer_item_type.folder, e_current_path)
        End If
        Dim result As ZalviVo.col_explorer_item = MyBase.get_folder_list(e_current_path)

        If result.Count > 30 Then
            obj_cache.add(ZalviVo.enum_explorer_item_type.folder, e_current_path, result)
        End If
        Return result
    End Function

    Public Overrides Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean
        ' A path with any cached listing is reported as quick to load.
        If obj_cache.contains_any_data_for_cache(e_path) Then
            Return False
        End If
        Return MyBase.does_list_loading_gonna_be_long(e_path)
    End Function

    ''' <summary>
    ''' The private WithEvents field is what lets this handler clear every cached listing when the
    ''' library changes.
    ''' </summary>
    Private Sub video_lib_evt_data_changed() Handles video_lib.evt_data_changed
        obj_cache.reset_cache()
    End Sub
End Class
