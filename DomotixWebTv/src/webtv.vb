Imports ZalviVo
Imports System.IO
Imports DomotixVlc

Public Class webtv
    Inherits DomotixModules.cls_module_player

    'EXPLORER
    Public webtv_explorer As DomotixProperties.cls_property_explorer
    Public obj_explorer As cls_webtv_lib


    Public ctrl_webtv As DomotixProperties.cls_property_control
    Public obj_vlc As cls_vlc
    Public ctrl_vlc As Panel

    Public webtv_to_edit As DomotixProperties.cls_property_hashtable

    '/////////////////////////////////////////////////
    'Constructor
    '/////////////////////////////////////////////////
    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("webtv", e_module_directory, e_pref_directory)
    End Sub

    '/////////////////////////////////////////////////
    'Methods declaration
    '/////////////////////////////////////////////////
    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)


        e_methods.add("remove_from_favorites", AddressOf Me.remove_from_favorites, "Supprime une webtv des favoris", "numéro de la webtv")
        e_methods.add("add_to_favorites", AddressOf Me.add_to_favorites, "ajouter une webtv aux favoris", "numéro de la webtv")

        e_methods.add("edit_webtv_country", AddressOf Me.edit_webtv_country, "Modifier le pays de la webtv en cours d'édition", "aucun")
        e_methods.add("edit_webtv_description", AddressOf Me.edit_webtv_description, "Modifier la description de la webtv en cours d'édition", "aucun")
        e_methods.add("edit_webtv_image", AddressOf Me.edit_webtv_image, "Modifier l'image de la webtv en cours d'édition", "aucun")
        e_methods.add("edit_webtv_url", AddressOf Me.edit_webtv_url, "Modifier L'url de la webtv en cours d'édition", "aucun")
        e_methods.add("edit_webtv_name", AddressOf Me.edit_webtv_name, "Modifier le nom de la webtv en cours d'édition", "aucun")

        e_methods.add("set_webtv_to_edit", AddressOf Me.set_webtv_to_edit, "définir la webtv à editer", "Numéro de la webtv", "aucun")
        e_methods.add("create_webtv", AddressOf Me.create_webtv, "Créer une nouvelle webtv", "Aucun")
        e_methods.add("delete_webtv", AddressOf Me.delete_webtv, "Supprime une webtv", "numéro de la webtv")

        ' webtv_explorer is created in declare_properties, so that must run before this call.
        Me.webtv_explorer.declare_methods(e_methods)

        MyBase.declare_methods(e_methods)
    End Sub

    '/////////////////////////////////////////////////
    'Declare the properties
    '/////////////////////////////////////////////////
    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)

        ' obj_explorer is assigned only in create_objects, so create_objects must run before this
        ' for the explorer to be bound to a library rather than Nothing.
        webtv_explorer = New DomotixProperties.cls_property_explorer("webtv_explorer", Me.module_name, obj_explorer)
        e_properties.add(webtv_explorer)

        obj_vlc = New cls_vlc
        ctrl_vlc = New Panel
        ctrl_vlc.BackColor = Color.Black
        obj_vlc.VideoOutput = ctrl_vlc
        Dim result As Boolean
        result = obj_vlc.Initialize()
        Me.ctrl_webtv = New ZalviVo.DomotixProperties.cls_property_control("ctrl_webtv", Me.module_name, Me.ctrl_vlc)
        e_properties.add(ctrl_webtv)


        webtv_to_edit = New ZalviVo.DomotixProperties.cls_property_hashtable("webtv_to_edit", Me.module_name)
        webtv_to_edit.value.Add("name", "")
        webtv_to_edit.value.Add("country", "")
        webtv_to_edit.value.Add("description", "")
        webtv_to_edit.value.Add("url", "")
        webtv_to_edit.value.Add("img", Nothing)
        webtv_to_edit.value.Add("num", Nothing)
        e_properties.add(webtv_to_edit)

        MyBase.declare_properties(e_properties)
    End Sub

    '/////////////////////////////////////////////////
    'Create objects
    '/////////////////////////////////////////////////
    Public Overrides Sub create_objects()

        Dim src_file As String
        'Copy the database file
        Dim dst_file As String = Me.pref_directory & "domotix_webtv.mdb"
        ' The database is copied only when the preferences copy is missing, so later edits there
        ' survive restarts. A failed copy is only logged, and the library below is still built on
        ' that path.
        If Not System.IO.File.Exists(dst_file) Then
            Try
                src_file = Me.module_directory & "domotix_webtv.mdb"
                File.Copy(src_file, dst_file)
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "impossible de copier la base de données webtv: " & ex.Message)
            End Try
        End If

        obj_explorer = New cls_webtv_lib(Me.pref_directory)
    End Sub

    '/////////////////////////////////////////////////
    'Fonctions du lecteur
    '/////////////////////////////////////////////////
    Public Overrides Sub [next](ByVal e_param As Object, ByVal e_param2 As Object)
    End Sub

    Public Overrides Sub pause(ByVal e_param As Object, ByVal e_param2 As Object)

    End Sub

    Public Overrides Sub previous(ByVal e_param As Object, ByVal e_param2 As Object)
    End Sub

    Public Overrides Sub [stop](ByVal e_param As Object, ByVal e_param2 As Object)
        obj_vlc.Stop()
    End Sub

    Public Overrides Sub play(ByVal e_param As Object, ByVal e_param2 As Object)
        MyBase.play(e_param, Nothing)

        Dim web_tv As cls_webtv
        'Recuperation de la webtv
        web_tv = obj_explorer.get_webtv_by_num(e_param)

        'Si la webtv n'est pas référencée
        If IsNothing(web_tv) Then Exit Sub

        Dim result As cls_vlc.Error
        ' This preset means "not played". If anything in the Try throws, result keeps it and, as
        ' long as it differs from cls_vlc.Error.NoErr, the check below shows the error dialog.
        result = -666
        Try
            ' Stopping and clearing the playlist first leaves the chosen url as the only target,
            ' so Play starts this channel and not an earlier entry.
            obj_vlc.Stop()
            obj_vlc.PlaylistClear()
            obj_vlc.AddTarget(web_tv.url, Nothing)
            result = obj_vlc.Play()


        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de lire la webtv: " & ex.Message)
        End Try

        ' On failure the now-playing fields are blanked so they do not keep showing the previous
        ' channel.
        If result <> cls_vlc.Error.NoErr Then
            cls_binder.dialog_manager.show_info("Impossible d'afficher la Web TV")
            Me.current_author.value = ""
            Me.current_title.value = ""
            Me.current_cover.value = Nothing
            Exit Sub
        End If

        ' The player's author and title slots carry the channel's name and country.
        Me.current_author.value = web_tv.name
        Me.current_title.value = web_tv.country
        Me.current_cover.value = web_tv.img
    End Sub


