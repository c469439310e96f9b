' Exposes an I_explorer to bound targets as a list of rows for a browser-style view. Each push
' calls create_list with binding parameters, which resolve the current and previous paths,
' possibly from numeric position paths, and build rows typed root, back, folder or file. The list
' also carries a selected index pointing at the row matching previous_path, so returning from a
' folder reselects it. update_your_target refreshes every target with its own parameters, while
' add_handler refreshes only the new target and can take explicit parameters and a target id.
Imports DomotixTools

Namespace DomotixProperties
Public Class cls_property_explorer
    Inherits cls_property

    Private _value As I_explorer
    Public Shadows Property value() As I_explorer
        Get
            Return _value
        End Get
        Set(ByVal Value As I_explorer)
            _value = Value
            update_your_target()
        End Set
    End Property
    Public Overrides Sub update_your_target()
        Dim my_target As I_bindable_target
        For Each my_target In targets
            If Not IsNothing(my_target) And Not IsNothing(_value) Then
                ' Uses each target's own bind parameters, so several targets bound to one explorer
                ' can show different folders. target_id is set only in add_handler, not here.
                Dim my_listview_data As col_listview_data = create_list(my_target.get_bind_parameters)
                my_target.update_my_information(module_name & "." & name, my_listview_data)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Unlike the base, only the new target receives data, and nothing is sent while the explorer
    ''' or the target is Nothing.
    ''' </summary>
    Public Overrides Sub add_handler(ByRef e_target As I_bindable_target, Optional ByVal e_param As col_sh_data = Nothing)
        targets.add(e_target)
        If Not IsNothing(e_target) And Not IsNothing(_value) Then
            Dim my_listview_data As col_listview_data
            Dim my_param As col_sh_data
            ' Explicit parameters take precedence over the ones the target supplies.
            If IsNothing(e_param) Then
                my_param = e_target.get_bind_parameters
            Else
                my_param = e_param
            End If
            my_listview_data = create_list(my_param)
            ' Copies the caller's id onto the list so the target can recognize data meant for it.
            If my_param.ContainsKey("id") Then my_listview_data.target_id = my_param.item("id").value.ToString
            e_target.update_my_information(module_name & "." & name, my_listview_data)
        End If
    End Sub
    Private Function create_list(ByRef e_param As col_sh_data) As col_listview_data
        ' Missing parameters default to an empty current and previous path, a shown back row, and
        ' listed folders and files.
        Dim my_listview_data As New col_listview_data("data_pour_" & module_name & "_" & name)
        Dim current_path As String = ""
        If e_param.ContainsKey("current_path") Then current_path = e_param.item("current_path").value.ToString
        Dim previous_path As String = ""
        If e_param.ContainsKey("previous_path") Then previous_path = e_param.item("previous_path").value.ToString
        Dim show_return As Boolean = True
        If e_param.ContainsKey("show_return") Then show_return = CBool(e_param.item("show_return").value)
        Dim hide_folders As Boolean = False
        If e_param.ContainsKey("hide_folders") Then hide_folders = CBool(e_param.item("hide_folders").value)
        Dim hide_files As Boolean = False
        If e_param.ContainsKey("hide_files") Then hide_files = CBool(e_param.item("hide_files").value)

        ' Position paths such as 0\2 are turned into real folder paths before listing.
        If is_position_path(current_path) Then
            '.. le current path est exprimé sous forme de position (0\0\8 par exemple) on utilise cette syntaxe pour optenir les chemins
            current_path = create_path_from_positions(current_path)
        End If

        If is_position_path(previous_path) Then
            '.. le previous path est exprimé sous forme de position (0\0\8 par exemple) on utilise cette syntaxe pour optenir les chemins
            previous_path = create_path_from_positions(previous_path)
        End If

        ' The wait dialog is shown only for slow loads, but close_wait below runs every time.
        If _value.does_list_loading_gonna_be_long(current_path) Then
            cls_binder.dialog_manager.show_wait("Chargement de la liste...")
        End If

        '// Si on est pas à la racine on affiche le lien retour
        If is_at_root(e_param) And current_path = "" Then
            Dim myexplorerItem As cls_explorer_item
            For Each myexplorerItem In _value.root_folders
                Dim my_data As New cls_listview_data
                my_data.add_info("list_item_type", "root")
                my_data.add_info("list_item_text", myexplorerItem.text)
                my_data.add_info("list_item_path", myexplorerItem.path)
                my_data.add_info("list_item_image", myexplorerItem.image)
                ' Rows keep the explorer item itself under obj_item, next to its text, path and
                ' image.
                my_data.add_info("obj_item", myexplorerItem)
                my_listview_data.add(my_data)
            Next
        Else
            ' At lock_root_path the back row is left out even when show_return is set.
            If show_return And Not (is_at_root(e_param)) Then
                Dim back_data As New cls_listview_data
                back_data.add_info("list_item_type", "back")
                back_data.add_info("list_item_text", cls_translation.get_translation("dmtx", "back"))
                back_data.add_info("list_item_image", Nothing)
                back_data.add_info("list_item_path", "back")
                my_listview_data.add(back_data)
            End If

            If Not hide_folders Then
                Dim myexplorerItem As cls_explorer_item
                For Each myexplorerItem In _value.get_folder_list(current_path)
                    Dim my_data As New cls_listview_data
                    my_data.add_info("list_item_type", "folder")
                    my_data.add_info("list_item_text", myexplorerItem.text)
                    my_data.add_info("list_item_path", myexplorerItem.path)
                    my_data.add_info("list_item_image", myexplorerItem.image)
                    my_data.add_info("obj_item", myexplorerItem)
                    my_listview_data.add(my_data)
                Next
            End If
            If Not hide_files Then
                Dim myexplorerItem As cls_explorer_item
                For Each myexplorerItem In _value.get_file_list(current_path)
                    Dim my_data As New cls_listview_data
                    my_data.add_info("list_item_type", "file")
                    my_data.add_info("list_item_text", myexplorerItem.text)
                    my_data.add_info("list_item_path", myexplorerItem.path)
                    my_data.add_info("list_item_image", myexplorerItem.image)
                    ' The extension is the text after the last dot, so "C:\music\song.mp3" gives
                    ' "mp3". With no dot, or a dot only at the start, no extension key is set.
                    If myexplorerItem.path.LastIndexOf(".") > 0 Then my_data.add_info("list_item_extension", myexplorerItem.path.Substring(myexplorerItem.path.LastIndexOf(".") + 1))
                    my_data.add_info("obj_item", myexplorerItem)
                    Dim obj_information As DictionaryEntry
                    ' Item-specific info is merged after the standard keys. Because add_info keeps
                    ' the first value, an entry named like list_item_text cannot override it.
                    For Each obj_information In myexplorerItem.t_info
                        my_data.add_info(obj_information.Key.ToString, obj_information.Value)
                    Next
                    my_listview_data.add(my_data)
                Next
            End If
        End If

        ' The selected index is the last row whose path starts with previous_path, else 0. With
        ' rows back, C:\films and C:\music and previous_path C:\music, the index is 2.
        Dim i As Integer = 0
        If previous_path <> "" Then
            Dim cpt As Integer = 0
            For cpt = 0 To my_listview_data.Count - 1
                If my_listview_data.Item(cpt).t_info.ContainsKey("list_item_path") AndAlso my_listview_data.Item(cpt).t_info.Item("list_item_path").ToString.StartsWith(previous_path) Then i = cpt
            Next
        End If
        my_listview_data.selected_index = i

        cls_binder.dialog_manager.close_wait()
        Return my_listview_data
    End Function

    Sub New(ByVal e_name As String, ByVal e_module_name As String, ByRef e_obj_explorer As I_explorer)
        MyBase.New(e_name, e_module_name)
        value = e_obj_explorer
    End Sub

    ''' <summary>
    ''' True when current_path is missing or empty, or equals lock_root_path.
    ''' </summary>
    Public Function is_at_root(ByRef e_param As col_sh_data) As Boolean
        Dim current_path As String = ""
        If e_param.ContainsKey("current_path") Then current_path = e_param.item("current_path").value.ToString
        Dim lock_root_path As String = ""
        If e_param.ContainsKey("lock_root_path") Then lock_root_path = e_param.item("lock_root_path").value.ToString

        If current_path = "" Then Return True
        If current_path = lock_root_path Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns the text before the last backslash, so "C:\a\b" gives "C:\a". With no backslash, or
    ''' one only at the start, the result is "".
    ''' </summary>
    Private Function get_parent_path(ByVal e_path As String) As String
        Dim return_value As String = ""
        Dim i As Integer = e_path.LastIndexOf("\")
        If i > 0 Then
            return_value = e_path.Substring(0, i)
        End If
        Return return_value
    End Function

    ''' <summary>
    ''' Resolves positions level by level. For "0\2" it takes root_folders(0).path plus "\", then
    ''' the folder at index 2 of that path plus "\". The result ends with a backslash and doubled
    ''' backslashes are collapsed. Non-numeric parts are skipped.
    ''' </summary>
    Private Function create_path_from_positions(ByVal e_position_path As String) As String
        Dim final_path As String = e_position_path
        Try
            If Not IsNothing(e_position_path) Then
                Dim my_parts() As String = e_position_path.ToString.Split("\"c)
                If Not IsNothing(my_parts) Then
                    Dim i As Integer
                    For i = 0 To my_parts.Length - 1
                        If IsNumeric(my_parts(i)) Then
                            If i = 0 Then
                                final_path = value.root_folders.Item(CInt(my_parts(i))).path & "\"
                            Else
                                Try
                                    final_path = value.get_folder_list(final_path)(CInt(my_parts(i))).path & "\"
                                Catch ex As Exception
                                    cls_log.log(cls_log.enum_log_criticity.error, "Erreur lor de l'execution de la méthode goto_by_position : " & ex.Message)
                                End Try

                            End If
                        End If
                    Next
                End If

                final_path = final_path.Replace("\\", "\")
            End If
        Catch ex As Exception
            ' On other errors the path built so far is returned, which is the input itself if
            ' nothing was resolved.
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de l'execution de la méthode create_path_from_positions du control listview avec la chaine " & e_position_path)
        End Try
        Return final_path
    End Function

    Private Function is_position_path(ByVal e_string As String) As Boolean
        If Not IsNothing(e_string) Then
            ' Matches digits separated by single backslashes: "0\0\8" matches, while "", "0\" and
            ' "a\1" do not.
            Dim my_regex_string As String = "^\d+(\\\d+)*$"
            Dim my_regex As New Text.RegularExpressions.Regex(my_regex_string)
            Return my_regex.IsMatch(e_string)
        Else
            Return False
        End If
    End Function

End Class
End Namespace
