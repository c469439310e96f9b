' Contract for the dialog service that modules use to ask the user for input. It covers yes/no
' questions, choices, numbers, text, dates, hours, files, folders, images, shortcuts, selection
' and sorting, plus a wait box, information and alerts. Each show_ function returns the answer in
' the type it asks for.
Imports DomotixTools

Public Interface i_dialog

    Function show_yes_no(ByVal e_msg As String) As Boolean
    ''' <summary>
    ''' show_wait pairs with close_wait; cls_module.execute calls close_wait after a failed method.
    ''' </summary>
    Sub show_wait(ByVal e_msg As String)
    Sub close_wait()
    Function show_choice(ByVal e_msg As String, ByVal e_choices As ArrayList) As Integer
    Function show_numeric(ByVal e_msg As String, ByVal e_min As Integer, ByVal e_max As Integer, ByVal e_default_value As Integer, ByVal e_unity As String, ByVal e_step As Integer) As Integer
    Sub show_info(ByVal e_msg As String)
    Function show_keyboard(ByVal e_msg As String, ByVal e_default_value As String) As String
    Sub show_alert(ByVal e_img As Image, ByVal e_msg As String, ByVal e_delay As Integer)
    Function show_date(ByVal e_msg As String, ByVal e_default_value As Date) As Date
    Function show_hour(ByVal e_msg As String, ByVal e_default_value As Date) As Date
    ''' <summary>
    ''' Returns the chosen items; e_selected_items may be omitted.
    ''' </summary>
    Function show_selector(ByVal e_msg As String, ByVal e_choices As ArrayList, Optional ByVal e_selected_items As ArrayList = Nothing) As ArrayList
    Function show_directory_selector(ByVal e_msg As String) As String
    Function show_file_selector(ByVal e_msg As String) As String
    Function show_image_selector(ByVal e_msg As String) As String
    Function show_shortcut(ByVal e_msg As String, ByVal e_default_shortcut As String) As String
    Sub show_sound()
    Function show_sorter(ByVal e_msg As String, ByVal e_values As ArrayList) As ArrayList
    Function show_image_searcher(ByVal e_msg As String, ByVal e_keyword As String) As Image
End Interface
