' Recipe module that registers its actions with the host framework and publishes its state through
' four properties. Each listing action (search, favourites, browse by category) stores a mode and
' a parameter in shared fields, stops any running worker thread and starts a new one on find_urls.
' find_urls queries the recipe library, sets the caption, then rebuilds list_recettes row by row.
' The order of setup calls matters: create_objects builds the library that declare_properties
' gives to the explorer, and declare_methods calls into that explorer.
Imports ZalviVo
Imports System.Threading
Imports DomotixTools

    ''' -----------------------------------------------------------------------------
    ''' Class	 : recette
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Module permettant de stocker et d'utiliser des recettes.
    ''' </summary>
    ''' 
    ''' -----------------------------------------------------------------------------
Public Class recette
    Inherits ZalviVo.DomotixModules.cls_module

#Region "Fields"

    ''' <summary>
    ''' Created in declare_properties and bound to the recipe library object.
    ''' </summary>
    Public recette_explorer As ZalviVo.DomotixProperties.cls_property_explorer
    ''' <summary>
    ''' Filled by find_urls with one row per recipe in the current listing.
    ''' </summary>
    Public list_recettes As ZalviVo.DomotixProperties.cls_property_list
    ''' <summary>
    ''' Caption of the current listing: the search text, the translated favourites title or the
    ''' category name.
    ''' </summary>
    Public current_category As DomotixProperties.cls_property_string
    Private obj_receipt_lib As cls_bd_recette
    ''' <summary>
    ''' True only while the library query in find_urls runs.
    ''' </summary>
    Public is_downloading As DomotixProperties.cls_property_boolean
    Private list_url As ArrayList
    ''' <summary>
    ''' One of "search", "favorites" or "browse"; set before the worker starts and read by find_urls
    ''' on that worker.
    ''' </summary>
    Private find_url_mode As String
    ''' <summary>
    ''' Search keyword or category name; favourites mode ignores it.
    ''' </summary>
    Private find_url_param As String
    ''' <summary>
    ''' Each starter aborts and joins the previous worker first, so there is at most one worker.
    ''' </summary>
    Private t_urls As Thread

#End Region

#Region "Constructors"

    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("recette", e_module_directory, e_pref_directory)
    End Sub

#End Region

