Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The plug-ins rss (DomotixRss), meteo (DomotixMeteo) and horoscope (DomotixHoroscope), found in bin/plugins by the started
''' program, against the web stand-in.
''' </summary>
Public Class info_plugins
    Public Shared Sub init()
        test_env.init()
        test_env.start_web()
        test_env.start_program()
    End Sub

    ''' <summary>
    ''' A restart of the module: its prefs are wiped first when e_fresh, and the next use builds it
    ''' again from its files.
    ''' </summary>
    Public Shared Sub restart(ByVal e_module As String, Optional ByVal e_fresh As Boolean = False)
        Dim l_pref As String = Path.Combine(Path.Combine(Application.StartupPath, "pref"), e_module)
        If e_fresh And Directory.Exists(l_pref) Then Directory.Delete(l_pref, True)
        cls_binder.h_modules.get_item_by_name(e_module).objet = Nothing
    End Sub

    Public Shared Function list(ByVal e_module As String, ByVal e_property As String) As List(Of Hashtable)
        Dim l_rows As New List(Of Hashtable)
        For Each l_data As cls_listview_data In CType(cls_binder.get_property(e_module, e_property), cls_property_list).value
            l_rows.Add(l_data.t_info)
        Next
        Return l_rows
    End Function

    Public Shared Function wait_for(ByVal e_condition As Func(Of Boolean)) As Boolean
        For l_try As Integer = 0 To 600
            Try
                If e_condition() Then Return True
            Catch ex As InvalidOperationException
            End Try
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function
End Class

