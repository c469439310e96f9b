' Presents a navigable folder and file list built from an i_explorer. The empty real path stands
' for the top level, which lists the explorer's root folders. Any other path lists a back entry,
' its subfolders and, when show_files is set, its files. validate goes down by pushing the current
' real path on path_stack and goes back by popping it, then refreshes through update_your_target,
' which rebuilds the list via create_list. Lists longer than 50 entries are cached per path, and
' that cache entry is dropped whenever the path is entered from above.
Imports ZalviVo.DomotixMethods
Namespace DomotixProperties
Public Class cls_property_list_explorer
    Inherits cls_property_list

    ''' <summary>
    ''' Raised by validate when a file entry is chosen, carrying that entry's explorer item.
    ''' </summary>
    Public Event evt_file_selected(ByVal e_obj_file As ZalviVo.cls_explorer_item)
    Private obj_explorer As ZalviVo.i_explorer
    ''' <summary>
    ''' Path currently listed, where an empty string means the top level of root folders;
    ''' current_path only holds the display text.
    ''' </summary>
    Private current_real_path As String

    Public current_path As cls_property_string

    ''' <summary>
    ''' Real paths of the levels above the current one, most recent on top: entering a root or
    ''' folder pushes, going back pops.
    ''' </summary>
    Private path_stack As New Stack()
    Public show_files As Boolean = True

    ''' <summary>
    ''' Path to highlight after the next rebuild; going back sets it so the folder just left gets
    ''' selected, and select_default_item clears it.
    ''' </summary>
    Private item_to_select As String

    ''' <summary>
    ''' Maps a real path to a cloned list built for it; only lists of more than 50 entries are
    ''' stored.
    ''' </summary>
    Private h_cache As New Hashtable()

    ''' <summary>
    ''' The explorer is passed to set_obj_explorer, which resets to the top level and builds the
    ''' first list, so a non-null explorer gives a filled list at once.
    ''' </summary>
    Public Sub New(ByVal e_name As String, ByVal e_module_name As String, ByRef e_obj_explorer As ZalviVo.i_explorer)
        MyBase.New(e_name, e_module_name)
        Me.set_obj_explorer(e_obj_explorer)
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)

        Me.current_path = New cls_property_string("current_path", module_name & "." & name)
        Me.current_path.value = "Racine "
        e_properties.add(Me.current_path)

    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)
        ' Each method is registered as name.method so bound controls can call it by that key; goto
        ' takes the target path as its first parameter.
        e_methods.add(name & ".validate", AddressOf validate, "Valider l'élement courant", "Aucun")
        e_methods.add(name & ".select_next_file", AddressOf select_next_file, " Sélectionnre le prochain fichier", "Aucun")
        e_methods.add(name & ".goto", AddressOf [goto], "Aller dans le répertoire spécifié", "chemin du répertoire")
    End Sub

    Public Overrides Sub update_your_target()
        ' The list is rebuilt before the base class pushes it to targets, so targets receive
        ' entries for the current real path.
        Me.create_list()
        MyBase.update_your_target()
    End Sub

    Public Sub create_list()

        value.Clear()

        ' The cache is never consulted at the top level, so root folders are always read fresh
        ' from the explorer.
        If Not (current_real_path = "") AndAlso Me.h_cache.Contains(current_real_path) Then
            Dim l_selected_index As Integer = value.selected_index
            Dim l_selected_file_path As String = value.selected_file_path
            ' A clone of the cached list becomes the live value, so later changes to the live list
            ' leave the cached copy untouched; the selection fields read just before are copied
            ' onto it.
            Me._value = CType(DirectCast(h_cache.Item(current_real_path), col_listview_data).Clone, col_listview_data)
            Me._value.selected_file_path = l_selected_file_path
            ' A pending item_to_select takes priority over the previous index, so going back
            ' highlights the folder just left.
            If Not item_to_select = "" Then select_default_item() Else value.selected_index = l_selected_index
        Else
            Dim l_is_load_long As Boolean = Me.obj_explorer.does_list_loading_gonna_be_long(Me.current_real_path)
            ' The wait dialog is shown only for a non-top-level path the explorer reports as slow,
            ' and only if a dialog manager exists.
            If l_is_load_long And Not current_real_path = "" And Not IsNothing(cls_binder.dialog_manager) Then
                cls_binder.dialog_manager.show_wait("Chargement de la liste")
            End If
            If Not (IsNothing(obj_explorer)) Then
                Dim l_root_folders As ZalviVo.col_explorer_item = obj_explorer.root_folders
                ' At the top level with root folders, one root entry is made per folder; with no
                ' root folders, the empty path falls through to the folder and file listing
                ' instead.
                If current_real_path = "" AndAlso l_root_folders.Count > 0 Then
                    Dim l_folder As ZalviVo.cls_explorer_item
                    For Each l_folder In l_root_folders

                        Dim l_data As New cls_listview_data()
                        l_data.add_info("list_item_type", "root")
                        l_data.add_info("list_item_text", l_folder.text)
                        l_data.add_info("list_item_path", l_folder.path)
                        l_data.add_info("list_item_image", l_folder.image)
                        l_data.add_info("obj_item", l_folder)
                        value.add(l_data)

                    Next
                Else

                    ' The back entry exists only when root folders exist; validate ignores its
                    ' path and pops path_stack instead.
                    If l_root_folders.Count > 0 Then
                        Dim l_data As New cls_listview_data()
                        l_data.add_info("list_item_type", "back")
                        l_data.add_info("list_item_text", "Retour")
                        l_data.add_info("list_item_path", "")
                        value.Add(l_data)
                    End If

                    ' Both lists are fetched even when show_files is false; folders are always
                    ' listed before files.
                    Dim l_folder_list As ZalviVo.col_explorer_item = obj_explorer.get_folder_list(current_real_path)
                    Dim l_file_list As ZalviVo.col_explorer_item = obj_explorer.get_file_list(current_real_path)

                    Dim l_file As ZalviVo.cls_explorer_item
                    For Each l_file In l_folder_list
                        Dim l_data As New cls_listview_data()
                        l_data.add_info("list_item_type", "folder")
                        l_data.add_info("list_item_text", l_file.text)
                        l_data.add_info("list_item_path", l_file.path)
                        l_data.add_info("list_item_image", l_file.image)
                        l_data.add_info("obj_item", l_file)
                        value.add(l_data)
                    Next
                    If show_files Then
                        For Each l_file In l_file_list
                            Dim l_data As New cls_listview_data()
                            l_data.add_info("list_item_type", "file")
                            l_data.add_info("list_item_text", l_file.text)
                            l_data.add_info("list_item_path", l_file.path)
                            l_data.add_info("list_item_image", l_file.image)
                            ' The extension is the text after the last dot in the full path, so
                            ' "C:\v\clip.avi" gives "avi"; a path with no dot, or whose only dot
                            ' is its first character, gets no extension entry.
                            If l_file.path.LastIndexOf(".") > 0 Then
                                l_data.add_info("list_item_extension", l_file.path.Substring(l_file.path.LastIndexOf(".") + 1))
                            End If
                            l_data.add_info("obj_item", l_file)
                            Dim l_info As DictionaryEntry
                            ' Each extra key in the item's t_info is copied onto the entry, so
                            ' targets can show per-file details beyond the standard keys.
                            For Each l_info In l_file.t_info
                                l_data.add_info(CStr(l_info.Key), l_info.Value)
                            Next
                            value.add(l_data)
                        Next
                    End If
                End If
            End If
            If Not item_to_select = "" Then select_default_item()
            ' An existing cache entry is never overwritten here; a 51-entry folder is stored,
            ' while a 50-entry one is rebuilt on every visit.
            If Not (h_cache.Contains(current_real_path)) AndAlso value.Count > 50 Then
                h_cache.Add(current_real_path, value.Clone)
            End If
            If l_is_load_long And Not IsNothing(cls_binder.dialog_manager) Then cls_binder.dialog_manager.close_wait()
        End If
    End Sub

    Public Sub select_next_file(ByVal e_param As Object, ByVal e_param2 As Object)

    End Sub

    ''' <summary>
    ''' Acts on current_item by its list_item_type: roots and folders descend, a file reports a
    ''' selection, the back entry ascends, and the list is refreshed afterwards.
    ''' </summary>
    Public Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        value.selected_file_path = ""

        Select Case current_item.value("list_item_type")
            Case "root"
                ' Entering a root replaces the breadcrumb with "> " and the root's text instead of
                ' appending to it.
                current_path.value = ("> " & current_item.value("list_item_text"))
                path_stack.Push(current_real_path)
                current_real_path = current_item.value("list_item_path")
                value.selected_index = 0

                ' Dropping the cache for the path being entered forces a fresh read on each visit
                ' from above, while going back can still reuse the cached list.
                If h_cache.Contains(current_real_path) Then
                    h_cache.Remove(current_real_path)
                End If
            Case "folder"
                current_path.value &= " > " & current_item.value("list_item_text")
                path_stack.Push(current_real_path)
                current_real_path = current_item.value("list_item_path")
                value.selected_index = 0

                If h_cache.Contains(current_real_path) Then
                    h_cache.Remove(current_real_path)
                End If
            Case "file"
                ' A file keeps the current folder; the list is refreshed with the selected path,
                ' the event is raised, and Exit Sub skips the shared refresh below.
                Me.value.selected_file_path = current_item.value("list_item_path")
                Me.update_your_target()
                RaiseEvent evt_file_selected(current_item.value("obj_item"))
                Exit Sub
            Case "back"
                item_to_select = current_real_path
                ' Cuts the last " > segment" from the breadcrumb: in "> Movies > Kids" the last
                ' ">" is at index 9, so Substring(0, 8) leaves "> Movies", whose only ">" is at
                ' index 0 and so next becomes "Racine".
                If current_path.value.LastIndexOf(">") > 0 Then
                    current_path.value = current_path.value.Substring(0, current_path.value.LastIndexOf(">") - 1)
                Else
                    current_path.value = "Racine"
                End If
                ' A non-zero count counts as True; with an empty stack the list falls back to the
                ' top level.
                If path_stack.Count Then
                    current_real_path = path_stack.Pop()
                Else
                    current_real_path = ""
                End If

        End Select
        Me.update_your_target()
    End Sub

    ''' <summary>
    ''' A null explorer leaves the current explorer and list unchanged; a non-null one resets to the
    ''' top level and rebuilds at once.
    ''' </summary>
    Public Sub set_obj_explorer(ByRef e_obj_explorer As ZalviVo.i_explorer)
        If IsNothing(e_obj_explorer) Then
        Else
            Me.obj_explorer = e_obj_explorer
            Me.current_real_path = ""
            Me.update_your_target()
        End If
    End Sub


    ''' <summary>
    ''' Returns list_item_path of each file entry in display order, skipping roots, folders and the
    ''' back entry; it is empty when show_files is false.
    ''' </summary>
    Public Function get_file_list() As ArrayList
        Dim l_file_list As New ArrayList()

        Dim l_item As cls_listview_data
        For Each l_item In value
            If l_item.t_info("list_item_type") = "file" Then
                l_file_list.Add(l_item.t_info("list_item_path"))
            End If
        Next
        Return l_file_list
    End Function

    ''' <summary>
    ''' Jumps straight to e_param as the real path without pushing path_stack or changing
    ''' current_path, so a later back returns to whatever the stack already holds.
    ''' </summary>
    Public Sub [goto](ByVal e_param As Object, ByVal e_param2 As Object)
        current_real_path = e_param
        update_your_target()
    End Sub

    ''' <summary>
    ''' Selects the first entry whose path equals item_to_select; if none matches, the index ends
    ''' equal to the entry count, and item_to_select is cleared either way.
    ''' </summary>
    Private Sub select_default_item()
        Dim l_index As Integer = 0
        Dim l_item As cls_listview_data
        For Each l_item In value
            If l_item.t_info("list_item_path") = item_to_select Then
                Exit For
            End If
            l_index += 1
        Next

        value.selected_index = l_index
        item_to_select = ""

    End Sub
End Class
End Namespace
