' Connects the Dailymotion grabber and the favorites store to the host module framework and
' exposes their data as bindable properties. declare_methods and declare_properties register the
' callable actions and the category, movie and download-state properties. create_objects builds
' the grabber and the favorites file under the preference directory. Each video the grabber raises
' becomes a cls_listview_data entry in list_movies, and the favorite actions look up an entry
' there by URL and turn it back into a cls_result. result_to_listview_data and
' listview_data_to_result share info keys that must stay matched.
Imports DomotixTools.cls_translation
Imports ZalviVo
Imports ZalviVo.cls_log
Imports DomotixTools.cls_tools
Imports DomotixTools.cls_plugin
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixProperties

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports System.Threading
Imports System.Reflection.Assembly
Imports System.Drawing.Image
Imports System.Xml

Partial Public Class dailymotion
        Inherits cls_module

        'déclaration des variables
        Public list_movies As cls_property_list

        Public list_category As cls_property_list


        ''' <summary>
        ''' WithEvents lets the Handles clauses below attach to the grabber once create_objects
        ''' assigns it.
        ''' </summary>
        Private WithEvents obj_grabber As cls_dailymotion_grabber
        Private t As Thread
        ''' <summary>
        ''' Both grabber event handlers set this to False, as soon as the first new video or a
        ''' no-result signal arrives.
        ''' </summary>
        Public is_downloading As cls_property_boolean
        Private obj_favorites As cls_favorites


        Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
            MyBase.New("dailymotion", e_module_directory, e_pref_directory)
        End Sub

        Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
            ' Each entry pairs an action name with its handler and two description strings; the
            ' favorite actions expect the video URL as first parameter.
            e_methods.add("search", AddressOf Me.search, " lance une recherche", "")
            e_methods.add("browse_category", AddressOf Me.browse_category, "cherche les vidéos d'une catégorie", "")
            e_methods.add("add_to_favorites", AddressOf Me.add_to_favorites, "ajouter la vidéo aux favoris", "url de la vidéo")
            e_methods.add("delete_favorite", AddressOf Me.delete_favorite, "supprimer la vidéo des favoris", "url de la vidéo")

        End Sub

        Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
            'définition des listes
            list_category = New cls_property_list("list_category", Me.module_name)
            e_properties.add(list_category)
            '---liste des catégories
            Me.fill_category_list()

            list_movies = New cls_property_list("list_movies", Me.module_name)
            e_properties.add(list_movies)
            is_downloading = New cls_property_boolean("is_downloading", Me.module_name)
            e_properties.add(is_downloading)
        End Sub

        Private Sub add_to_favorites(ByVal e_param As Object, ByVal e_param2 As Object)
            Dim obj_result As cls_result

            ' Linear search of the displayed list by exact URL text, where the first match wins;
            ' when none matches, obj_result stays Nothing and the method returns without any
            ' message.
            For Each elt As cls_listview_data In Me.list_movies.value
                If elt.t_info("list_item_url").ToString = e_param.ToString Then
                    obj_result = Me.listview_data_to_result(elt)
                    Exit For
                End If
            Next

            If IsNothing(obj_result) Then Exit Sub

            Me.obj_favorites.add_favorite(obj_result)
            cls_binder.dialog_manager.show_info("La vidéo a bien été ajoutée dans les favoris")

        End Sub

        Private Sub delete_favorite(ByVal e_param As Object, ByVal e_param2 As Object)
            Dim obj_result As cls_result

            For Each elt As cls_listview_data In Me.list_movies.value
                If elt.t_info("list_item_url").ToString = e_param.ToString Then
                    obj_result = Me.listview_data_to_result(elt)
                    Exit For
                End If
            Next

            If IsNothing(obj_result) Then Exit Sub

            Me.obj_favorites.delete_favorite(obj_result)

            ' Reloads the favorites category so that the displayed list reflects the deletion.
            Me.browse_category("favorites", Nothing)

            cls_binder.dialog_manager.show_info("La vidéo a bien été supprimée des favoris")
        End Sub
        Private Sub fill_category_list()
            Dim s_file As String = Me.module_directory & "dailymotion_categories.xml"

            ' Without the categories file the method returns before clearing, so list_category
            ' keeps whatever it held.
            If Not File.Exists(s_file) Then Exit Sub

            Me.list_category.clear()
            Dim elt As cls_listview_data
            'search
            elt = New cls_listview_data
            ' The fixed search and favorites entries always come first, ahead of the file's
            ' categories.
            elt.add_info("list_item_name", get_translation("dailymotion", "cat_search"))
            elt.add_info("list_item_code", "search")
            Me.list_category.add_item(elt, False)

            'favorites
            elt = New cls_listview_data
            elt.add_info("list_item_name", get_translation("dailymotion", "cat_favorites"))
            elt.add_info("list_item_code", "favorites")
            Me.list_category.add_item(elt, False)


            'lecture de la page avec un parser xml
            Dim xp As New XmlDocument
            xp.XmlResolver = Nothing
            xp.Load(s_file)

            For Each node As XmlNode In xp.DocumentElement.ChildNodes
                elt = New cls_listview_data
                ' The first attribute of each child of the root serves as both translation key and
                ' category code, whatever its name.
                elt.add_info("list_item_name", get_translation("dailymotion", node.Attributes(0).Value))
                elt.add_info("list_item_code", node.Attributes(0).Value)
                Me.list_category.add_item(elt, False)
            Next
            ' Items are added with False, and the target is updated once after all of them.
            Me.list_category.update_your_target()
        End Sub


        Public Overrides Sub create_objects()
            Me.obj_grabber = New cls_dailymotion_grabber
            ' cls_favorites reads favorites.xml if it is present and otherwise writes an empty one
            ' at this path.
            Me.obj_favorites = New cls_favorites(Me.pref_directory & "favorites.xml")
        End Sub
        Private Sub obj_grabber_evt_new_result(ByVal e_result As cls_result) Handles obj_grabber.evt_new_result
            Me.is_downloading.value = False
            ' Each new video is appended as soon as the grabber raises it, while the grabber is
            ' still parsing the feed.
            Me.list_movies.add_item(Me.result_to_listview_data(e_result), True)
        End Sub

        Private Sub obj_grabber_evt_no_result() Handles obj_grabber.evt_no_result
            Me.is_downloading.value = False
        End Sub

        ''' <summary>
        ''' e_is_favorite only sets list_item_favorite to "1" or "0"; every call in this class omits
        ''' it, so entries get "0".
        ''' </summary>
        Private Function result_to_listview_data(ByVal e_result As cls_result, Optional ByVal e_is_favorite As Boolean = False) As cls_listview_data
            Dim re As New cls_listview_data
            re.add_info("list_item_title", e_result.title)
            re.add_info("list_item_date", e_result.date)
            re.add_info("list_item_duration", e_result.duration)
            re.add_info("list_item_image", e_result.image)
            re.add_info("list_item_image_url", e_result.image_url)
            re.add_info("list_item_rank", e_result.rank)
            re.add_info("list_item_url", e_result.url)
            re.add_info("list_item_object", e_result)
            re.add_info("list_item_favorite", IIf(e_is_favorite, "1", "0"))

            Return re
        End Function

        ''' <summary>
        ''' Reads back the keys written by result_to_listview_data except list_item_object and
        ''' list_item_favorite; rank goes back through CDec, and the stored image must be an Image
        ''' or the cast throws.
        ''' </summary>
        Private Function listview_data_to_result(ByVal e_elt As cls_listview_data) As cls_result
            Dim re As New cls_result
            re.date = CStr(e_elt.t_info("list_item_date"))
            re.duration = e_elt.t_info("list_item_duration").ToString
            re.image_url = e_elt.t_info("list_item_image_url").ToString
            re.image = DirectCast(e_elt.t_info("list_item_image"), Image)
            re.rank = CDec(e_elt.t_info("list_item_rank"))
            re.title = e_elt.t_info("list_item_title").ToString
            re.url = e_elt.t_info("list_item_url").ToString

            Return re
        End Function

    End Class
