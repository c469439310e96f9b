' Weather module that keeps up to five saved cities in preferences and exposes forecasts, saved
' cities, maps and a downloading flag as properties. set_cities and check_city_set run the
' cls_meteo selection and store the result in a numbered slot. get_city_forecasts fetches
' forecasts on a background thread that fills list_forecasts, and that thread takes its city code
' from the shared field thread_param, set just before it starts.
Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Public Class meteo
    Inherits DomotixModules.cls_module

#Region " Attributes "
    Private obj_meteo As cls_meteo
    Private obj_maps As cls_meteo_map
    Private list_forecasts As cls_property_list
    Private list_cities As cls_property_list
    Private list_maps As cls_property_list
    Private current_city As cls_property_string
    Private is_downloading As ZalviVo.DomotixProperties.cls_property_boolean
    Private t As Threading.Thread
    Private thread_param As String

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Registers five pairs of preference parameters, city_codeN and city_nameN for N from 1 to 5,
    ''' with an empty code and "Aucune ville" as defaults; a slot counts as set when its code is not
    ''' empty.
    ''' </summary>
    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("meteo", e_module_directory, e_pref_directory)
        For i As Integer = 1 To 5
            pref.add_parameter("city_code" & i, "", DomotixTools.cls_pref.enum_parameter_type.list, "Code météo", "", False, "", "Tous")
            pref.add_parameter("city_name" & i, "Aucune ville", DomotixTools.cls_pref.enum_parameter_type.list, "Ville " & i, "", False, "", "Tous")
        Next
        pref.save()

        obj_meteo = New cls_meteo(module_directory)
        obj_maps = New cls_meteo_map(module_directory)
        ' These fill the list properties created in declare_properties, so those objects must
        ' already exist by this point.
        fill_list_cities()
        fill_list_maps()
    End Sub

#End Region
    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        e_methods.add("get_city_forecasts", AddressOf get_city_forecasts, "Obtenir les prévisions pour une ville", "Code de la ville")
        e_methods.add("set_cities", AddressOf set_cities, "Définir les villes", "Aucun")
        e_methods.add("check_city_set", AddressOf check_city_set, "Vérifie si des villes sont définies. Si ce n'est pas le cas propose de définir", "Aucun")
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        list_forecasts = New cls_property_list("list_forecasts", module_name)
        list_cities = New cls_property_list("list_cities", module_name)
        list_maps = New cls_property_list("list_maps", module_name)
        is_downloading = New cls_property_boolean("is_downloading", module_name)
        current_city = New cls_property_string("current_city", module_name)

        e_properties.add(list_forecasts)
        e_properties.add(list_cities)
        e_properties.add(is_downloading)
        e_properties.add(current_city)
        e_properties.add(list_maps)
    End Sub


#Region " Public methods "
    ''' <summary>
    ''' Only slot 1 decides whether a city is set. With an empty city_code1 the wait dialog is
    ''' closed before the message, the selection runs, and a chosen city goes to slot 1; the city
    ''' list is refreshed in every case.
    ''' </summary>
    Public Sub check_city_set(ByVal e_param As Object, ByVal e_param2 As Object)
        If pref.get_param("city_code1") = "" Then
            cls_binder.dialog_manager.close_wait()
            cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("meteo", "no_city_set_u_have_to_set_one"))
            If obj_meteo.find_meteo_code() Then
                pref.set_param("city_code1", obj_meteo.meteo_code)
                pref.set_param("city_name1", obj_meteo.city_name)
                pref.save()
            End If
        End If
        fill_list_cities()
    End Sub
    Public Sub get_city_forecasts(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Any previous download thread is aborted so only the latest request fills list_forecasts;
        ' thread_param is overwritten before the new thread reads it.
        If IsNothing(t) = False Then t.Abort()
        thread_param = e_param.ToString
        t = New System.Threading.Thread(AddressOf download_data)
        t.Name = "thread_recheche_meteo"
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub set_cities(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim ar_data As New ArrayList
        For i As Integer = 1 To 5
            ' The slot list shows all five names, so an empty slot appears under its default name.
            ar_data.Add(pref.get_param("city_name" & i))
        Next
        Dim choosed_place As Integer = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("meteo", "select_place_to_set"), ar_data)
        If choosed_place = -1 Then Return
        Try
            If obj_meteo.find_meteo_code() Then
                ' & binds more loosely than +, so a choice at index 2 builds "city_code3"; indexes
                ' 0 to 4 map to slots 1 to 5.
                pref.set_param("city_code" & choosed_place + 1, obj_meteo.meteo_code)
                pref.set_param("city_name" & choosed_place + 1, obj_meteo.city_name)
                pref.save()
            End If
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la recherche d'une ville dans le module météo: " & ex.Message)
        End Try
        fill_list_cities()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. is_downloading stays True while the page is fetched and
    ''' list_forecasts is rebuilt, and current_city is set before the flag goes back to False.
    ''' </summary>
    Private Sub download_data()

        is_downloading.value = True

        Dim city_name As String = get_city_name(thread_param)
        Dim ar_forecasts As ArrayList = obj_meteo.get_meteo(thread_param)

        ' The list is cleared even when the download yields nothing, so a failed fetch leaves an
        ' empty forecast list.
        list_forecasts.clear(Nothing, Nothing)
        For Each info As cls_meteo_info In ar_forecasts
            Dim data As New cls_listview_data
            data.t_info.Add("list_item_day", info.day)
            data.t_info.Add("list_item_min", info.temp_min)
            data.t_info.Add("list_item_max", info.temp_max)
            data.t_info.Add("list_item_weather_id", info.weather_id)
            data.t_info.Add("list_item_description", info.description)
            list_forecasts.add_item(data, True)
        Next

        current_city.value = city_name
        is_downloading.value = False
    End Sub


#End Region

#Region " Private methods "
    Private Sub fill_list_cities()
        list_cities.clear(Nothing, Nothing)
        For i As Integer = 1 To 5
            If pref.get_param("city_code" & i) <> "" Then
                Dim data As New cls_listview_data
                data.t_info.Add("list_item_city", pref.get_param("city_name" & i))
                data.t_info.Add("list_item_code", pref.get_param("city_code" & i))
                list_cities.add_item(data, True)
            End If
        Next
    End Sub

    Private Sub fill_list_maps()
        list_maps.clear(Nothing, Nothing)
        For Each map_item As cls_meteo_map_item In obj_maps.maps
            Dim data As New cls_listview_data
            data.t_info.Add("list_item_img_url", map_item.map_url)
            data.t_info.Add("list_item_legend_url", map_item.legend_url)
            data.t_info.Add("list_item_name", map_item.caption)
            list_maps.add_item(data, True)
        Next
    End Sub

    ''' <summary>
    ''' Returns the name of the first slot whose code equals e_city_code; with no match the function
    ''' ends without Return and yields Nothing.
    ''' </summary>
    Private Function get_city_name(ByVal e_city_code As String) As String
        For i As Int16 = 1 To 5
            If pref.get_param("city_code" & i) = e_city_code Then Return pref.get_param("city_name" & i)
        Next
    End Function

#End Region

End Class