Public Class rss_tests
    Implements IDisposable
    Private dialog As New test_dialog
    Private Const garden_url As String = "http://www.garden-news.example/rss.xml"

    Public Sub New()
        info_plugins.init()
        info_plugins.restart("rss", True)
        dialog.install()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

    Private Shared Function feeds() As List(Of Hashtable)
        Return info_plugins.list("rss", "list_flux")
    End Function

    Private Shared Function num_of(ByVal e_name As String) As Integer
        Return CInt(feeds.Find(Function(f) f("list_item_name").ToString = e_name)("list_item_num"))
    End Function

    <Fact>
    Public Sub feed_list_is_seeded_then_added_to_edited_and_deleted_and_survives_a_restart()
        Assert.Equal(New String() {"Domotix"}, feeds.ConvertAll(Function(f) f("list_item_name").ToString).ToArray)

        dialog.keyboard.Enqueue("Jardin") : dialog.keyboard.Enqueue(garden_url)
        cls_binder.execute("rss.add_rss", Nothing, Nothing)
        dialog.keyboard.Enqueue("Mon jardin") : dialog.keyboard.Enqueue(garden_url)
        cls_binder.execute("rss.edit_rss", num_of("Jardin"), Nothing)
        dialog.yes_no.Enqueue(True)
        cls_binder.execute("rss.delete_rss", num_of("Domotix"), Nothing)
        info_plugins.restart("rss")

        Dim l_feed As Hashtable = Assert.Single(feeds)
        Assert.Equal("Mon jardin", l_feed("list_item_name"))
        Assert.Equal(garden_url, l_feed("list_item_url"))
    End Sub

    <Fact>
    Public Sub empty_name_cancelled_keyboard_or_refused_deletion_change_nothing()
        cls_binder.execute("rss.add_rss", Nothing, Nothing)
        dialog.keyboard.Enqueue("Jardin")
        cls_binder.execute("rss.add_rss", Nothing, Nothing)
        dialog.keyboard.Enqueue("Autre nom")
        cls_binder.execute("rss.edit_rss", num_of("Domotix"), Nothing)
        cls_binder.execute("rss.delete_rss", num_of("Domotix"), Nothing)
        dialog.keyboard.Enqueue("Jardin") : dialog.keyboard.Enqueue(garden_url)
        cls_binder.execute("rss.add_rss", Nothing, Nothing)
        info_plugins.restart("rss")

        Assert.Equal(New String() {"Domotix", "Jardin"}, feeds.ConvertAll(Function(f) f("list_item_name").ToString).ToArray)
    End Sub

    <Fact>
    Public Sub each_feed_lists_its_own_items()
        dialog.keyboard.Enqueue("Jardin") : dialog.keyboard.Enqueue(garden_url)
        cls_binder.execute("rss.add_rss", Nothing, Nothing)

        For Each l_case As String() In {New String() {"Domotix", "Nouvelle version du skin de base", "admin"}, New String() {"Jardin", "Tailler les rosiers en hiver", "redaction"}}
            cls_binder.execute("rss.show_rss_msg", num_of(l_case(0)), Nothing)
            Assert.True(info_plugins.wait_for(Function() info_plugins.list("rss", "list_messages").Exists(Function(m) m("list_item_title").ToString = l_case(1))))
            Dim l_item As Hashtable = info_plugins.list("rss", "list_messages")(0)
            Assert.Equal(l_case(2), l_item("list_item_author"))
            Assert.Contains("Dec 2026", l_item("list_item_date").ToString)
            Assert.StartsWith("http://www.", l_item("list_item_link").ToString)
        Next
    End Sub

    <Fact>
    Public Sub a_feed_read_again_gives_its_new_items()
        Dim l_file As String = Path.Combine(Application.StartupPath, "web_data/rss_feeds/test_changing.xml")
        Dim l_feed As String = "<feed url='http://www.changing-feed.example/rss.xml' title='t'>{0}</feed>"
        File.WriteAllText(l_file, String.Format(l_feed, "<item title='Premier' date='2026-12-01 10:00'/>"))
        Dim l_titles As New List(Of String)
        Dim l_rss As New DomotixTools.cls_rss("1", "http://www.changing-feed.example/rss.xml", 1)
        AddHandler l_rss.evt_new_item, Sub(e_sender, e_feeds)
                                           SyncLock l_titles
                                               l_titles.Add(e_feeds(e_feeds.Count - 1).title)
                                           End SyncLock
                                       End Sub
        Try
            Assert.True(info_plugins.wait_for(Function() l_titles.Contains("Premier")))
            File.WriteAllText(l_file, String.Format(l_feed, "<item title='Premier' date='2026-12-01 10:00'/><item title='Second' date='2026-12-02 10:00'/>"))
            Assert.True(info_plugins.wait_for(Function() l_titles.Contains("Second")))
        Finally
            File.Delete(l_file)
        End Try
    End Sub

    <Fact>
    Public Sub directory_search_lists_matching_feeds_and_one_is_added()
        dialog.keyboard.Enqueue("jardin")
        cls_binder.execute("rss.search", Nothing, Nothing)

        Dim l_results As List(Of Hashtable) = info_plugins.list("rss", "list_search_results")
        Assert.Equal(New String() {"Le journal du jardin", "Balcons fleuris"}, l_results.ConvertAll(Function(r) r("list_item_name").ToString).ToArray)
        Assert.Equal("Conseils de saison pour le potager et le jardin d'ornement.", l_results(0)("list_item_description"))

        cls_binder.execute("rss.add_from_search", l_results(0)("list_item_url"), Nothing)
        Assert.Equal(garden_url, feeds.Find(Function(f) f("list_item_name").ToString = "Le journal du jardin")("list_item_url"))

        cls_binder.execute("rss.search", Nothing, Nothing)
        Assert.Equal(2, info_plugins.list("rss", "list_search_results").Count)
    End Sub

    <Fact>
    Public Sub alert_setting_survives_a_restart()
        Assert.True(CType(cls_binder.get_property("rss", "alert_on_new_rss"), cls_property_boolean).value)
        cls_binder.execute("rss.alert_on_new_rss.toggle_value", Nothing, Nothing)
        info_plugins.restart("rss")

        Assert.False(CType(cls_binder.get_property("rss", "alert_on_new_rss"), cls_property_boolean).value)
    End Sub
End Class