#Region "Methods"

    Public Overrides Sub Dispose()
        ' The worker is stopped before the library it queries is disposed.
        If Not IsNothing(t_urls) Then t_urls.Abort() : t_urls.Join() : t_urls = Nothing
        obj_receipt_lib.Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Reads recette_explorer, so declare_properties must already have created it. Each add passes
    ''' a name, a delegate, a description and a parameter description.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)

        recette_explorer.declare_methods(e_methods)

        e_methods.add("find_receipts", New DomotixMethods.cls_method.dlg_method(AddressOf Me.find_receipts), "Rechercher une recette", "Aucun")

        e_methods.add("show_favorites", New DomotixMethods.cls_method.dlg_method(AddressOf Me.show_favorites), "Affiche la liste des recettes favorites", "Aucun")

        e_methods.add("select_category", New DomotixMethods.cls_method.dlg_method(AddressOf Me.select_category), "Afficher les recettes pour une catégorie", "nom de la categorie")

        e_methods.add("add_to_favorites", New DomotixMethods.cls_method.dlg_method(AddressOf Me.add_to_favorites), "Ajoute une recette aux favoris", "numero de la recette")
        e_methods.add("remove_from_favorites", New DomotixMethods.cls_method.dlg_method(AddressOf Me.remove_from_favorites), "Enleve une recette des favoris", "numero de la recette")

        e_methods.add("print_receipt", New DomotixMethods.cls_method.dlg_method(AddressOf Me.print_receipt), "Imprime une fiche", "Numéro de la rectte")

    End Sub

    Public Sub find_receipts(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_keyword As String
        l_keyword = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("recette", "title_search_recipes"), "")
        ' An empty keyword starts nothing, and the current listing stays.
        If l_keyword = "" Then Exit Sub
        find_url_mode = "search"

        find_url_param = l_keyword
        ' Join waits until the aborted worker has ended, so two workers never fill list_recettes
        ' at once.
        If Not IsNothing(t_urls) Then t_urls.Abort() : t_urls.Join() : t_urls = Nothing
        t_urls = New Thread(AddressOf find_urls)
        t_urls.Name = "thread_category_recette"
        ' A background thread does not keep the process running at exit.
        t_urls.IsBackground = True
        t_urls.Priority = ThreadPriority.BelowNormal
        t_urls.Start()
    End Sub


    Public Sub show_favorites(ByVal e_param As Object, ByVal e_param2 As Object)
        ' find_url_param is not set here; it keeps its last value, which favourites mode does not
        ' read.
        find_url_mode = "favorites"
        If Not IsNothing(t_urls) Then t_urls.Abort() : t_urls.Join() : t_urls = Nothing
        t_urls = New Thread(AddressOf find_urls)
        t_urls.Name = "thread_category_recette"
        t_urls.IsBackground = True
        t_urls.Priority = ThreadPriority.BelowNormal
        t_urls.Start()
    End Sub

    Private Sub select_category(ByVal e_param As Object, ByVal e_param2 As Object)
        find_url_mode = "browse"
        ' e_param must not be Nothing, because ToString is called on it.
        find_url_param = e_param.ToString
        If Not IsNothing(t_urls) Then t_urls.Abort() : t_urls.Join() : t_urls = Nothing
        t_urls = New Thread(AddressOf find_urls)
        t_urls.Name = "thread_category_recette"
        t_urls.IsBackground = True
        t_urls.Priority = ThreadPriority.BelowNormal
        t_urls.Start()
    End Sub

    Private Sub print_receipt(ByVal e_param As Object, ByVal e_param2 As Object)
        ' A non-numeric parameter is ignored. A numeric one is rounded by CInt, so "12.7" prints
        ' recipe 13.
        If IsNumeric(e_param.ToString) = False Then Exit Sub

        Dim l_num As Integer = CInt(e_param.ToString)
        Dim l_receipt As cls_receipt = obj_receipt_lib.get_receipt_from_num(l_num)

        Dim print_rec As New cls_print_receipt(l_receipt)
        print_rec.print()
    End Sub

    ''' <summary>
    ''' Passes obj_receipt_lib to the explorer, so create_objects must have run first.
    ''' </summary>
    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)

        recette_explorer = New DomotixProperties.cls_property_explorer("recette_explorer", module_name, obj_receipt_lib)
        e_properties.add(recette_explorer)
        list_recettes = New DomotixProperties.cls_property_list("list_recettes", module_name)
        e_properties.add(list_recettes)
        current_category = New DomotixProperties.cls_property_string("current_category", module_name)
        e_properties.add(current_category)
        is_downloading = New DomotixProperties.cls_property_boolean("is_downloading", module_name)
        e_properties.add(is_downloading)
    End Sub

    Public Overrides Sub create_objects()
        obj_receipt_lib = New cls_bd_recette(module_directory, pref_directory)
    End Sub

    ''' <summary>
    ''' Runs on the worker thread started by find_receipts, show_favorites or select_category.
    ''' </summary>
    Private Sub find_urls()
        is_downloading.value = True
        Dim l_list As col_receipt

        Select Case find_url_mode
            Case "search" 'lancer une recherche
                l_list = obj_receipt_lib.search(find_url_param)
                ' With the keyword tarte, the caption becomes Résultats pour "tarte" (the doubled
                ' quotes are literal quote marks).
                current_category.value = "Résultats pour """ + find_url_param + """"
            Case "favorites" 'activer les favoris
                l_list = obj_receipt_lib.get_favorites
                current_category.value = cls_translation.get_translation(module_name, "favorites")
            Case "browse"
                l_list = obj_receipt_lib.get_receipts_for_category(find_url_param)
                current_category.value = find_url_param
        End Select

        ' Cleared once the query has returned, so the flag covers only the library call and not
        ' the list rebuild.
        is_downloading.value = False

        ' Emptied first, so the new rows replace the previous listing rather than being appended.
        list_recettes.clear()

        For Each l_rec As cls_receipt In l_list


            ' One row per recipe, with each recipe field stored under its matching list-item key.
            Dim c As New DomotixProperties.cls_listview_data
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_NUM, l_rec.num)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_COST, l_rec.cost)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_DIFFICULTY, l_rec.difficulty)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_EXPLANATION, l_rec.explanation)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_INGREDIENTS, l_rec.ingredients)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_NAME, l_rec.name)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_NOTE, l_rec.note)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_SUMMARY, l_rec.summary)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_TIME_BURN, l_rec.time_burn)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_TIME_PAUSE, l_rec.time_pause)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_TIME_PREPARE, l_rec.time_prepare)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_IMAGE, l_rec.image)
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_PERSON_COUNT, l_rec.person_count)

            ' The favourite flag is stored as the text "1" or "0", not as a Boolean.
            c.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_IS_FAVORITE, IIf(l_rec.is_favorite, "1", "0"))

            list_recettes.add_item(c)

        Next

        ' Called once, after every row is added, rather than once per row.
        list_recettes.update_your_target()
    End Sub

    ''' <summary>
    ''' Runs on the caller's thread. list_recettes is not refreshed, so a favourites listing on
    ''' display keeps its old rows until it is loaded again.
    ''' </summary>
    Public Sub add_to_favorites(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNumeric(e_param.ToString) = False Then Exit Sub
        Dim l_receipt_num As Integer

        l_receipt_num = CInt(e_param.ToString)
        obj_receipt_lib.add_to_favorites(l_receipt_num)


        cls_binder.dialog_manager.show_info(cls_translation.get_translation(module_name, "confirm_add_to_favorites"))

    End Sub

    Public Sub remove_from_favorites(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Non-numeric input is ignored, as in add_to_favorites, and the displayed list is likewise
        ' not reloaded.
        If IsNumeric(e_param.ToString) = False Then Exit Sub

        Dim l_receipt_num As Integer

        l_receipt_num = CInt(e_param.ToString)
        obj_receipt_lib.remove_from_favorites(l_receipt_num)
        cls_binder.dialog_manager.show_info(cls_translation.get_translation(module_name, "confirm_remove_from_favorites"))
    End Sub



#End Region

End Class
