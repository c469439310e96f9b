' Plays web radio streams and manages a library of stations that the user can search, add, rename,
' recategorise and give logos. declare_methods and declare_properties register UI-callable
' handlers and bound properties with the host. declare_properties wraps radio_lib in an explorer,
' so create_objects must already have built radio_lib and the searcher. declare_properties then
' starts a background thread that downloads the library data and refreshes the explorer. Editing
' goes through radio_to_edit: set_radio_to_edit loads a station into it, and each set_radio_*
' handler reads its number, changes the library and reloads it.
Option Strict On
Imports ZalviVo
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods
Imports DomotixTools
Imports WellaVik

''' <summary>
''' Module de radio
''' </summary>
''' <remarks></remarks>
Public Class webradio : Inherits cls_module_player

#Region "Declaration des variables"
    ''' <summary>
    ''' Explorer pour les radios
    ''' </summary>
    ''' <remarks></remarks>
    Private radio_explorer As cls_property_explorer

    ''' <summary>
    ''' Objet audio de LorveLor permettant de jouer un flux web
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents audio_player As cls_audio_player

    ''' <summary>
    ''' Objet contenent la liste des radios
    ''' </summary>
    ''' <remarks></remarks>
    Private radio_lib As cls_radio_lib

    ''' <summary>
    ''' Propriete indiquant si la librairie est en cours de chargement
    ''' </summary>
    ''' <remarks></remarks>
    Private is_loading_list As cls_property_boolean

    ''' <summary>
    ''' Thread de chargement de la radio
    ''' </summary>
    ''' <remarks></remarks>
    Private t As Threading.Thread

    ''' <summary>
    ''' Built in create_objects over the radio_db.xml file of the module directory; search runs two
    ''' of its queries into one collection.
    ''' </summary>
    Private obj_radio_searcher As cls_webradio_search
    ''' <summary>
    ''' Keeps the last typed search, offered back as the default text the next time the keyboard
    ''' opens.
    ''' </summary>
    Private search_string As cls_property_string
    ''' <summary>
    ''' One row per entry of search_result in the same order, so row n shown to the user is index
    ''' n-1 of search_result.
    ''' </summary>
    Private list_search_result As cls_property_list
    Private search_result As col_radio
    ''' <summary>
    ''' Holds the station being edited under list_item_* keys; the set_radio_* and
    ''' search_radio_image handlers read list_item_num from it, so set_radio_to_edit must have run
    ''' first.
    ''' </summary>
    Private radio_to_edit As cls_property_hashtable

#End Region

    Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("webradio", e_module_directory, e_pref_directory)
        audio_player = New cls_audio_player(2)
    End Sub

    ''' <summary>
    ''' Ajout des methodes propres au module
    ''' </summary>
    ''' <param name="e_methods">Collection des methodes du module</param>
    ''' <remarks></remarks>
    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        ' Each key is the name the UI calls; every handler takes two Object parameters, and the
        ' two strings describe the method and its parameter.
        e_methods.add("delete_radio", AddressOf delete_radio, "Supprimer une radio", "No de la radio")
        e_methods.add("search", AddressOf search, "Rechercher une radio", "Aucun")
        e_methods.add("add_radio_from_search", AddressOf add_radio_from_search, "Ajoute dans la liste une radio issue de la recherche", "Numéro de la radio dans la recherche")
        e_methods.add("play_url", AddressOf play_url, "Jouer directement une url", "Url")
        e_methods.add("set_radio_to_edit", AddressOf set_radio_to_edit, "Définit la radio à éditer", "numéro de la radio")
        e_methods.add("set_radio_category", AddressOf set_radio_category, "Définit la catégorie de la radio", "Aucun")
        e_methods.add("set_radio_image", AddressOf set_radio_image, "Définit l'image de la radio", "Aucun")
        e_methods.add("set_radio_name", AddressOf set_radio_name, "Définit le nom de la radio", "Aucun")
        e_methods.add("set_radio_url", AddressOf set_radio_url, "Définit l'url de la radio", "Aucun")
        e_methods.add("create_radio", AddressOf create_radio, "Créer une nouvelle radio", "Aucun")
        e_methods.add("search_radio_image", AddressOf search_radio_image, "Rechercher le logo de la radio", "Aucun")

        ' The base class adds its own player methods after the module's.
        MyBase.declare_methods(e_methods)
    End Sub

    ''' <summary>
    ''' Ajout des proprietes propres au module
    ''' </summary>
    ''' <param name="e_properties">Collection des proprietes du module</param>
    ''' <remarks></remarks>
    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        ' Base properties are declared first, before current_title is reset just below.
        MyBase.declare_properties(e_properties)

        is_loading_list = New cls_property_boolean("is_loading_list", Me.module_name)

        ' On initialise le titre car avec un String vide il n'est pas initialise, et du coup si on passe sur une radio sans titre celui de la precedente reste
        current_title.value = ""

        search_string = New cls_property_string("search_string", Me.module_name)
        list_search_result = New cls_property_list("list_search_result", Me.module_name)
        radio_to_edit = New cls_property_hashtable("radio_to_edit", Me.module_name)

        e_properties.add(is_loading_list)

        e_properties.add(search_string)
        e_properties.add(list_search_result)
        e_properties.add(radio_to_edit)

        ' radio_lib is assigned in create_objects; if that has not run, the explorer gets Nothing
        ' as its source.
        radio_explorer = New cls_property_explorer("radio_explorer", Me.module_name, CType(radio_lib, i_explorer))
        e_properties.add(radio_explorer)

        ' The download runs on a background thread so declaration returns at once, and
        ' IsBackground keeps the thread from holding the process open on exit.
        t = New Threading.Thread(AddressOf Me.load_data)
        t.Name = "thread_load_webradio_data"
        t.IsBackground = True
        t.Start()
    End Sub

#Region "Methodes appelees par les touches"
    ''' <summary>
    ''' fonction appellee lors de l'appuie sur la touche pause en plein lecture
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub pause(ByVal e_param As Object, ByVal e_param2 As Object)
    End Sub

    ''' <summary>
    '''  fonction appellee lors de l'appuie sur la touche stop en plein lecture
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub [stop](ByVal e_param As Object, ByVal e_param2 As Object)
        ' Clears the shown tags as well as stopping the stream; is_pause is left as it was.
        audio_player.stop()
        current_author.value = ""
        current_title.value = ""
        current_cover.value = Nothing

        Me.is_stop.value = True
        Me.is_playing.value = False
    End Sub
#End Region

    ''' <summary>
    ''' Plays a station by its address. A station of the library shows its name (as the album) and
    ''' its logo; the stream's metadata then gives the artist and the title.
    ''' </summary>
    Private Sub play_url(ByVal e_param As Object, ByVal e_param2 As Object)
        ' A missing or empty address is ignored with no change to the player or its state.
        If IsNothing(e_param) OrElse e_param.ToString = "" Then Exit Sub
        Dim l_url As String = e_param.ToString
        MyBase.play(e_param, e_param2)
        current_author.value = ""
        current_title.value = ""
        current_album.value = ""
        current_cover.value = Nothing
        Try
            ' Looked up by address; if the lookup throws, album and cover stay empty.
            Dim l_radio As cls_radio = Me.radio_lib.get_obj_radio(l_url)
            current_album.value = l_radio.name
            current_cover.value = l_radio.image
        Catch ex As Exception
            ' an address that is not in the library (a search result) plays without a name
        End Try
        ' When the player refuses the address the flags keep their previous values, though the
        ' tags have already been cleared.
        If Not audio_player.play(l_url) Then Exit Sub
        Me.is_pause.value = False
        Me.is_stop.value = False
        Me.is_playing.value = True
        ' Marks this module as the active playing source.
        cls_current_playing.set_current_source(Me)
    End Sub

    Private Sub delete_radio(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Non-numeric input is ignored, and nothing is deleted unless the user confirms.
        If Not IsNumeric(e_param) Then Exit Sub

        If cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation(Me.module_name, "confirm_delete_radio")) Then
            Me.radio_lib.delete(CInt(e_param))
            radio_explorer.update_your_target()
        End If
    End Sub

    Private Sub search(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The keyboard dialog opens on the previous search; an empty answer cancels before any
        ' query.
        search_string.value = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation(Me.module_name, "type_search"), search_string.value)

        If search_string.value = "" Then Exit Sub

        cls_binder.dialog_manager.show_wait(cls_translation.get_translation(Me.module_name, "searching"))

        ' A new collection each time replaces the previous results; the Shoutcast search fills it
        ' first, then the local database search adds to it.
        search_result = New col_radio()
        Me.obj_radio_searcher.search_shoutcast(search_string.value, search_result)
        Me.obj_radio_searcher.search_radio_db(search_string.value, search_result)

        Dim i_radio As cls_radio
        Dim obj_listview_data As cls_listview_data

        ' Rows are rebuilt from scratch so the list stays aligned with search_result.
        list_search_result.clear()

        For Each i_radio In search_result
            obj_listview_data = New cls_listview_data()

            obj_listview_data.add_info("list_item_num", i_radio.num)
            obj_listview_data.add_info("list_item_name", i_radio.name)
            obj_listview_data.add_info("list_item_url", i_radio.url)
            obj_listview_data.add_info("list_item_category", i_radio.category)
            obj_listview_data.add_info("list_item_bitrate", i_radio.bitrate)
            list_search_result.add_item(obj_listview_data, True)
        Next

        ' The wait dialog opened above stays shown until both searches and the list fill have
        ' finished.
        cls_binder.dialog_manager.close_wait()
    End Sub

    Private Sub add_radio_from_search(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNumeric(e_param) Then Exit Sub
        ' Row numbers are 1-based: row 1 is index 0, so zero and negative numbers are rejected.
        If CInt(e_param) <= 0 Then Exit Sub

        If Not cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation(Me.module_name, "confirm_add_radio")) Then Exit Sub

        Dim obj_radio As cls_radio = search_result.get_item_by_index(CInt(e_param) - 1)
        ' add_radio returns the new station's number, which is then opened for editing.
        Dim num As Integer = Me.radio_lib.add_radio(obj_radio, True)
        radio_explorer.update_your_target()
        set_radio_to_edit(num, Nothing)
    End Sub

    Public Overrides Sub create_objects()
        ' Declares the auto_update_list boolean preference with default "True" and saves the
        ' preferences at once.
        MyBase.pref.add_parameter("auto_update_list", "True", cls_pref.enum_parameter_type.[boolean], "Mettre a jour automatiquemetn al liste des radios", ":p", True, "", "Tous")
        MyBase.pref.save()

        Me.radio_lib = New cls_radio_lib(MyBase.pref_directory)

        ' Plain concatenation: a module_directory of "C:\mod\" gives "C:\mod\radio_db.xml", so the
        ' directory must end with a separator.
        Dim db_path As String = module_directory & "radio_db.xml"
        obj_radio_searcher = New cls_webradio_search(db_path)
    End Sub


    ''' <summary>
    ''' Runs on thread t; is_loading_list is true only while the download runs, and the explorer is
    ''' refreshed once it ends.
    ''' </summary>
    Private Sub load_data()
        is_loading_list.value = True
        Me.radio_lib.download_data()
        is_loading_list.value = False

        radio_explorer.update_your_target()
    End Sub

    ''' <summary>
    ''' A stream has no next or previous track, so both handlers do nothing.
    ''' </summary>
    Public Overrides Sub [next](ByVal e_param As Object, ByVal e_param2 As Object)
    End Sub

    Public Overrides Sub previous(ByVal e_param As Object, ByVal e_param2 As Object)
    End Sub

    ''' <summary>
    ''' Non-numeric input is ignored; the station is fetched by number, unlike play_url which looks
    ''' it up by address.
    ''' </summary>
    Private Sub set_radio_to_edit(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNumeric(e_param) Then Exit Sub

        Dim obj_radio As cls_radio = Me.radio_lib.get_obj_radio(CInt(e_param))

        ' Cleared and refilled with five keys, then update_your_target pushes the new values to
        ' the UI.
        radio_to_edit.value.Clear()
        radio_to_edit.value.Add("list_item_num", obj_radio.num)
        radio_to_edit.value.Add("list_item_category", obj_radio.category)
        radio_to_edit.value.Add("list_item_image", obj_radio.image)
        radio_to_edit.value.Add("list_item_url", obj_radio.url)
        radio_to_edit.value.Add("list_item_name", obj_radio.name)
        radio_to_edit.update_your_target()
    End Sub

    Private Sub set_radio_name(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Prefilled with the current name; an empty answer cancels, so a name cannot be set to
        ' empty.
        Dim new_name As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation(Me.module_name, "set_radio_name"), radio_to_edit.value("list_item_name").ToString())

        If new_name = "" Then _
            Exit Sub

        ' The library is changed by station number, the explorer refreshed, and the edit copy
        ' reloaded so it shows the new value.
        Me.radio_lib.set_radio_name(CInt(radio_to_edit.value("list_item_num")), new_name)
        radio_explorer.update_your_target()
        set_radio_to_edit(CInt(radio_to_edit.value("list_item_num")), Nothing)
    End Sub

    Private Sub set_radio_category(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Same flow as set_radio_name, for the category.
        Dim new_cat As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation(Me.module_name, "set_radio_category"), radio_to_edit.value("list_item_category").ToString())

        If new_cat = "" Then _
            Exit Sub

        Me.radio_lib.set_radio_category(CInt(radio_to_edit.value("list_item_num")), new_cat)
        radio_explorer.update_your_target()
        set_radio_to_edit(CInt(radio_to_edit.value("list_item_num")), Nothing)
    End Sub

    Private Sub set_radio_url(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Same flow as set_radio_name, for the stream address.
        Dim new_url As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation(Me.module_name, "set_radio_url"), radio_to_edit.value("list_item_url").ToString())

        If new_url = "" Then _
            Exit Sub

        Me.radio_lib.set_radio_url(CInt(radio_to_edit.value("list_item_num")), new_url)
        radio_explorer.update_your_target()
        set_radio_to_edit(CInt(radio_to_edit.value("list_item_num")), Nothing)
    End Sub
    
    Private Sub set_radio_image(ByVal e_param As Object, ByVal e_param2 As Object)

        ' An empty path means the selection was cancelled.
        Dim path As String = cls_binder.dialog_manager.show_image_selector(cls_translation.get_translation(Me.module_name, "select_image"))

        If path = "" Then _
            Exit Sub

        ' The logo is named after the radio number: radio 7 gives "logo\7.jpg" under
        ' pref_directory, where the library reads it.
        Dim dest As String = Me.pref_directory & "logo\" & radio_to_edit.value("list_item_num").ToString() & ".jpg"

        Try
            ' Overwrites any existing logo; a failed copy is only logged, and the refresh and
            ' reload still run.
            System.IO.File.Copy(path, dest, True)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de copier l'image pour la radio: " & ex.Message)
        End Try

        radio_explorer.update_your_target()

        set_radio_to_edit(CInt(radio_to_edit.value("list_item_num")), Nothing)
    End Sub

    Private Sub search_radio_image(ByVal e_param As Object, ByVal e_param2 As Object)

        ' Searches images using the current station name; Nothing means cancelled.
        Dim img As Drawing.Image = cls_binder.dialog_manager.show_image_searcher(cls_translation.get_translation(Me.module_name, "select_image"), radio_to_edit.value("list_item_name").ToString())

        If IsNothing(img) Then _
            Exit Sub

        Dim dest As String = Me.pref_directory & "logo\" & radio_to_edit.value("list_item_num").ToString() & ".jpg"

        Try
            If System.IO.File.Exists(dest) Then System.IO.File.Delete(dest)
            ' Written through a file stream, which takes the program's own paths.
            Using l_file As New System.IO.FileStream(dest, System.IO.FileMode.Create)
                ' Saved as JPEG whatever the source format, matching the .jpg name the library
                ' reads.
                img.Save(l_file, Drawing.Imaging.ImageFormat.Jpeg)
            End Using
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de copier l'image pour la radio: " & ex.Message)
        End Try

        radio_explorer.update_your_target()

        set_radio_to_edit(CInt(radio_to_edit.value("list_item_num")), Nothing)
    End Sub

    Private Sub create_radio(ByVal e_param As Object, ByVal e_param2 As Object)

        ' Starts from empty text; create_radio returns the new station's number, which is opened
        ' for editing.
        Dim name As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation(Me.module_name, "set_radio_name"), "")

        If name = "" Then _
            Exit Sub

        Dim num As Integer = Me.radio_lib.create_radio(name)
        radio_explorer.update_your_target()

        set_radio_to_edit(num, Nothing)
    End Sub

    Private Sub audio_player_evt_meta_data_change(ByVal e_info As cls_tag) Handles audio_player.evt_meta_data_change
        ' A Nothing tag leaves the shown author and title unchanged.
        If IsNothing(e_info) Then Exit Sub

        ' With title "Song" and artist "", the author becomes "Song" and the title ""; any other
        ' mix is shown as given.
        If Not e_info.title = "" And e_info.artist = "" Then
            current_author.value = e_info.title
            current_title.value = e_info.artist
            Exit Sub
        End If

        current_author.value = e_info.artist
        current_title.value = e_info.title
    End Sub

    ''' <summary>
    ''' Always true, so the sleep function is allowed during radio play.
    ''' </summary>
    Public Overrides Function enable_sleep() As Boolean
        Return True
    End Function

End Class
