Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The cinema plug-in (LanbeDor cinema) as the program loads it, against the cinema and video sites
''' of the web stand-in.
''' </summary>
Public Class cinema_tests
    Implements IDisposable
    Private dialog As New test_dialog

    Public Sub New()
        test_env.start_program()
        test_env.start_web()
        Environment.SetEnvironmentVariable("TEMP", Path.GetTempPath)
        dialog.install()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

    Private Shared Function list(ByVal e_name As String) As col_listview_data
        Return CType(cls_binder.get_property("cinema", e_name), cls_property_list).value
    End Function

    Private Shared Function column(ByVal e_list As col_listview_data, ByVal e_key As String) As String()
        Return e_list.Cast(Of cls_listview_data).Select(Function(d) CStr(d.t_info(e_key))).ToArray
    End Function

    ''' <summary>
    ''' Lists the films of a week or a cinema and waits for the download it starts.
    ''' </summary>
    Private Function films(ByVal e_code As String) As col_listview_data
        cls_binder.execute("cinema.get_cinemas_films", e_code, Nothing)
        Dim l_module As Object = cls_binder.h_modules.get_item_by_name("cinema").objet
        CType(test_env.field(l_module, "t"), Threading.Thread).Join(60000)
        Return list("list_films")
    End Function

    ''' <summary>
    ''' Puts the cinema e_choice of those whose postcode starts with e_postcode into slot e_slot.
    ''' </summary>
    Private Sub pick(ByVal e_slot As Integer, ByVal e_postcode As String, ByVal e_choice As Integer)
        dialog.choices.Clear()
        dialog.choices.Enqueue(e_slot)
        dialog.keyboard.Enqueue(e_postcode)
        dialog.choices.Enqueue(e_choice)
        cls_binder.execute("cinema.set_cinemas", Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub a_favourite_cinema_is_picked_into_a_slot_and_kept_across_a_restart()
        pick(7, "75", 1)
        test_env.restart("cinema")
        Dim l_codes As String() = column(list("list_cinema"), "list_item_code")
        Assert.Equal({"current_week", "next_week"}, l_codes.Take(2))
        Assert.Equal("0001", l_codes.Last)
        Assert.Equal("Le Champo", column(list("list_cinema"), "list_item_cinema").Last)

        dialog.infos.Clear()
        pick(0, "98", 0)
        pick(0, "xyz", 0)
        Assert.Equal({"Aucun cinéma trouvé", "Aucun cinéma trouvé"}, dialog.infos)
        Assert.Equal("0001", column(list("list_cinema"), "list_item_code").Last)
    End Sub

    <Fact>
    Public Sub the_films_of_this_week_of_next_week_and_of_a_cinema_are_listed()
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("en-US")
        Dim l_films As col_listview_data = films("current_week")
        Globalization.CultureInfo.DefaultThreadCurrentCulture = Nothing
        Assert.Equal({"Le Grand Voyage", "Cosmos 2050", "Les Vacances de Léon"}, column(l_films, "list_item_title"))
        Assert.Equal("Sorties de la semaine", CType(cls_binder.get_property("cinema", "current_cinema"), cls_property_string).value)
        Dim l_film As cls_listview_data = l_films(0)
        Assert.Equal({"Aventure", "1h52min", "2008", "Paul Martin", "Julie Bernard, Marc Dubois"}, {l_film.get_info("list_item_category"), l_film.get_info("list_item_duration"), l_film.get_info("list_item_year").ToString, l_film.get_info("list_item_director"), l_film.get_info("list_item_actors")})
        Assert.StartsWith("Deux frères", l_film.get_info("list_item_summary"))
        Assert.Equal(120, CType(l_film.get_info("list_item_img"), Drawing.Image).Width)

        Assert.Equal({"La Dernière Marée", "Nuit Blanche à Lyon"}, column(films("next_week"), "list_item_title"))

        pick(6, "69", 0)
        For Each l_run As Integer In {1, 2}
            l_films = films("0004")
            Assert.Equal({"Le Grand Voyage", "Mon Voisin le Chef"}, column(l_films, "list_item_title"))
            Assert.Equal("Pathé Bellecour", l_films(1).get_info("list_item_cinema"))
            Assert.Contains(": 17:00, ", l_films(1).get_info("list_item_cinema_hours"))
            Assert.StartsWith(WeekdayName(Weekday(Now), True, FirstDayOfWeek.Sunday) & ": ", l_films(1).get_info("list_item_cinema_hours"))
            Assert.Null(l_films(1).get_info("list_item_img"))
            Assert.Null(l_films(1).get_info("list_item_director"))
            test_env.restart("cinema")
        Next
        Assert.StartsWith(WeekdayName(Weekday(Now), True, FirstDayOfWeek.Sunday) & ": 14:00, ", films("0005").Cast(Of cls_listview_data).Single.get_info("list_item_cinema_hours"))
    End Sub

    <Fact>
    Public Sub the_trailers_of_a_film_are_found_and_listed()
        Dim l_temp_files As Integer = Directory.GetFiles(Path.GetTempPath, "trailer_*.xml").Length
        cls_binder.execute("cinema.get_trailers", "Le Grand Voyage", Nothing)
        Dim l_trailers As col_listview_data = list("list_trailers")
        Assert.Equal({"Le Grand Voyage - bande-annonce", "Le Grand Voyage - teaser"}, column(l_trailers, "list_item_title"))
        Assert.Equal("02:22", l_trailers(0).get_info("list_item_duration"))
        Assert.Equal("http://www.video-viewer.example/tools/daily_motion_visualization.php?url=http://www.dailymotion.com/swf/x1a14", l_trailers(0).get_info("list_item_url"))
        ' The search page kept in the temporary folder is removed once read.
        Assert.Equal(l_temp_files, Directory.GetFiles(Path.GetTempPath, "trailer_*.xml").Length)

        cls_binder.execute("cinema.get_trailers", "Film inconnu", Nothing)
        Assert.Empty(list("list_trailers"))
        Assert.Equal(0, CType(cls_binder.get_property("cinema", "list_trailers"), cls_property_list).count.value)
    End Sub

    <Fact>
    Public Sub an_unknown_cinema_empties_the_film_shown()
        Dim l_shown As New test_target
        cls_binder.execute("navigator.show_screen", "cinema_films", Nothing)
        cls_binder.bind_property_to_src("cinema.list_films.current_item[list_item_title]", l_shown)
        films("current_week")
        Assert.Equal("Le Grand Voyage", l_shown.values("cinema.list_films.current_item[list_item_title]"))
        films("9999")
        Assert.Equal("", l_shown.values("cinema.list_films.current_item[list_item_title]"))
        cls_binder.execute("navigator.show_screen", "home_menu", Nothing)
    End Sub

    <Fact>
    Public Sub in_spanish_the_films_towns_and_cinemas_come_from_the_spanish_site()
        DomotixTools.cls_translation.language = DomotixTools.cls_translation.enum_languages.espanol
        test_env.restart("cinema")
        Try
            Assert.Equal({"El gran viaje", "Cosmos 2050"}, column(films("current_week"), "list_item_title").Select(Function(t) t.Trim))
            Assert.Equal({"La última marea"}, column(films("next_week"), "list_item_title").Select(Function(t) t.Trim))

            dialog.choices.Clear()
            For Each l_choice As Integer In {5, 12, 1, 1}
                dialog.choices.Enqueue(l_choice)
            Next
            cls_binder.execute("cinema.set_cinemas", Nothing, Nothing)
            Dim l_film As cls_listview_data = films("302").Cast(Of cls_listview_data).Single
            Assert.Equal("Cine Doré", CType(cls_binder.get_property("cinema", "current_cinema"), cls_property_string).value)
            Assert.Equal({"Cosmos 2050", "Ana León", "2008", "128 min."}, {l_film.get_info("list_item_title").ToString.Trim, l_film.get_info("list_item_director"), l_film.get_info("list_item_year").ToString, l_film.get_info("list_item_duration")})
            Assert.Equal("Tomás García, Lea Mora", l_film.get_info("list_item_actors"))
            Assert.Equal(120, CType(l_film.get_info("list_item_img"), Drawing.Image).Width)
        Finally
            DomotixTools.cls_translation.language = DomotixTools.cls_translation.enum_languages.francais
            test_env.restart("cinema")
        End Try
    End Sub

End Class
