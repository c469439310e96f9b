Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports AlriLor

''' <summary>
''' The internet plug-in (AlvaTro) on its screen, whose web_ctrl (AlriLor) hosts the browser control (PeldaVan),
''' against the web stand-in.
''' </summary>
Public Class internet_tests
    Implements IDisposable
    Private dialog As New test_dialog
    Private web As cls_control_web

    Public Sub New()
        info_plugins.init()
        cls_binder.execute("navigator.show_screen", "internet", Nothing)
        web = CType(cls_navigator.get_screen_by_name("internet").controls.get_control_by_name("web"), cls_control_web)
        dialog.install()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

    Private Sub run(ByVal e_method As String, ByVal e_typed As String, Optional ByVal e_param As Object = Nothing)
        dialog.keyboard.Enqueue(e_typed)
        cls_binder.execute("internet." & e_method, e_param, Nothing)
    End Sub

    Private Function browser() As PeldaVan.ctrl_web
        Return CType(web.get_control, PeldaVan.ctrl_web)
    End Function

    Private Shared Sub on_page(ByVal e_function As String)
        cls_navigator.execute_screen_function("screen.internet.web." & e_function, "", "")
    End Sub

    <Fact>
    Public Sub a_typed_address_is_shown_with_its_title_then_back_and_forward()
        run("goto", "www.homeportal.example/jardin.html")
        run("goto", "www.homeportal.example/cuisine.html")
        Assert.Equal("Recettes de saison", web.title.value)

        on_page("back")
        Assert.Equal("http://www.homeportal.example/jardin.html", web.url.value)
        Assert.Equal("Le jardin au printemps", web.title.value)
        on_page("forward")
        Assert.Equal("http://www.homeportal.example/cuisine.html", web.url.value)

        run("goto", "")
        Assert.Equal("http://www.homeportal.example/cuisine.html", web.url.value)
    End Sub

    <Fact>
    Public Sub a_search_shows_the_result_page_of_the_query()
        run("search", "rosiers radis")

        Assert.EndsWith("&q=rosiers+radis", web.url.value)
        Assert.Equal("rosiers radis - Recherche", web.title.value)
        Assert.Contains("jardin.html", browser.Document.html)
        Assert.DoesNotContain("annonces", browser.Document.html)
        ' An ampersand is searched for, not taken as the end of the query.
        run("search", "rosiers & radis")
        Assert.Equal("rosiers & radis - Recherche", web.title.value)
    End Sub

    <Fact>
    Public Sub favourites_are_added_opened_deleted_and_kept_across_a_restart()
        Dim l_list As cls_property_list = CType(cls_binder.get_property("internet", "list_favorites"), cls_property_list)
        While l_list.value.Count > 0
            l_list.value.selected_index = 0
            cls_binder.execute("internet.delete_current_favorites", Nothing, Nothing)
        End While
        run("add_to_favorites", "Jardin", "http://www.homeportal.example/jardin.html")
        run("add_to_favorites", "Cuisine", "http://www.homeportal.example/cuisine.html")
        run("add_to_favorites", "", "http://www.annonces-quartier.example/")

        Dim l_referer = cls_binder.h_modules.get_item_by_name("internet")
        Dim l_running = l_referer.objet
        l_referer.objet = Nothing
        Dim l_kept As col_listview_data = CType(cls_binder.get_property("internet", "list_favorites"), cls_property_list).value
        l_referer.objet = l_running
        Assert.Equal({"Jardin", "Cuisine"}, l_kept.Cast(Of cls_listview_data).Select(Function(d) d.t_info("list_item_name").ToString).ToArray)

        cls_binder.execute("navigator.show_screen", "internet_favorites", Nothing)
        cls_navigator.get_screen_by_name("internet_favorites").controls.get_control_by_name("list").do_ok()
        Assert.Equal("internet", cls_navigator.current_screen.name)
        Assert.Equal("http://www.homeportal.example/jardin.html", web.url.value)

        l_list.value.selected_index = 0
        cls_binder.execute("internet.delete_current_favorites", Nothing, Nothing)
        Assert.Equal("Cuisine", l_list.value(0).t_info("list_item_name"))
        Assert.Equal(1, l_list.value.Count)
    End Sub

    <Fact>
    Public Sub the_home_page_set_is_kept_and_the_screen_opens_on_it()
        Dim l_pref As String = Path.Combine(Application.StartupPath, "pref/internet/pref_internet.xml")
        Try
            run("set_home_page", "www.homeportal.example/jardin.html")
            run("set_home_page", "")
            Assert.Equal("www.homeportal.example/jardin.html", New DomotixTools.cls_pref(l_pref).get_param("home_page"))

            cls_navigator.execute_screen_event("first_enter_screen", cls_navigator.get_screen_by_name("internet"))
            Assert.Equal("http://www.homeportal.example/jardin.html", web.url.value)
        Finally
            run("set_home_page", "www.homeportal.example")
        End Try
    End Sub

    <Fact>
    Public Sub scroll_click_writing_and_popups_reach_the_page()
        dialog.yes_no.Enqueue(True)
        run("goto", "www.annonces-quartier.example")
        Assert.Equal("http://www.annonces-quartier.example/promo.html", web.url.value)
        Assert.Equal("Annonce du jour", web.title.value)
        dialog.yes_no.Enqueue(False)
        run("goto", "www.annonces-quartier.example")
        Assert.Equal("http://www.annonces-quartier.example/", web.url.value)

        on_page("scroll_down")
        on_page("scroll_down")
        on_page("scroll_up")
        Assert.Equal(40, browser.Document.body.scrollTop)
        on_page("scroll_up")
        on_page("scroll_up")
        Assert.Equal(0, browser.Document.body.scrollTop)

        dialog.keyboard.Enqueue("vélo d'enfant")
        on_page("write")
        Assert.Equal("vélo d'enfant", browser.Document.activeelement.value)

        browser.last_click = Drawing.Point.Empty
        cls_navigator.main_form.Invoke(Sub() cls_navigator.main_form.BringToFront())
        on_page("click_center")
        Assert.True(test_env.wait_for(Function() browser.last_click = New Drawing.Point(browser.Width \ 2, browser.Height \ 2)), browser.last_click.ToString)
    End Sub

End Class

''' <summary>
''' The internet screen's first opening, which loads the home page (first_enter_screen): this class
''' runs before internet_tests, which opens other pages.
''' </summary>
Public Class internet_home_tests
    <Fact>
    Public Sub the_screen_opens_on_the_home_page_with_its_title()
        info_plugins.init()
        cls_binder.execute("navigator.show_screen", "internet", Nothing)
        Dim l_web As cls_control_web = CType(cls_navigator.get_screen_by_name("internet").controls.get_control_by_name("web"), cls_control_web)
        Assert.True(test_env.wait_for(Function() l_web.title.value = "Portail de la maison"), l_web.url.value & " " & l_web.title.value)
    End Sub
End Class
