' Gives the application a file manager module whose actions copy, cut, paste, rename and delete
' files or folders, and rebuild the root folders shown in an explorer property. copy and cut only
' store a source path in the copy_src property and set a cut flag. paste later copies that source
' into the folder it receives and, for a cut, passes the source to delete. declare_properties
' wraps whatever obj_explorer holds at that moment in the explorer property, and create_objects
' builds and fills that explorer. Failures are not raised; each one is reported through a
' translated dialog message.
Imports ZalviVo
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixProperties
Imports ZalviVo.cls_disk_explorer
Imports ZalviVo.cls_binder

''' <summary>
''' Thin subclass of the disk explorer that only forwards the allowed-extensions string to its base
''' constructor.
''' </summary>
Public Class cls_my_explorer
    Inherits ZalviVo.cls_disk_explorer

    Public Sub New(ByVal e_allowed_file_extensions As String)
        MyBase.New(e_allowed_file_extensions)
    End Sub
End Class

Public Class domotix_file_manager
    Inherits DomotixModules.cls_module

    ''' <summary>
    ''' Property that exposes obj_explorer; methods call update_your_target on it after a change on
    ''' disk so the view is refreshed.
    ''' </summary>
    Public file_manager_explorer As cls_property_explorer
    Public obj_explorer As cls_disk_explorer
    ''' <summary>
    ''' Module property holding the path remembered by copy or cut; an empty value means nothing is
    ''' waiting to be pasted.
    ''' </summary>
    Private copy_src As cls_property_string
    ''' <summary>
    ''' True when the remembered source came from cut, so paste removes it after copying; it is
    ''' reset to False after every paste and after any copy failure.
    ''' </summary>
    Private copy_cut As Boolean

    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("domotix_file_manager", e_module_directory, e_pref_directory)
    End Sub

    ''' <summary>
    ''' Registers the six actions with their French descriptions, then lets the explorer property
    ''' add its own methods to the same collection.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        e_methods.add("copy", AddressOf copy, "Copier un dossier ou un fichier", "chemin source")
        e_methods.add("cut", AddressOf cut, "Couper un dossier ou un fichier", "chemin source")
        e_methods.add("paste", AddressOf paste, "Coller un dossier ou un fichier", "chemin source")
        e_methods.add("rename", AddressOf rename, "Renommer un dossier ou un fichier", "chemin source")
        e_methods.add("delete", AddressOf delete, "Supprimer un dossier ou un fichier", "chemin source")
        e_methods.add("update", AddressOf update, "Mettre à jour la liste des root folder", "Aucun")
        file_manager_explorer.declare_methods(e_methods)
    End Sub

    ''' <summary>
    ''' Rebuilds the root folder list, then asks the explorer property to refresh so the new list is
    ''' shown.
    ''' </summary>
    Public Sub update(ByVal e_param As Object, ByVal e_param2 As Object)
        fill_explorer()
        file_manager_explorer.update_your_target()
    End Sub

    ''' <summary>
    ''' An empty path is ignored and any earlier remembered source is kept; otherwise the path
    ''' replaces it and the pending operation becomes a copy.
    ''' </summary>
    Public Sub copy(ByVal e_param As Object, ByVal e_param2 As Object)
        If e_param.ToString = "" Then Return
        copy_src.value = e_param.ToString
        copy_cut = False
    End Sub

    Public Sub cut(ByVal e_param As Object, ByVal e_param2 As Object)
        If e_param.ToString = "" Then Return
        copy_src.value = e_param.ToString
        copy_cut = True
    End Sub

    ''' <summary>
    ''' e_param is the destination folder, and the item keeps its own name there: source C:\a\b.txt
    ''' pasted into D:\x gives D:\x\b.txt.
    ''' </summary>
    Public Sub paste(ByVal e_param As Object, ByVal e_param2 As Object)
        If copy_src.value = "" Then
            dialog_manager.show_info(DomotixTools.cls_translation.get_translation("domotix_file_manager", "no_copy_item"))
            Return
        End If

        ' The file and folder branches are checked separately, so a source that no longer exists
        ' copies nothing here but is still cleared below.
        If IO.File.Exists(copy_src.value) Then
            Try
                dialog_manager.show_wait(DomotixTools.cls_translation.get_translation("domotix_file_manager", "copy_in_progress"))
                ' File.Copy is called without the overwrite flag, so an existing file of the same
                ' name in the destination throws and ends in the catch.
                IO.File.Copy(copy_src.value, IO.Path.Combine(e_param.ToString, IO.Path.GetFileName(copy_src.value)))
            Catch ex As Exception
                ' Clearing the cut flag on failure keeps the source from being deleted below.
                copy_cut = False
                dialog_manager.show_info(DomotixTools.cls_translation.get_translation("domotix_file_manager", "unable_to_copy_file"))
            End Try
            dialog_manager.close_wait()
        End If
        If IO.Directory.Exists(copy_src.value) Then
            dialog_manager.show_wait(DomotixTools.cls_translation.get_translation("domotix_file_manager", "copy_in_progress"))
            Try
                ' Trailing slashes are trimmed so GetFileName returns the folder's own name: for
                ' C:\data\photos\ it gives photos, and the tree is copied into the destination
                ' under that name.
                DomotixTools.cls_files.CopyDirectory(copy_src.value, IO.Path.Combine(e_param.ToString(), IO.Path.GetFileName(copy_src.value.TrimEnd("\"c, "/"c))))
            Catch ex As Exception
                copy_cut = False
                dialog_manager.show_info(DomotixTools.cls_translation.get_translation("domotix_file_manager", "unable_to_copy_folder"))
            End Try
            dialog_manager.close_wait()
        End If
        ' For a cut, the source goes through delete, which asks for confirmation before removing
        ' it and refreshes the explorer.
        If copy_cut Then
            delete(copy_src.value, Nothing)
        End If
        ' The remembered source is cleared in every case, so a second paste without a new copy or
        ' cut shows the no_copy_item message.
        copy_src.value = ""
        copy_cut = False
    End Sub

    ''' <summary>
    ''' Splits the path at its last backslash into the folder, which keeps its trailing backslash,
    ''' and the name. It then asks for a new name on the on-screen keyboard, prefilled with the old
    ''' one, and moves the item within the same folder. Example: C:\docs\ becomes C:\docs, with
    ''' folder C:\ and name docs.
    ''' </summary>
    Public Sub rename(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim str_item As String = e_param.ToString
        If str_item.EndsWith("\") Then
            str_item = str_item.Substring(0, str_item.Length - 1)
        End If
        Dim str_folder As String = str_item.Substring(0, str_item.LastIndexOf("\"c) + 1)
        Dim str_item_name As String = str_item.Substring(str_item.LastIndexOf("\"c) + 1)
        Dim str_new_name As String = dialog_manager.show_keyboard(DomotixTools.cls_translation.get_translation("domotix_file_manager", "rename_item"), str_item_name)
        ' An empty answer cancels the rename.
        If str_new_name = "" Then Return

        If IO.File.Exists(str_item) Then
            Try
                IO.File.Move(str_folder + str_item_name, str_folder + str_new_name)
                file_manager_explorer.update_your_target()
            Catch ex As Exception
                dialog_manager.show_info(DomotixTools.cls_translation.get_translation("domotix_file_manager", "unable_to_rename_file"))
            End Try
        End If
        If IO.Directory.Exists(str_item) Then
            Try
                IO.Directory.Move(str_folder + str_item_name, str_folder + str_new_name)
                file_manager_explorer.update_your_target()
            Catch ex As Exception
                dialog_manager.show_info(DomotixTools.cls_translation.get_translation("domotix_file_manager", "unable_to_rename_folder"))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The path is inserted into the translated confirmation text. Folders are deleted recursively
    ''' with all their contents, and the explorer view refreshes only after a successful delete.
    ''' </summary>
    Public Sub delete(ByVal e_param As Object, ByVal e_param2 As Object)
        If e_param.ToString = "" Then Return
        If dialog_manager.show_yes_no(DomotixTools.cls_translation.get_translation("domotix_file_manager", "confirm_delete_item", e_param.ToString)) Then
            If IO.File.Exists(e_param.ToString()) Then
                Try
                    IO.File.Delete(e_param.ToString)
                    file_manager_explorer.update_your_target()
                Catch ex As Exception
                    dialog_manager.show_info(DomotixTools.cls_translation.get_translation("domotix_file_manager", "unable_to_delete"))
                End Try
            End If
            If IO.Directory.Exists(e_param.ToString()) Then
                Try
                    IO.Directory.Delete(e_param.ToString, True)
                    file_manager_explorer.update_your_target()
                Catch ex As Exception
                    dialog_manager.show_info(DomotixTools.cls_translation.get_translation("domotix_file_manager", "unable_to_delete"))
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' copy_src is registered like any other module property; the explorer property wraps
    ''' obj_explorer as it stands at this point, cast to the i_explorer interface.
    ''' </summary>
    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        copy_src = New cls_property_string("copy_src", MyBase.module_name)
        e_properties.add(copy_src)
        file_manager_explorer = New cls_property_explorer("list_explorer", MyBase.module_name, CType(obj_explorer, i_explorer))
        e_properties.add(file_manager_explorer)
    End Sub

    Public Overrides Sub create_objects()
        ' An empty extensions string is passed to the base explorer.
        obj_explorer = New cls_my_explorer("")
        fill_explorer()
    End Sub

    ''' <summary>
    ''' Clears the root folders first so that repeated calls from update do not duplicate entries,
    ''' then re-adds each source through the add_ calls in this fixed order and turns on display of
    ''' file extensions.
    ''' </summary>
    Private Sub fill_explorer()
        obj_explorer.root_folders.Clear()
        obj_explorer.add_amovible_drives()
        obj_explorer.add_cdrom()
        obj_explorer.add_desktop()
        obj_explorer.add_my_documents()
        obj_explorer.add_network_drives()
        obj_explorer.add_partitions()
        obj_explorer.show_extension = True
    End Sub

End Class
