' Wraps the base disk explorer with a cache of file and folder lists, keyed by item type and path,
' and gives each listed folder a picture. Each list call checks the cache first. On a miss it asks
' the base class and stores the result only when it holds more than 30 items. The cache is emptied
' whenever the audio library raises its data-changed event, so lists built before a change are
' rebuilt on the next request.
Imports yeti.Mmedia.Mp3
Imports DomotixTools.db.db_requests_audio_tags
Imports ZalviVo

Public Class cls_audio_explorer : Inherits cls_disk_explorer
    Dim WithEvents audio_lib As cls_audio_lib
    Dim obj_cache As cls_explorer_cache_manager

    Public Sub New(ByRef e_audio_lib As cls_audio_lib, _
                    ByVal e_allowed_extensions As String)
        MyBase.New(e_allowed_extensions)
        audio_lib = e_audio_lib
        ' One cache serves both list calls; the item type in the key keeps a path's file list
        ' apart from its folder list.
        obj_cache = New cls_explorer_cache_manager
    End Sub
    Overrides Function get_file_list(ByVal e_current_path As String) As col_explorer_item
        If obj_cache.contains_data(enum_explorer_item_type.file, e_current_path) Then
            Return obj_cache.get_data(enum_explorer_item_type.file, e_current_path)
        End If
        Dim ar As col_explorer_item
        ar = MyBase.get_file_list(e_current_path)
        ' Lists of 30 items or fewer are rebuilt on every call, while a 31-item list is served
        ' from memory until the next reset.
        If ar.Count > 30 Then obj_cache.add(enum_explorer_item_type.file, e_current_path, ar)
        Return ar
    End Function
    Overrides Function get_folder_list(ByVal e_current_path As String) As col_explorer_item
        If obj_cache.contains_data(enum_explorer_item_type.folder, e_current_path) Then
            Return obj_cache.get_data(enum_explorer_item_type.folder, e_current_path)
        End If
        Dim ar As col_explorer_item
        Dim elem As cls_explorer_item
        ar = MyBase.get_folder_list(e_current_path)
        For Each elem In ar
            ' Pictures are set before the list is cached, so cached folder lists come back with
            ' their images already attached.
            elem.image = create_folder_picture(elem.path)
        Next
        If ar.Count > 30 Then obj_cache.add(enum_explorer_item_type.folder, e_current_path, ar)
        Return ar
    End Function


    Overrides Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean
        ' Any cached entry for the path means the list will come from memory, so the base class's
        ' estimate is skipped.
        If obj_cache.contains_any_data_for_cache(e_path) Then Return False
        Return MyBase.does_list_loading_gonna_be_long(e_path)
    End Function

    Private Sub audio_lib_evt_data_changed() Handles audio_lib.evt_data_changed
        obj_cache.reset_cache()
    End Sub
End Class