Public Class meteo_tests
    Implements IDisposable
    Private dialog As New test_dialog

    Public Sub New()
        info_plugins.init()
        info_plugins.restart("meteo", True)
        dialog.install()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

    Private Shared Function forecasts(ByVal e_code As String) As List(Of Hashtable)
        Dim l_downloading As cls_property_boolean = CType(cls_binder.get_property("meteo", "is_downloading"), cls_property_boolean)
        l_downloading.value = True
        cls_binder.execute("meteo.get_city_forecasts", e_code, Nothing)
        Assert.True(info_plugins.wait_for(Function() Not l_downloading.value))
        Return info_plugins.list("meteo", "list_forecasts")
    End Function

    <Fact>
    Public Sub finder_stores_the_city_in_the_chosen_slot_and_keeps_it_across_a_restart()
        For Each l_choice As Integer In {1, 0, 0, 1, 0}
            dialog.choices.Enqueue(l_choice)
        Next
        cls_binder.execute("meteo.set_cities", Nothing, Nothing)
        info_plugins.restart("meteo")

        Dim l_city As Hashtable = Assert.Single(info_plugins.list("meteo", "list_cities"))
        Assert.Equal("Lyon", l_city("list_item_city"))
        Assert.Equal("FRXX0055", l_city("list_item_code"))
    End Sub

    <Fact>
    Public Sub forecast_lists_the_days_of_each_city_and_a_repeat_comes_from_the_cache()
        Dim l_days As List(Of Hashtable) = forecasts("FRXX0076")
        Assert.Equal(5, l_days.Count)
        Assert.Equal("9°", l_days(0)("list_item_max"))
        Assert.Equal("3°", l_days(0)("list_item_min"))
        Assert.Equal("26", l_days(0)("list_item_weather_id"))
        Assert.Equal("Nuageux", l_days(0)("list_item_description"))
        Assert.Equal(Today.ToString("ddd d MMM", New Globalization.CultureInfo("fr-FR")), l_days(0)("list_item_day"))
        Assert.Equal("-1°", l_days(3)("list_item_min"))
        Assert.Equal("11°", forecasts("SPXX0050")(0)("list_item_max"))

        Dim l_proxy As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:9")
        Try
            Assert.Equal(5, forecasts("FRXX0076").Count)
        Finally
            Net.WebRequest.DefaultWebProxy = l_proxy
        End Try
    End Sub

    <Fact>
    Public Sub maps_are_listed_from_their_file_and_each_can_be_shown()
        Dim l_maps As List(Of Hashtable) = info_plugins.list("meteo", "list_maps")

        Assert.Equal(2, l_maps.Count)
        Assert.Equal("France : températures", l_maps(0)("list_item_name"))
        For Each l_map As Hashtable In l_maps
            Assert.NotNull(DomotixTools.cls_http.get_picture(l_map("list_item_img_url").ToString))
            Assert.NotNull(DomotixTools.cls_http.get_picture(l_map("list_item_legend_url").ToString))
        Next
    End Sub

    <Fact>
    Public Sub unknown_city_or_cancelled_finder_leaves_lists_empty_and_slots_unchanged()
        Assert.Empty(forecasts("XXXX0000"))

        dialog.choices.Enqueue(0) : dialog.choices.Enqueue(0) : dialog.choices.Enqueue(-1)
        cls_binder.execute("meteo.set_cities", Nothing, Nothing)
        cls_binder.execute("meteo.check_city_set", Nothing, Nothing)
        info_plugins.restart("meteo")

        Assert.Empty(info_plugins.list("meteo", "list_cities"))
        Assert.Contains("Aucune ville n'est définie : choisissez-en une.", dialog.infos)
    End Sub
End Class

Public Class horoscope_tests
    Public Sub New()
        info_plugins.init()
        info_plugins.restart("horoscope", True)
    End Sub

    <Fact>
    Public Sub each_sign_shows_its_own_sections_after_the_module_loads()
        Assert.True(info_plugins.wait_for(Function() info_plugins.list("horoscope", "list_signe").FindAll(Function(s) s.ContainsKey("list_item_description")).Count = 12))

        Dim l_signs As List(Of Hashtable) = info_plugins.list("horoscope", "list_signe")
        Dim l_lion As String = l_signs.Find(Function(s) s("list_item_text").ToString = "Lion")("list_item_description").ToString
        Dim l_belier As String = l_signs.Find(Function(s) s("list_item_text").ToString = "Belier")("list_item_description").ToString
        Assert.Equal("Amour" & vbCrLf & "Vous brillez en société ce soir." & vbCrLf & vbCrLf, l_lion.Substring(0, l_lion.IndexOf("Travail")))
        Assert.Contains("Santé" & vbCrLf & "Attention au surmenage.", l_lion)
        Assert.Contains("Une rencontre inattendue ravive votre curiosité.", l_belier)
        Dim l_verseau As String = l_signs.Find(Function(s) s("list_item_text").ToString = "Verseau")("list_item_description").ToString
        Assert.EndsWith("Aérez-vous l'esprit." & vbCrLf & vbCrLf & vbCrLf & "Un conseil du jour, sans rubrique." & vbCrLf & vbCrLf, l_verseau)
    End Sub
End Class
