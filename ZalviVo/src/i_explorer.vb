''' <summary>
''' Explorer item kinds, and the contract a source implements to list the folders and files under a
''' path and to signal data changes.
''' </summary>
Public Enum enum_explorer_item_type
    back = 0
    root = 1
    folder = 2
    file = 3
End Enum

Public Interface i_explorer
    Property root_folders() As ZalviVo.col_explorer_item
    Property show_extension() As Boolean
    Function get_folder_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item
    Function get_file_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item
    Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean
    Event evt_data_changed()

End Interface
