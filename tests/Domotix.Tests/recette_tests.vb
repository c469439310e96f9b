Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The recipe plug-in (DomotixRecette recette) as the program loads it, with its shipped recipes.
''' </summary>
Public Class recette_tests
    Implements IDisposable
    Private dialog As New test_dialog

    Public Sub New()
        test_env.start_program()
        dialog.install()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub

    ''' <summary>
    ''' Runs a method of the module and waits for the list load it starts.
    ''' </summary>
    Private Function run(ByVal e_method As String, Optional ByVal e_param As Object = Nothing) As col_listview_data
        cls_binder.execute("recette." & e_method, e_param, Nothing)
        Dim l_module As Object = cls_binder.h_modules.get_item_by_name("recette").objet
        Dim l_thread As Threading.Thread = test_env.field(l_module, "t_urls")
        If Not IsNothing(l_thread) Then l_thread.Join(60000)
        Return CType(cls_binder.get_property("recette", "list_recettes"), cls_property_list).value
    End Function

    Private Shared Function names(ByVal e_list As col_listview_data) As String()
        Return e_list.Cast(Of cls_listview_data).Select(Function(d) d.t_info("list_item_name").ToString).ToArray
    End Function

    <Fact>
    Public Sub categories_are_browsed_and_a_category_lists_its_recipes()
        Dim l_target As New test_target
        cls_binder.bind_property_to_src("recette.recette_explorer", l_target)
        Dim l_root As col_listview_data = l_target.values("recette.recette_explorer")
        Assert.Equal({"Entrées", "Plats", "Desserts"}, l_root.Cast(Of cls_listview_data).Select(Function(d) d.t_info("list_item_text").ToString).ToArray)

        Assert.Equal({"Mousse au chocolat", "Tarte aux pommes"}, names(run("select_category", "Desserts")))
        Assert.Equal("Desserts", CType(cls_binder.get_property("recette", "current_category"), cls_property_string).value)
        Assert.Empty(run("select_category", "Soupes"))
    End Sub

    <Fact>
    Public Sub search_by_keyword_ignores_case_and_accents_and_no_match_gives_an_empty_list()
        dialog.keyboard.Enqueue("CREME")
        Assert.Equal({"Velouté de potiron", "Gratin dauphinois"}, names(run("find_receipts")))

        dialog.keyboard.Enqueue("")
        Assert.Equal(2, run("find_receipts").Count)

        dialog.keyboard.Enqueue("caviar")
        Assert.Empty(run("find_receipts"))
    End Sub

    <Fact>
    Public Sub a_recipe_shows_all_its_fields()
        Dim l_item As cls_listview_data = run("select_category", "Plats")(0)
        Assert.Equal("Boeuf bourguignon", l_item.get_info(cls_listview_data.C_LIST_ITEM_NAME))
        Assert.Equal("30 min", l_item.get_info(cls_listview_data.C_LIST_ITEM_TIME_PREPARE))
        Assert.Equal("3 h", l_item.get_info(cls_listview_data.C_LIST_ITEM_TIME_BURN))
        Assert.Equal("12 h", l_item.get_info(cls_listview_data.C_LIST_ITEM_TIME_PAUSE))
        Assert.Equal(3, l_item.get_info(cls_listview_data.C_LIST_ITEM_COST))
        Assert.Equal(2, l_item.get_info(cls_listview_data.C_LIST_ITEM_DIFFICULTY))
        Assert.Equal("6 pers.", l_item.get_info(cls_listview_data.C_LIST_ITEM_PERSON_COUNT))
        Assert.Contains("vin rouge", l_item.get_info(cls_listview_data.C_LIST_ITEM_INGREDIENTS).ToString)
        Assert.StartsWith("La veille", l_item.get_info(cls_listview_data.C_LIST_ITEM_EXPLANATION).ToString)
        Assert.Equal(160, CType(l_item.get_info(cls_listview_data.C_LIST_ITEM_IMAGE), Drawing.Image).Width)
    End Sub

    <Fact>
    Public Sub favourites_are_added_listed_removed_and_kept_across_a_restart()
        For Each l_item As cls_listview_data In run("show_favorites").Cast(Of cls_listview_data).ToArray
            cls_binder.execute("recette.remove_from_favorites", l_item.get_info(cls_listview_data.C_LIST_ITEM_NUM), Nothing)
        Next
        cls_binder.execute("recette.add_to_favorites", 5, Nothing)
        cls_binder.execute("recette.add_to_favorites", 3, Nothing)
        cls_binder.execute("recette.add_to_favorites", 3, Nothing)
        Assert.Equal({"Boeuf bourguignon", "Mousse au chocolat"}, names(run("show_favorites")))
        Assert.Equal("Favoris", CType(cls_binder.get_property("recette", "current_category"), cls_property_string).value)
        Assert.Equal("1", run("select_category", "Desserts")(0).get_info(cls_listview_data.C_LIST_ITEM_IS_FAVORITE))

        cls_binder.execute("recette.remove_from_favorites", 3, Nothing)
        test_env.restart("recette")

        Assert.Equal({"Mousse au chocolat"}, names(run("show_favorites")))
        Assert.Contains("La recette a été enlevée des favoris", dialog.infos)
    End Sub

    <Fact>
    Public Sub a_recipe_is_printed_on_the_printer()
        Dim l_output As String = test_env_print.start_printer()

        cls_binder.execute("recette.print_receipt", 6, Nothing)

        Dim l_text As String = test_env_print.wait_output(l_output)
        Assert.StartsWith("Tarte aux pommes", l_text)
        Assert.Contains("Cuisson : 35 min", l_text)
        Assert.Contains("Cuire 35 minutes au four", l_text)
    End Sub

End Class

''' <summary>
''' The printer of the program's machine here: stubs/cups/start_cups.sh, a private CUPS server
''' whose printer writes each job to a file.
''' </summary>
Public Class test_env_print

    ''' <summary>
    ''' Starts the print server unless it runs, points CUPS_SERVER at it and returns the printer's
    ''' output file, emptied.
    ''' </summary>
    Public Shared Function start_printer() As String
        Dim l_dir As String = Path.Combine(Application.StartupPath, "cups")
        Dim l_script As String = Path.Combine(Application.StartupPath, "../stubs/cups/start_cups.sh")
        Process.Start(New ProcessStartInfo("sh", """" & l_script & """ """ & l_dir & """") With {.UseShellExecute = False}).WaitForExit()
        Environment.SetEnvironmentVariable("CUPS_SERVER", Path.Combine(l_dir, "cups.sock"))
        Dim l_output As String = Path.Combine(l_dir, "out/print.pdf")
        If File.Exists(l_output) Then File.Delete(l_output)
        Return l_output
    End Function

    ''' <summary>
    ''' The text of the pages the printer received (PJL header and PDF), once the job is written.
    ''' </summary>
    Public Shared Function wait_output(ByVal e_output As String) As String
        Dim l_data As String = ""
        For l_try As Integer = 0 To 300
            If File.Exists(e_output) Then l_data = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(e_output))
            If l_data.Contains("%%EOF") Then Exit For
            Threading.Thread.Sleep(200)
        Next
        File.WriteAllText(e_output & ".pdf", l_data.Substring(Math.Max(0, l_data.IndexOf("%PDF"))), Text.Encoding.GetEncoding(28591))
        Dim l_process As Process = Process.Start(New ProcessStartInfo("pdftotext", """" & e_output & ".pdf"" -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Return l_process.StandardOutput.ReadToEnd
    End Function
End Class
