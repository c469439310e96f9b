' Runs the photo module. create_objects registers eight directory slots and slideshow settings,
' and copies the thumbnail database into the preference directory. declare_properties then builds
' one cls_photo_lib and shares it with the folder explorer and the file indexer. It fills both
' with the configured folders and starts indexing; when indexing finds new items, the explorer is
' refreshed. show_picture loads a file into current_picture on a background thread,
' set_picture_for_rotation builds rotated previews of it, and apply_rotation writes the chosen
' rotation back to the file and its library entry. declare_properties must run before
' declare_methods, which uses is_playing.
Imports ZalviVo
Imports ZalviVo.cls_binder
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods
Imports DomotixTools
Imports Microsoft.VisualBasic

'/////////////////////////////////////////////////////////////////////////////////////////
'
'   Modules
'
'/////////////////////////////////////////////////////////////////////////////////////////

Imports System.IO
Imports System.Drawing

Namespace BrilaDor
Public Class photo
    Inherits cls_module
    ''' <summary>
    ''' Holds the folder browser in obj_photo_explorer; its root folders are rebuilt by
    ''' init_explorer_root_folders.
    ''' </summary>
    Private obj_explorer As cls_main_photo_explorer
    Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("photo", e_module_directory, e_pref_directory)
    End Sub
    Private photo_explorer As cls_property_explorer
    Private current_picture As cls_property_image
    ''' <summary>
    ''' Path of the picture last asked for; the load thread reads it and apply_rotation saves the
    ''' rotated image back to it.
    ''' </summary>
    Private current_picture_path As String
    Private is_playing As cls_property_boolean
    ''' <summary>
    ''' Number of picture_dirN preference slots; every loop over the slots runs from 1 to this
    ''' value.
    ''' </summary>
    Const k_directory_count = 8
    '---------------------------------------------------------------------------------------------------------------------------
    '   declare_methods
    '---------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        e_methods.add("set_directories", AddressOf set_directories, "Définir les répertoires photos", "Aucun")
        e_methods.add("apply_rotation", AddressOf apply_rotation, "Appliquer la rotation sélectionnée", "Aucun")
        e_methods.add("set_picture_for_rotation", AddressOf set_picture_for_rotation, "Définir l'image pour laquelle appliquer la rotation", "Aucun")
        e_methods.add("check_directories_exist", AddressOf check_directories_exist, "Verifie si les répertoires photos sont définis. Si ce n'est pas le cas, propose", "Aucun")
        e_methods.add("show_picture", AddressOf show_picture, "affiche l'image de l'elt sélectionné", "chemin de l'image")
        e_methods.add("reset_db", AddressOf reset_db, "Reset la base", "Aucun")
        ' is_playing is created in declare_properties, so that call must come first or this line
        ' fails on Nothing.
        is_playing.declare_methods(e_methods)
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    '   declare_properties
    '---------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)

        ' Created first because the explorer and the indexer below are given this same instance.
        obj_lib = New cls_photo_lib(pref_directory)
        current_picture = New cls_property_image("current_picture", module_name)
        list_rotation = New cls_property_list("list_rotation", module_name)
        is_playing = New cls_property_boolean("is_playing", module_name)

        e_properties.add(current_picture)
        e_properties.add(list_rotation)
        e_properties.add(is_playing)

        ' The same extension list goes to the explorer and the indexer, so both handle the same
        ' file types.
        obj_explorer = New cls_main_photo_explorer(pref_directory, k_extensions, obj_lib)
        photo_explorer = New cls_property_explorer("photo_explorer", module_name, obj_explorer)
        e_properties.add(photo_explorer)

        ' photo_explorer must already exist, because init_explorer_root_folders ends by refreshing
        ' it.
        init_explorer_root_folders()

        obj_indexer = New cls_photo_file_indexer(k_extensions, pref_directory, obj_lib)
        init_and_launch_analyse()
    End Sub
    Public Sub reset_db(ByVal e_param As Object, ByVal e_param2 As Object)
        If dialog_manager.show_yes_no("Etes vous sur de vouloir réinitialiser la base ?") Then
            ' The base is emptied, then the indexer is reset and relaunched over the configured
            ' folders; the explorer is refreshed only after that.
            obj_lib.reset_db()
            obj_indexer.clear_scan_date()
            init_and_launch_analyse()
            dialog_manager.show_info("La base de données a été réinitialisée.")
            photo_explorer.update_your_target()
        End If
    End Sub
    Public Sub check_directories_exist(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not does_directories_are_set() Then
            ' Any wait dialog is closed before the yes/no question is asked.
            dialog_manager.close_wait()
            Dim b_resp As Boolean = dialog_manager.show_yes_no(cls_translation.get_translation("photo", "picture_directories_are_not_set"))
            If b_resp Then
                set_directories(Nothing, Nothing)
            End If
        End If
    End Sub
    Public Sub set_directories(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim i_choice As Integer = 0
        ' The loop keeps offering slots until a dialog is cancelled; i_choice starts at 0 only so
        ' the loop is entered.
        While i_choice <> -1
            ' The list is rebuilt on each pass, so it shows the edits of the previous pass; empty
            ' slots show the translated free_place text.
            Dim col_picture_directory As New ArrayList
            Dim i As Integer
            For i = 1 To k_directory_count
                Dim s_pict As String = pref.get_param("picture_dir" & i)
                If s_pict = "" Then s_pict = cls_translation.get_translation("photo", "free_place")
                col_picture_directory.Add(s_pict)
            Next
            i_choice = dialog_manager.show_choice(cls_translation.get_translation("photo", "select_place_to_set"), col_picture_directory)
            If i_choice = -1 Then Exit While
            Dim b_delete As Boolean
            ' show_choice returns a 0-based index while slots are 1-based, so index 2 edits
            ' picture_dir3.
            If pref.get_param("picture_dir" & (i_choice + 1)) <> "" Then
                Dim col_action_for_existing_folder As New ArrayList
                col_action_for_existing_folder.Add(cls_translation.get_translation("photo", "change_directory"))
                col_action_for_existing_folder.Add(cls_translation.get_translation("photo", "delete_directory"))
                ' For a used slot, 0 means change and 1 means delete; cancelling leaves the whole
                ' loop.
                Dim rc As Integer = dialog_manager.show_choice(cls_translation.get_translation("photo", "title_action_for_directory"), col_action_for_existing_folder)
                If rc = -1 Then Exit While
                If rc = 0 Then b_delete = False
                If rc = 1 Then b_delete = True
            Else : b_delete = False
            End If
            If b_delete Then
                pref.set_param("picture_dir" & (i_choice + 1), "")
                pref.save()
            Else
                Dim s_directory As String = dialog_manager.show_directory_selector(cls_translation.get_translation("photo", "select_directory_to_add"))
                ' An empty result from the directory selector ends the loop without touching the
                ' slot.
                If s_directory = "" Then Exit While
                pref.set_param("picture_dir" & (i_choice + 1), s_directory)
                pref.save()
            End If
        End While
        ' Root folders and indexing are redone once after the loop, however it was left, even if
        ' nothing changed.
        init_explorer_root_folders()
        init_and_launch_analyse()
    End Sub
    Private Sub init_explorer_root_folders()
        ' Roots are rebuilt from scratch on each call, so a cleared slot disappears from the
        ' browser.
        obj_explorer.obj_photo_explorer.remove_all_root_folder()
        Dim i As Byte
        For i = 1 To k_directory_count
            If pref.get_param("picture_dir" & i) <> "" Then
                obj_explorer.obj_photo_explorer.add_root_folder(pref.get_param("picture_dir" & i))
            End If
        Next
        ' With no configured folder, the browser falls back to partitions, desktop, removable
        ' drives and CD-ROM drives.
        If obj_explorer.obj_photo_explorer.root_folders.Count = 0 Then
            obj_explorer.obj_photo_explorer.add_partitions()
            obj_explorer.obj_photo_explorer.add_desktop()
            obj_explorer.obj_photo_explorer.add_amovible_drives()
            obj_explorer.obj_photo_explorer.add_cdrom()
        End If
        photo_explorer.update_your_target()
    End Sub

    '---------------------------------------------------------------------------------------------------------------------------
    '   show_picture
    '---------------------------------------------------------------------------------------------------------------------------
    ' affiche l'image dans la propriété current_picture
    '---------------------------------------------------------------------------------------------------------------------------
    Private t As Threading.Thread
    Private Sub show_picture(ByVal e_param As Object, ByVal e_param2 As Object)
        ' A path that names no existing file is ignored and the current picture stays.
        If File.Exists(e_param.ToString) Then
            ' The picture is loaded and saved by GDI+, which takes the path as the system writes it.
            current_picture_path = e_param.ToString.Replace("\", Path.DirectorySeparatorChar)
            ' A load still running for an earlier selection is aborted, and any exception from
            ' that is swallowed, so the new load does not wait on it.
            If Not IsNothing(t) Then
                Try
                    t.Abort()
                Catch ex As Exception
                End Try
            End If
            t = New Threading.Thread(AddressOf load_current_picture)
            t.Name = "thread_load_photo"
            t.Start()
        End If
    End Sub
    ''' <summary>
    ''' Runs on thread_load_photo; the previous image is disposed before the new one is read, so if
    ''' reading fails current_picture stays Nothing.
    ''' </summary>
    Private Sub load_current_picture()
        Dim img As Image
        Try
            If Not IsNothing(current_picture.value) Then
                current_picture.value.Dispose()
                current_picture.value = Nothing
            End If
            ' Image.FromFile keeps the file open for the life of the image, which is why
            ' apply_rotation disposes it before saving over the same path.
            img = Image.FromFile(current_picture_path)
        Catch ex As Exception
            Exit Sub
        End Try
        current_picture.value = img
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    '   apply_rotation
    '---------------------------------------------------------------------------------------------------------------------------
    ' applique une rotation à l'image contenue dans current_picture
    '---------------------------------------------------------------------------------------------------------------------------
    Public Sub apply_rotation(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The wait dialog is closed on both the success and the failure path below.
        dialog_manager.show_wait(cls_translation.get_translation("photo", "rotation_in_progress"))
        Try
            ' The clone lets the loaded image be disposed, releasing its file, before the clone is
            ' written over that file.
            Dim b_new_bmp As Image = current_picture.value.Clone
            ' Any other value, including 0, leaves the clone unrotated, so the file is saved back
            ' as it was.
            Select Case e_param.ToString
                Case "90" : b_new_bmp.RotateFlip(RotateFlipType.Rotate90FlipNone)
                Case "180" : b_new_bmp.RotateFlip(RotateFlipType.Rotate180FlipNone)
                Case "270" : b_new_bmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
            End Select
            current_picture.value.Dispose()
            GC.Collect()
            b_new_bmp.Save(current_picture_path)
            ' The old thumbnail is dropped and the file is added again, so the library's entry
            ' follows the rotated file.
            obj_lib.delete_thumb(current_picture_path)
            obj_lib.add_image(current_picture_path)
            ' Reloads the rotated file into current_picture through the usual background load.
            show_picture(current_picture_path, Nothing)
        Catch ex As Exception
            dialog_manager.close_wait()
            ' Any failure lands here, such as no picture loaded or a file that cannot be written.
            dialog_manager.show_info(cls_translation.get_translation("photo", "unable_to_rotate"))
            Exit Sub
        End Try
        dialog_manager.close_wait()
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    '   set_picture_for_rotation
    '---------------------------------------------------------------------------------------------------------------------------
    ' fais la rotation d'une image pour montrer plusieurs possibilité de rotation
    '---------------------------------------------------------------------------------------------------------------------------
    Public Sub set_picture_for_rotation(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Previews are rebuilt from an empty list on every call.
        list_rotation.clear(Nothing, Nothing)
        Dim b_picture As Image = current_picture.value.Clone
        Dim d_ratio As Double = b_picture.Height / b_picture.Width
        ' Previews are 250 pixels wide and keep the aspect ratio: for 4000 by 3000 the ratio is
        ' 0.75, giving a height of 187.5, which VB converts to the even 188.
        Dim b_normal As Image = b_picture.GetThumbnailImage(250, 250 * d_ratio, Nothing, New IntPtr)
        ' The full-size clone is no longer needed once the thumbnail exists; all four previews
        ' derive from b_normal.
        b_picture.Dispose()
        Dim b_90 As Image, b_180 As Image, b_270 As Image
        Dim data As New cls_listview_data()
        data.add_info("list_item_text", "Normal")
        data.add_info("list_item_image", b_normal)
        ' The angle strings match those apply_rotation switches on, and 0 falls to no rotation
        ' there.
        data.add_info("list_item_angle", "0")
        list_rotation.add_item(data, True)
        data = New cls_listview_data()
        ' Each angle gets its own clone because RotateFlip changes the image in place.
        b_90 = b_normal.Clone
        b_90.RotateFlip(RotateFlipType.Rotate90FlipNone)
        data.add_info("list_item_text", "90°")
        data.add_info("list_item_image", b_90)
        data.add_info("list_item_angle", "90")
        list_rotation.add_item(data, True)
        data = New cls_listview_data()
        b_180 = b_normal.Clone
        b_180.RotateFlip(RotateFlipType.Rotate180FlipNone)
        data.add_info("list_item_text", "180°")
        data.add_info("list_item_image", b_180)
        data.add_info("list_item_angle", "180")
        list_rotation.add_item(data, True)
        data = New cls_listview_data()
        b_270 = b_normal.Clone
        b_270.RotateFlip(RotateFlipType.Rotate270FlipNone)
        data.add_info("list_item_text", "270°")
        data.add_info("list_item_image", b_270)
        data.add_info("list_item_angle", "270")
        list_rotation.add_item(data, True)
    End Sub
    Private Function does_directories_are_set() As Boolean
        Dim i As Byte
        For i = 1 To k_directory_count
            ' Returns True as soon as any one of the slots is non-empty.
            If pref.get_param("picture_dir" & i) <> "" Then
                Return True
            End If
        Next
        Return False
    End Function
    '---------------------------------------------------------------------------------------------------------------------------
    '   create_objects
    '---------------------------------------------------------------------------------------------------------------------------
    ' cree les objets necessaires au fonctionnement du module
    '---------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub create_objects()
        Dim i As Byte
        For i = 1 To k_directory_count
            ' Each slot is registered with an empty default, so a new install starts with no
            ' picture folders.
            pref.add_parameter("picture_dir" & i, "", cls_pref.enum_parameter_type.directory, "Répertoire " & i, "Répertoire " & i & " contenant des images ou photos", True, "", "Tous")
        Next
        pref.add_parameter("default_slideshow_interval", "4", cls_pref.enum_parameter_type.[integer], "Interval par défaut pour le diaporama", "Interval par défaut pour le diaporama", True, "", "Tous")
        pref.add_parameter("enable_slideshow_interval_setting", "true", cls_pref.enum_parameter_type.[boolean], "permettre de définir le temps entre 2 images ?", "", True, "", "Tous")
        pref.save()
        ' copie de la base de données si elle n'existe pas
        Dim t_file As String = pref_directory & "picture_thumb.mdb"
        ' The model database is copied only when none exists yet, so an existing base is kept; a
        ' failed copy is logged and not raised.
        If Not File.Exists(t_file) Then
            Try
                Dim t_file_model As String = module_directory & "picture_thumb.mdb"
                File.Copy(t_file_model, t_file)
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "impossible de copier la base de données photo: " & ex.Message)
            End Try
        End If
    End Sub

    '---------------------------------------------------------------------------------------------------------------------------
    '   init_and_launch_analyse
    '---------------------------------------------------------------------------------------------------------------------------
    Private WithEvents obj_indexer As cls_photo_file_indexer
    Private obj_lib As cls_photo_lib
    Private Const k_extensions = ";jpg;jpeg;gif;bmp;tiff;png;"
    Private Sub init_and_launch_analyse()
        ' The indexer's folders are cleared first, so a removed slot stops being indexed.
        obj_indexer.clear_root_folders()
        Dim i As Byte
        For i = 1 To k_directory_count
            Dim s_param As String
            s_param = pref.get_param("picture_dir" & i)
            If s_param <> "" AndAlso Not IsNothing(s_param) Then
                obj_indexer.add_root_folder(s_param)
            End If
        Next
        obj_indexer.analyse()
    End Sub
    Private Sub obj_indexer_evt_indexation_ended_and_new_items_found() Handles obj_indexer.evt_indexation_ended_and_new_items_found
        ' The explorer is refreshed only when indexing ended with new items found.
        photo_explorer.update_your_target()
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    '   list_rotation
    '---------------------------------------------------------------------------------------------------------------------------
    ' aperçus des rotations possibles de l'image courante
    '---------------------------------------------------------------------------------------------------------------------------
    Private list_rotation As cls_property_list
End Class

End Namespace
