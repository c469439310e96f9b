Imports ZalviVo
Imports DomotixTools

Namespace BrilaDor
''' <summary>
''' The photo explorer: its roots browse the picture folders ("disk") and the pictures by month
''' ("month"). The first segment of a path chooses the view and the rest goes to it.
''' </summary>
Public Class cls_main_photo_explorer
    Implements i_explorer

    Public WithEvents obj_photo_explorer As cls_disk_explorer
    Public WithEvents obj_month_explorer As cls_photo_explorer_per_month

    Public Sub New(ByVal e_directory As String, ByVal e_extensions As String, ByRef e_obj_lib As cls_photo_lib)
        obj_photo_explorer = New cls_disk_explorer(e_extensions)
        obj_month_explorer = New cls_photo_explorer_per_month(e_directory, e_obj_lib)
    End Sub

    Public Event evt_data_changed() Implements i_explorer.evt_data_changed

    ''' <summary>
    ''' "disk\D:\Photos\" gives the view "disk" and the path "D:\Photos\".
    ''' </summary>
    Private Function get_view(ByVal e_path As String, ByRef e_tail As String) As i_explorer
        Dim l_head As String = e_path
        e_tail = ""
        If e_path.IndexOf("\") > -1 Then
            l_head = e_path.Substring(0, e_path.IndexOf("\"))
            e_tail = e_path.Substring(e_path.IndexOf("\") + 1)
        End If
        If l_head = "disk" Then Return obj_photo_explorer
        If l_head = "month" Then Return obj_month_explorer
        Return Nothing
    End Function

    Public Function get_file_list(ByVal e_current_path As String) As col_explorer_item Implements i_explorer.get_file_list
        Dim l_tail As String = ""
        Dim l_view As i_explorer = get_view(e_current_path, l_tail)
        If IsNothing(l_view) OrElse l_tail = "" Then Return New col_explorer_item
        Return l_view.get_file_list(l_tail)
    End Function

    ''' <summary>
    ''' The folders returned carry their view in front of their path, so that they come back here.
    ''' </summary>
    Public Function get_folder_list(ByVal e_current_path As String) As col_explorer_item Implements i_explorer.get_folder_list
        Dim l_tail As String = ""
        Dim l_view As i_explorer = get_view(e_current_path, l_tail)
        Dim l_result As New col_explorer_item
        If IsNothing(l_view) Then Return l_result
        If l_view Is obj_photo_explorer AndAlso l_tail = "" Then
            l_result = obj_photo_explorer.root_folders.Clone
        Else
            l_result = l_view.get_folder_list(l_tail)
        End If
        For Each l_item As cls_explorer_item In l_result
            l_item.type = enum_explorer_item_type.folder
            l_item.path = e_current_path.Split("\"c)(0) & "\" & l_item.path
        Next
        Return l_result
    End Function

    Public Property root_folders() As col_explorer_item Implements i_explorer.root_folders
        Get
            Dim l_result As New col_explorer_item
            For Each l_view As String In New String() {"disk", "month"}
                Dim l_item As New cls_explorer_item
                l_item.type = enum_explorer_item_type.root
                l_item.text = cls_translation.get_translation("photo", "browse_per_" & l_view)
                l_item.path = l_view
                l_result.add(l_item)
            Next
            Return l_result
        End Get
        Set(ByVal Value As col_explorer_item)
        End Set
    End Property

    Public Property show_extension() As Boolean Implements i_explorer.show_extension
        Get
            Return obj_photo_explorer.show_extension
        End Get
        Set(ByVal Value As Boolean)
            obj_photo_explorer.show_extension = Value
        End Set
    End Property

    Public Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements i_explorer.does_list_loading_gonna_be_long
        Dim l_tail As String = ""
        Dim l_view As i_explorer = get_view(e_path, l_tail)
        Return Not IsNothing(l_view) AndAlso l_view.does_list_loading_gonna_be_long(l_tail)
    End Function

    Private Sub view_data_changed() Handles obj_photo_explorer.evt_data_changed, obj_month_explorer.evt_data_changed
        RaiseEvent evt_data_changed()
    End Sub
End Class
End Namespace
