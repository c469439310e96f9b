' Runs a web-browsing module for a home-automation host: it registers five user actions and three
' properties with the host, and steers the browser by assigning a new cls_web_data to the web
' property. create_objects must run before declare_properties, because that is where the favorites
' object used by declare_properties is created and the home_page preference is declared. Actions
' get their text from the on-screen keyboard dialog. A new home page is saved to preferences and
' copied into the home_page property.
Imports ZalviVo
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods
Imports DomotixTools
Imports Microsoft.VisualBasic
Imports System.Collections.Generic


Public Class internet

    Inherits cls_module

#Region " Attributes "

    ' Objectcs
    Private obj_favoris As cls_favorites

    ' Properties
    Private ctrl_web As cls_property_web
    Private home_page As cls_property_string

#End Region

#Region " Constructor "

    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)

        MyBase.New("internet", e_module_directory, e_pref_directory)

    End Sub

#End Region

#Region " Public methods "

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)

        ' Each entry links an action name to its handler, with a description and a parameter hint.
        ' Every handler takes the same two Object arguments, but only add_to_favorites reads the
        ' first one.
        e_methods.add("search", AddressOf search, "lancer une recherche sur google", "Aucun")
        e_methods.add("add_to_favorites", AddressOf add_to_favorites, "ajouter la page courante aux favoris", "url de la page")
        e_methods.add("delete_current_favorites", AddressOf delete_current_favorites, "supprimer le favori sélectionné", "Aucun")
        e_methods.add("goto", AddressOf [goto], "Aller à une url", "Aucun")
        e_methods.add("set_home_page", AddressOf set_home_page, "Définir la page d'accueil", "Aucun")

    End Sub

    ''' <summary>
    ''' Builds a search URL from the text the user types. For example, "chat noir" is escaped to
    ''' "chat%20noir", becomes "chat+noir", and is appended as the q parameter.
    ''' </summary>
    Public Sub search(ByVal e_param As Object, ByVal e_param2 As Object)

        ' Récupération du texte à rechercher
        Dim val_t As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("internet", "type_your_search"), "")

        ' A cancelled or blank entry navigates nowhere. The text is escaped for the query, with
        ' spaces turned into "+".
        If val_t = "" Then Exit Sub

        ' Suppression des espaces
        val_t = System.Uri.EscapeDataString(val_t).Replace("%20", "+")

        ' Construction de l'url à ouvrir
        Dim val_url As String = "http://www.google.fr/search?sourceid=navclient&hl=fr&ie=UTF-8&rls=GGLG,GGLG:2006-21,GGLG:fr&q=" & val_t

        ' Lancement de la recherche
        ctrl_web.value = New cls_web_data(val_url, "")

    End Sub

    Public Sub [goto](ByVal e_param As Object, ByVal e_param2 As Object)

        ' Récupération de l'url à ouvrir
        Dim val_url As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("internet", "type_url"), "")

        ' An empty result leaves the current page as it is. Any other text is passed to
        ' cls_web_data exactly as typed.
        If val_url = "" Then Exit Sub

        ' Ouverture de l'url
        ctrl_web.value = New cls_web_data(val_url, "")

    End Sub

    ''' <summary>
    ''' The URL to store comes from the caller as the first argument. Only the display name is asked
    ''' for, and an empty name means nothing is added.
    ''' </summary>
    Public Sub add_to_favorites(ByVal e_param As Object, ByVal e_param2 As Object)

        ' Récupération de l'url à ajouter
        Dim val_url As String = e_param.ToString

        ' Récupération du nom du site
        Dim val_t As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("internet", "set_favorite_name"), "")

        If val_t <> "" Then

            ' Ajout du favoris
            obj_favoris.add_favorite(val_t, val_url)

        End If

    End Sub

    Public Sub delete_current_favorites(ByVal e_param As Object, ByVal e_param2 As Object)

        ' The favorite is deleted by the display name stored under "list_item_name" in the list's
        ' current item, so an item must be selected.
        obj_favoris.delete_favorite(obj_favoris.list_favorites.current_item.value.Item("list_item_name").ToString)

    End Sub

    Public Sub set_home_page(ByVal e_param As Object, ByVal e_param2 As Object)

        Dim val_t As String = pref.get_param("home_page")

        ' The keyboard opens with the stored home page already filled in, so the user edits the
        ' current value instead of retyping it.
        val_t = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("internet", "home_page"), val_t)

        If val_t <> "" Then

            ' Enregistrement de la page d'accueil
            pref.set_param("home_page", val_t)
            ' Saving straight away keeps the new home page in preferences beyond this session.
            pref.save()

            ' Changement de la propriété
            home_page.value = val_t

        End If

    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)


        ' List of all favorites
        obj_favoris.list_favorites = New cls_property_list("list_favorites", module_name)
        ' The list property is registered with the host first, and fill_list then loads the
        ' favorites into it.
        e_properties.add(obj_favoris.list_favorites)

        ' Load favorites
        obj_favoris.fill_list()

        ' Home page
        home_page = New cls_property_string("home_page", module_name)
        e_properties.add(home_page)
        ' The starting value comes from preferences, which gives the default declared in
        ' create_objects if the user has never set one.
        home_page.value = pref.get_param("home_page")

        ' Web control
        ctrl_web = New cls_property_web("ctrl_web", module_name)
        e_properties.add(ctrl_web)

    End Sub

    ''' <summary>
    ''' Declares both preferences with their defaults, saves them, and then creates the favorites
    ''' object on the module directory.
    ''' </summary>
    Public Overrides Sub create_objects()

        ' Preferences
        pref.add_parameter("home_page", "www.homeportal.example", cls_pref.enum_parameter_type.[string], "Page d'accueil", "Url de la page à afficher par défaut", True, "", "Tous")
        pref.add_parameter("text_size", "Grande", cls_pref.enum_parameter_type.list, "Taille du texte", "", True, "Petite,Moyenne,Grande", "Tous")
        pref.save()

        ' Objects
        obj_favoris = New cls_favorites(module_directory)

    End Sub

#End Region


End Class