#Region "Webtv functions"

    Public Sub delete_webtv(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNumeric(e_param) Then Exit Sub

        ' IsNumeric lets decimals through, and the conversion rounds to even: "2.5" gives 2 and
        ' "3.5" gives 4. A value beyond the Integer range throws an OverflowException here.
        Dim num As Integer = e_param 'num de la webtv

        'On la recup pour avoir son nom
        Dim webtv As cls_webtv = obj_explorer.get_webtv_by_num(num)

        'Si la webtv n'est pas référencée
        If IsNothing(webtv) Then Exit Sub

        ' num names an existing channel here, since its name is read for the confirmation.
        If cls_binder.dialog_manager.show_yes_no("Souhaitez vous supprimer la Webtv <" & webtv.name & ">") = False Then Exit Sub

        obj_explorer.delete_webtv(num)

        webtv_explorer.update_your_target()

        cls_binder.dialog_manager.show_info("La Webtv a bien été supprimée")


    End Sub

    Public Sub add_to_favorites(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNumeric(e_param) Then Exit Sub

        Dim num As Integer = e_param

        obj_explorer.add_to_favorites(num)

        webtv_explorer.update_your_target()

        cls_binder.dialog_manager.show_info("La Webtv a bien été ajoutée aux favoris")
    End Sub

    Public Sub remove_from_favorites(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNumeric(e_param) Then Exit Sub

        Dim num As Integer = e_param

        obj_explorer.remove_from_favorites(num)

        webtv_explorer.update_your_target()

        cls_binder.dialog_manager.show_info("La Webtv a bien été retirée des favoris")
    End Sub

    Private Sub set_webtv_to_edit(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNumeric(e_param) Then Exit Sub

        Dim webtv_to_set As cls_webtv
        webtv_to_set = Me.obj_explorer.get_webtv_by_num(e_param)

        ' After this, the keys are num, country, description, img, name, quality, rank and url.
        Me.webtv_to_edit.value.Clear()

        webtv_to_edit.value.Add("num", webtv_to_set.num)
        webtv_to_edit.value.Add("country", webtv_to_set.country)
        webtv_to_edit.value.Add("description", webtv_to_set.description)
        webtv_to_edit.value.Add("img", webtv_to_set.img)
        webtv_to_edit.value.Add("name", webtv_to_set.name)
        webtv_to_edit.value.Add("quality", webtv_to_set.quality)
        webtv_to_edit.value.Add("rank", webtv_to_set.rank)
        webtv_to_edit.value.Add("url", webtv_to_set.url)

        Me.webtv_to_edit.update_your_target()
    End Sub

    Public Sub edit_webtv_name(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_name As String = cls_binder.dialog_manager.show_keyboard("Nom de la Web TV", Me.webtv_to_edit.value.Item("name").ToString)

        'si l'utilisateur a annulé ou rien saisit
        If new_name = "" Then Exit Sub

        ' The edit methods expect a channel chosen through set_webtv_to_edit first. Until then
        ' "num" is Nothing, as it is at declaration.
        Dim num As Integer = Me.webtv_to_edit.value.Item("num").ToString


        obj_explorer.set_webtv_name(num, new_name)


        'met a jour toutes les lignes
        Me.webtv_explorer.update_your_target()

        'met a jour le champ de webtv
        Me.set_webtv_to_edit(num, "")
    End Sub

    Public Sub edit_webtv_country(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_country As String = cls_binder.dialog_manager.show_keyboard("Pays de la Web TV", Me.webtv_to_edit.value.Item("country").ToString)

        'si l'utilisateur a annulé ou rien saisit
        If new_country = "" Then Exit Sub

        Dim num As Integer = Me.webtv_to_edit.value.Item("num").ToString

        obj_explorer.set_webtv_country(num, new_country)


        'met a jour toutes les lignes
        Me.webtv_explorer.update_your_target()

        'met a jour le champ de webtv
        Me.set_webtv_to_edit(num, "")
    End Sub

    Public Sub edit_webtv_description(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_description As String = cls_binder.dialog_manager.show_keyboard("Description de la Web TV", Me.webtv_to_edit.value.Item("description").ToString)

        'si l'utilisateur a annulé ou rien saisit
        If new_description = "" Then Exit Sub

        Dim num As Integer = Me.webtv_to_edit.value.Item("num").ToString

        obj_explorer.set_webtv_description(num, new_description)


        'met a jour toutes les lignes
        Me.webtv_explorer.update_your_target()

        'met a jour le champ de webtv
        Me.set_webtv_to_edit(num, "")
    End Sub

    Public Sub edit_webtv_url(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim new_url As String = cls_binder.dialog_manager.show_keyboard("Url de la Web TV", Me.webtv_to_edit.value.Item("url").ToString)

        'si l'utilisateur a annulé ou rien saisit
        If new_url = "" Then Exit Sub

        Dim num As Integer = Me.webtv_to_edit.value.Item("num").ToString

        obj_explorer.set_webtv_url(num, new_url)


        'met a jour toutes les lignes
        Me.webtv_explorer.update_your_target()

        'met a jour le champ de webtv
        Me.set_webtv_to_edit(num, "")
    End Sub

    Public Sub edit_webtv_image(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The image search is seeded with the channel's name, not with its current image.
        Dim new_img As Image = cls_binder.dialog_manager.show_image_searcher("Image de la Web TV", Me.webtv_to_edit.value.Item("name").ToString)

        'si l'utilisateur a annulé ou rien saisit
        If IsNothing(new_img) Then Exit Sub

        Dim num As Integer = Me.webtv_to_edit.value.Item("num").ToString

        obj_explorer.set_webtv_image(num, new_img)


        'met a jour toutes les lignes
        Me.webtv_explorer.update_your_target()

        'met a jour le champ de webtv
        Me.set_webtv_to_edit(num, "")
    End Sub

    Private Sub create_webtv(ByVal e_param As Object, ByVal e_param2 As Object)
        'Creation d'une nouvelle webtv
        'Demande le nom de la WebTv
        'puis lance son edition
        Dim webtv_name As String
        webtv_name = cls_binder.dialog_manager.show_keyboard("Nom de la WebTv", "")

        'si l'utilisateur a annulé on arrete tout
        If webtv_name = "" Then Exit Sub

        Dim new_num As Integer

        Dim new_webtv As New cls_webtv(webtv_name)


        ' The number returned by the library is used right away to open the new channel for
        ' editing.
        new_num = obj_explorer.create_webtv(new_webtv)
        'met a jour toutes les lignes
        Me.webtv_explorer.update_your_target()

        'met la webtv a éditer
        Me.set_webtv_to_edit(new_num, Nothing)
    End Sub

#End Region

    Public Overrides Function enable_sleep() As Boolean
        Return False
    End Function

End Class
