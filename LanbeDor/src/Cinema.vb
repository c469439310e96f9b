' Publishes cinema programmes as module properties. The user fills up to eight theatre slots in
' prefs. fill_list_cinema turns these slots, plus two weekly entries, into list_cinema.
' get_cinemas_films starts a background thread: download_data asks obj_grab's current source for
' films and refills list_films. get_trailers runs a search on obj_trailer, and each result event
' adds a row to list_trailers. obj_grab and obj_trailer exist only after create_objects, so
' set_cinemas, get_cinemas_films and get_trailers depend on it having run.
Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixMethods
Imports DomotixTools
Imports System.Threading

Public Class cinema
    Inherits ZalviVo.DomotixModules.cls_module

    ''' <summary>
    ''' Rows come in a fixed order: the current-week entry, the next-week entry, then each
    ''' configured slot. Each row's list_item_code is the value passed back to get_cinemas_films.
    ''' </summary>
    Public list_cinema As cls_property_list
    Public list_films As cls_property_list
    Public current_cinema As cls_property_string
    ''' <summary>
    ''' Set True at the start of download_data and back to False on both of its exits.
    ''' </summary>
    Public is_downloading As cls_property_boolean

    ''' <summary>
    ''' Slot count. The pref keys cinema_code1 to cinema_code8 and cinema_name1 to cinema_name8 are
    ''' built from it in the constructor, set_cinemas, fill_list_cinema and get_cinema_name.
    ''' </summary>
    Private Const k_cinema_count As Byte = 8
    Private t As Threading.Thread
    ''' <summary>
    ''' Carries the requested code to download_data, whose thread entry takes no argument. It is
    ''' written before Start.
    ''' </summary>
    Private thread_param As String
    Private obj_grab As cls_film_search_manager
    Private list_trailers As cls_property_list

    ''' <summary>
    ''' Declared WithEvents so obj_trailer_evt_new_result receives each trailer result.
    ''' </summary>
    Private WithEvents obj_trailer As cls_trailer

    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("cinema", e_module_directory, e_pref_directory)

        Dim index As Integer

        ' Each slot gets an empty code and a default name. An empty code marks a free slot, which
        ' fill_list_cinema skips.
        For index = 1 To k_cinema_count
            pref.add_parameter("cinema_code" & index, "", DomotixTools.cls_pref.enum_parameter_type.[string], "Cinéma " & index, "Sélectionnez votre salle de cinéma no " & index, False, "", "Tous")
            pref.add_parameter("cinema_name" & index, "Libre", DomotixTools.cls_pref.enum_parameter_type.[string], "Cinéma " & index, "Sélectionnez votre salle de cinéma no " & index, False, "", "Tous")
        Next
        pref.save()

        fill_list_cinema()
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        e_methods.add("set_cinemas", AddressOf set_cinemas, "Définir les salles de cinéma", "Aucun")
        e_methods.add("get_cinemas_films", AddressOf get_cinemas_films, "Retourne la liste des films pour un cinema", "Code de la salle ou de la semaine concernée")
        e_methods.add("get_trailers", AddressOf get_trailers, "Récupère la liste des trailers posssibles", "Nom du film")
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        list_cinema = New cls_property_list("list_cinema", Me.module_name)
        list_films = New cls_property_list("list_films", Me.module_name)
        current_cinema = New cls_property_string("current_cinema", Me.module_name)
        is_downloading = New cls_property_boolean("is_downloading", Me.module_name)
        list_trailers = New cls_property_list("list_trailers", Me.module_name)

        e_properties.add(Me.list_cinema)
        e_properties.add(Me.list_films)
        e_properties.add(current_cinema)
        e_properties.add(is_downloading)
        e_properties.add(list_trailers)
    End Sub

    Private Sub get_cinemas_films(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Only the latest request keeps running: a previous download thread is aborted before the
        ' new one starts.
        If Not IsNothing(Me.t) Then
            Me.t.Abort()
        End If

        Me.thread_param = e_param.ToString

        Me.t = New Threading.Thread(AddressOf download_data)

        Me.t.Name = "thread_recheche_films_cinema"
        ' A background thread does not keep the process alive on exit.
        Me.t.IsBackground = True
        Me.t.Start()
    End Sub

    ''' <summary>
    ''' The slot picked in the first dialog is replaced by the theatre returned by choose_cinema. If
    ''' either dialog is cancelled, prefs stay as they were, but the list is still rebuilt.
    ''' </summary>
    Public Sub set_cinemas(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim arr As New ArrayList
        Dim index_arr As Integer
        Dim cinema As cls_cinema
        Dim index As Integer

        For index = 1 To k_cinema_count
            arr.Add(pref.get_param("cinema_name" & index))
        Next

        ' Returns the 0-based position of the chosen slot, or -1 when cancelled. For example,
        ' picking the third name returns 2.
        index_arr = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("cinema", "select_place_to_modify"), arr)

        If index_arr = -1 Then Exit Sub

        cinema = Me.obj_grab.current_source.choose_cinema

        If Not IsNothing(cinema) Then
            ' + binds tighter than &, so index_arr 2 produces the key "cinema_name3".
            pref.set_param("cinema_name" & index_arr + 1, cinema.name)
            pref.set_param("cinema_code" & index_arr + 1, cinema.code)
            pref.save()
        End If

        Me.fill_list_cinema()
    End Sub

    Private Sub download_data()
        Dim movie As cls_movie_tags
        Dim movie_col As cls_movie_list
        Dim cinema As cls_cinema
        Dim data As cls_listview_data

        is_downloading.value = True

        ' The two fixed codes select the weekly queries. Any other string is treated as a theatre
        ' code, and its name is looked up from prefs. current_cinema gets the translated week
        ' label or the theatre name.
        Select Case Me.thread_param
            Case "current_week"
                movie_col = Me.obj_grab.current_source.get_new_film_for_week(cls_film_search_base.enum_cinema_week.current)
                Me.current_cinema.value = DomotixTools.cls_translation.get_translation("cinema", "current_week")
            Case "next_week"
                movie_col = Me.obj_grab.current_source.get_new_film_for_week(cls_film_search_base.enum_cinema_week.[next])
                Me.current_cinema.value = DomotixTools.cls_translation.get_translation("cinema", "next_week")
            Case Else
                cinema = New cls_cinema

                cinema.code = Me.thread_param
                cinema.name = get_cinema_name(Me.thread_param)

                movie_col = Me.obj_grab.current_source.get_cinema_films(cinema)

                Me.current_cinema.value = cinema.name
        End Select

        ' Cleared before the result is checked, so a download that returns Nothing leaves an empty
        ' list. The screen is told: the film it showed is blanked key by key, then the list pushed.
        For Each l_key As Object In New ArrayList(list_films.current_item.value.Keys)
            ' The keys were copied into a new ArrayList first, because assigning through the
            ' indexer while walking the live key collection can invalidate the enumerator.
            list_films.current_item.value(l_key) = ""
        Next
        list_films.current_item.update_your_target()
        list_films.clear(Nothing, Nothing)
        list_films.update_your_target()

        If IsNothing(movie_col) Then
            is_downloading.value = False
            Exit Sub
        End If

        ' Each movie becomes one row. Note the renamed keys: realisator goes to list_item_director
        ' and synopsis goes to list_item_summary.
        For Each movie In movie_col
            data = New cls_listview_data

            data.add_info("list_item_actors", movie.actors)
            data.add_info("list_item_category", movie.category)
            data.add_info("list_item_cinema", movie.cinema)
            data.add_info("list_item_cinema_hours", movie.cinema_hours)
            data.add_info("list_item_duration", movie.duration)
            data.add_info("list_item_img", movie.image)
            data.add_info("list_item_director", movie.realisator)
            data.add_info("list_item_summary", movie.synopsis)
            data.add_info("list_item_title", movie.title)
            data.add_info("list_item_year", movie.year)
            data.add_info("list_item_trailer_url", movie.trailer_url)

            Me.list_films.add_item(data, True)
        Next

        is_downloading.value = False
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch. For example, with only slots 1 and 4 coded, it holds four
    ''' rows: both weeks, then slot 1, then slot 4.
    ''' </summary>
    Private Sub fill_list_cinema()
        Dim index As Integer
        Dim data As cls_listview_data

        list_cinema.clear(Nothing, Nothing)

        data = New cls_listview_data
        data.t_info.Add("list_item_cinema", DomotixTools.cls_translation.get_translation("cinema", "current_week"))
        data.t_info.Add("list_item_code", "current_week")
        list_cinema.add_item(data, True)

        data = New cls_listview_data
        data.t_info.Add("list_item_cinema", DomotixTools.cls_translation.get_translation("cinema", "next_week"))
        data.t_info.Add("list_item_code", "next_week")
        list_cinema.add_item(data, True)

        For index = 1 To k_cinema_count
            ' A slot with an empty code is free and gets no row.
            If pref.get_param("cinema_code" & index) <> "" Then
                data = New cls_listview_data
                data.t_info.Add("list_item_cinema", pref.get_param("cinema_name" & index))
                data.t_info.Add("list_item_code", pref.get_param("cinema_code" & index))
                Me.list_cinema.add_item(data, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the name of the first slot whose code matches. If no slot matches, the loop ends and
    ''' the function returns Nothing, the String default.
    ''' </summary>
    Private Function get_cinema_name(ByVal e_cinema_code As String) As String
        Dim index As Short

        For index = 1 To k_cinema_count
            If pref.get_param("cinema_code" & index) = e_cinema_code Then
                Return pref.get_param("cinema_name" & index)
            End If
        Next
    End Function

    ''' <summary>
    ''' The trailer list is cleared and pushed to the screen before the search, so rows from the
    ''' previous title are gone. The wait dialog stays open until search returns.
    ''' </summary>
    Private Sub get_trailers(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim title As String

        title = e_param.ToString

        ZalviVo.cls_binder.dialog_manager.show_wait(DomotixTools.cls_translation.get_translation(Me.module_name, "downloading_trailers"))
        list_trailers.clear()
        list_trailers.update_your_target()

        Me.obj_trailer.search_argument = title
        Me.obj_trailer.search()

        ZalviVo.cls_binder.dialog_manager.close_wait()
    End Sub

    Public Overrides Sub create_objects()
        ' Uses the current translation language and the pref directory.
        Me.obj_grab = New cls_film_search_manager(DomotixTools.cls_translation.language, Me.pref_directory)
        ' Because obj_trailer is WithEvents, this assignment also attaches the evt_new_result
        ' handler.
        Me.obj_trailer = New cls_trailer
    End Sub

    Private Sub obj_trailer_evt_new_result(ByVal e_result As cls_result) Handles obj_trailer.evt_new_result
        Dim data As cls_listview_data

        ' Results are dropped when list_trailers has not been created by declare_properties.
        If Not IsNothing(Me.list_trailers) Then
            data = New cls_listview_data
            data.add_info("list_item_date", e_result.date)
            data.add_info("list_item_duration", e_result.duration)
            data.add_info("list_item_image", e_result.image)
            data.add_info("list_item_image_url", e_result.image_url)
            data.add_info("list_item_rank", e_result.rank)
            data.add_info("list_item_title", e_result.title)
            data.add_info("list_item_url", e_result.url)

            Me.list_trailers.add_item(data, True)
        End If
    End Sub

End Class
