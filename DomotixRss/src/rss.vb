' Exposes RSS stream management to the host. The stream list is persisted in an XML file through a
' typed dataset, one cls_rss per stream number is kept in h_streams, and list properties are
' published for the streams, the messages of the shown stream and search results. create_rss_list
' reads ds and h_streams, which only create_objects sets, so create_objects has to run before
' declare_properties. Each add, edit or delete rewrites the whole XML file and rebuilds the stream
' list. New-item events raised by streams refresh the message list.
Imports ZalviVo.DomotixModules
Imports DomotixTools.cls_rss
Imports DomotixTools
Imports ZalviVo
Imports ZalviVo.DomotixProperties

Public Class rss
    Inherits cls_module

    ''' <summary>
    ''' Declared WithEvents so its value-change handler at the end of the class can save the
    ''' preference.
    ''' </summary>
    Private WithEvents alert_on_new_rss As DomotixProperties.cls_property_boolean
    Private list_flux As cls_property_list
    ''' <summary>
    ''' Keyed by rss_num. create_rss_list only creates streams whose number is absent, so existing
    ''' streams keep their state across rebuilds.
    ''' </summary>
    Private h_streams As Hashtable
    Private list_messages As cls_property_list
    Private search_keyword As cls_property_string
    Private list_search_results As cls_property_list
    Private obj_search As cls_rss_searcher
    Private ds As xsd_rss
    Private xml_path As String
    ''' <summary>
    ''' Starts as Nothing, which VB's = treats as equal to "". As a result, the first stream to
    ''' raise a new-item event gets displayed.
    ''' </summary>
    Private shown_rss_num As String

    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.new("rss", e_module_directory, e_pref_directory)
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        list_flux.declare_methods(e_methods)
        alert_on_new_rss.declare_methods(e_methods)
        e_methods.add("show_rss_msg", AddressOf Me.show_rss_msg, "Afficher les msg pour un flux", "numero du flux")
        e_methods.add("search", AddressOf Me.search, "Recherche un flux", "Aucun")
        e_methods.add("edit_rss", AddressOf Me.edit_rss, "Modifier un flux", "numero du flux")
        e_methods.add("add_rss", AddressOf Me.add_rss, "Ajouter un flux", "Aucun")
        e_methods.add("add_from_search", AddressOf Me.add_from_search, "Ajouter un flux a partir d'un resultat de la recherche", "Url du flux")
        e_methods.add("delete_rss", AddressOf Me.delete_rss, "Supprimer une flux", "Numéro du flux")
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        Me.alert_on_new_rss = New DomotixProperties.cls_property_boolean("alert_on_new_rss", module_name)
        ' The preference is stored as text, and anything other than "True" reads as False.
        Me.alert_on_new_rss.value = (Me.pref.get_param("alert_on_new_rss") = "True")
        e_properties.add(Me.alert_on_new_rss)

        list_flux = New cls_property_list("list_flux", module_name)
        e_properties.add(list_flux)


        ' Fills list_flux right after it is created.
        create_rss_list()

        list_messages = New cls_property_list("list_messages", module_name)
        e_properties.add(list_messages)

        search_keyword = New cls_property_string("search_keyword", module_name)
        e_properties.add(search_keyword)

        list_search_results = New cls_property_list("list_search_results", module_name)
        e_properties.add(list_search_results)
    End Sub

    Public Overrides Sub create_objects()
        Dim num As Byte
        pref.add_parameter("alert_on_new_rss", "True", DomotixTools.cls_pref.enum_parameter_type.[boolean], "Nom du flux rss no " & num, "nom du flux rss no " & num, True, "", "Tous")
        pref.save()

        obj_search = New cls_rss_searcher()

        xml_path = pref_directory & "rss_streams.xml"
        ds = New xsd_rss()

        ' An existing file is loaded. Otherwise one default stream is seeded and written out, so
        ' the next run loads the file instead.
        If System.IO.File.Exists(xml_path) Then
            ds.ReadXml(xml_path)
        Else
            Dim row As xsd_rss.tbl_rssRow
            row = ds.tbl_rss.Newtbl_rssRow()
            row.rss_name = "Domotix"
            row.rss_url = "http://www.home-forum.example/forum/rss.php"
            ds.tbl_rss.Rows.Add(row)
            ds.WriteXml(xml_path)
        End If

        h_streams = New Hashtable
    End Sub

    ''' <summary>
    ''' Redisplays the messages of the stream that raised the event when it is the one shown, or
    ''' when none is shown yet.
    ''' </summary>
    Private Sub handlers_new_msg(ByVal e_rss_num As String, ByVal e_feeds As DomotixTools.col_feed)
        ' e_rss_num is compared as a string with the number stored by show_rss_msg.
        If shown_rss_num = "" Or shown_rss_num = e_rss_num Then show_rss_msg(e_rss_num, Nothing)
    End Sub

    Private Sub create_rss_list()
        ' Items are added with False and pushed once through update_your_target at the end.
        list_flux.clear(Nothing, Nothing)

        For Each row As xsd_rss.tbl_rssRow In ds.tbl_rss.Rows
            Dim data As New cls_listview_data()
            data.add_info("list_item_name", row.rss_name)
            data.add_info("list_item_num", row.rss_num)
            data.add_info("list_item_url", row.rss_url)
            list_flux.add_item(data, False)

            If Not h_streams.ContainsKey(row.rss_num) Then
                ' Each new stream's new-item event is routed to handlers_new_msg.
                Dim stream As New cls_rss(row.rss_num, row.rss_url, 180)
                AddHandler stream.evt_new_item, AddressOf handlers_new_msg
                h_streams.Add(row.rss_num, stream)
            End If
        Next
        list_flux.update_your_target()
    End Sub

    Public Sub delete_rss(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Non-numeric parameters are ignored.
        If Not IsNumeric(e_param) Then Return
        Dim num As Integer = CInt(e_param)
        Dim row As xsd_rss.tbl_rssRow = ds.tbl_rss.FindByrss_num(num)
        ' Declining the confirmation leaves both the dataset and the file unchanged.
        If Not cls_binder.dialog_manager.show_yes_no("Souhaitez vous supprimer le flux " & row.rss_name & " ?") Then
            Return
        End If
        ds.tbl_rss.Rows.Remove(row)
        ' Commits the removal in the dataset before the file is rewritten and the list rebuilt.
        ds.AcceptChanges()
        ds.WriteXml(xml_path)
        create_rss_list()
    End Sub

    Public Sub add_rss(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim row As xsd_rss.tbl_rssRow
        row = ds.tbl_rss.Newtbl_rssRow()
        ' The row stays detached until Rows.Add, so an empty answer to either prompt discards it
        ' without touching the dataset.
        row.rss_name = cls_binder.dialog_manager.show_keyboard("Nom du flux:", "")
        If row.rss_name = "" Then Return
        row.rss_url = cls_binder.dialog_manager.show_keyboard("Url du flux:", "")
        If row.rss_url = "" Then Return
        ds.tbl_rss.Rows.Add(row)
        ds.AcceptChanges()
        ds.WriteXml(xml_path)
        create_rss_list()
    End Sub

    Public Sub edit_rss(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNumeric(e_param) Then Return
        Dim num As Integer = CInt(e_param)
        Dim row As xsd_rss.tbl_rssRow = ds.tbl_rss.FindByrss_num(num)
        ' The current values are offered as defaults, and an empty answer cancels before the row
        ' is changed.
        Dim name As String = cls_binder.dialog_manager.show_keyboard("Nom du flux:", row.rss_name)
        If name = "" Then Return
        Dim url As String = cls_binder.dialog_manager.show_keyboard("Url du flux:", row.rss_url)
        If url = "" Then Return
        row.rss_name = name
        row.rss_url = url
        ds.AcceptChanges()
        ds.WriteXml(xml_path)
        ' The old stream object is unhooked and dropped so create_rss_list builds a fresh one with
        ' the edited URL. Without this step the key would still be present, and the object built
        ' from the old URL would be kept.
        If h_streams.ContainsKey(row.rss_num) Then
            RemoveHandler CType(h_streams.Item(row.rss_num), cls_rss).evt_new_item, AddressOf handlers_new_msg
            h_streams.Item(row.rss_num) = Nothing
            h_streams.Remove(row.rss_num)
        End If
        create_rss_list()

    End Sub

    ''' <summary>
    ''' Records the requested number as the shown stream, then rebuilds list_messages from that
    ''' stream's current feeds. Text is normalised in place on the feed objects, so the cleanup
    ''' persists in the stream.
    ''' </summary>
    Private Sub show_rss_msg(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNumeric(e_param) Then Return
        list_messages.clear()
        Dim num As Integer = CInt(e_param)
        shown_rss_num = num.ToString
        If h_streams.ContainsKey(num) Then
            Dim stream As cls_rss = h_streams.Item(num)

            For index As Integer = 0 To stream.feeds.count - 1
                Dim msg As DomotixTools.cls_feed = stream.feeds.item(index)

                If Not IsNothing(msg.descriptin) Then
                    msg.descriptin = msg.descriptin.Replace(vbTab, " ")

                    ' Repeats until no pair remains. Four consecutive line feeds become two after
                    ' one pass and one after the next.
                    Do While msg.descriptin.IndexOf(vbLf & vbLf) > -1
                        msg.descriptin = msg.descriptin.Replace(vbLf & vbLf, vbLf)
                    Loop

                    ' CR LF CR LF contains no two adjacent line feeds, so it survives the loop
                    ' above and is collapsed here instead.
                    Do While msg.descriptin.IndexOf(vbCrLf & vbCrLf) > -1
                        msg.descriptin = msg.descriptin.Replace(vbCrLf & vbCrLf, vbCrLf)
                    Loop
                End If

                If Not IsNothing(msg.Comments) Then
                    msg.Comments = msg.Comments.Replace(vbTab, " ")

                    Do While msg.Comments.IndexOf(vbLf & vbLf) > -1
                        msg.Comments = msg.Comments.Replace(vbLf & vbLf, vbLf)
                    Loop

                    Do While msg.Comments.IndexOf(vbCrLf & vbCrLf) > -1
                        msg.Comments = msg.Comments.Replace(vbCrLf & vbCrLf, vbCrLf)
                    Loop
                End If

                If Not IsNothing(msg.Author) Then
                    ' Tabs are removed entirely from author and title, whereas description and
                    ' comments replace them with a space.
                    msg.Author = msg.Author.Replace(vbTab, "")
                End If

                If Not IsNothing(msg.title) Then
                    msg.title = msg.title.Replace(vbTab, "")
                End If

                Dim data As New cls_listview_data
                data.add_info("list_item_date", msg.pub_date)
                data.add_info("list_item_author", msg.Author)
                data.add_info("list_item_comments", msg.Comments)
                data.add_info("list_item_description", msg.descriptin)
                data.add_info("list_item_id", msg.id)
                data.add_info("list_item_title", msg.title)
                data.add_info("list_item_link", msg.link)
                list_messages.add_item(data, False)
            Next
        End If

        ' Pushed even when the number has no stream, which leaves the message list empty.
        list_messages.update_your_target()
    End Sub

    Public Sub search(ByVal e_param As Object, ByVal e_param2 As Object)
        ' An empty keyword cancels before any request is sent.
        Dim keyword As String = cls_binder.dialog_manager.show_keyboard("Recherche de flux", "")
        If keyword = "" Then Return

        search_keyword.value = keyword
        ' The wait dialog covers the blocking HTTP search and is closed only after the results are
        ' pushed.
        cls_binder.dialog_manager.show_wait("Recherche en cours...")
        Dim result As col_rss_stream = obj_search.search(keyword)
        ' Cleared even if the search returns nothing, so stale results never remain.
        list_search_results.clear()

        For Each stream As cls_rss_stream In result
            Dim data As New cls_listview_data()
            data.add_info("list_item_name", stream.name)
            data.add_info("list_item_description", stream.description)
            data.add_info("list_item_url", stream.url)
            list_search_results.add_item(data, False)
        Next

        list_search_results.update_your_target()
        cls_binder.dialog_manager.close_wait()
    End Sub

    Public Sub add_from_search(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim url As String = e_param.ToString
        ' e_param is the URL of a search result. Each result whose stored URL equals it adds a row
        ' under that result's name, persists the file, rebuilds the list and confirms to the user.
        For Each data As cls_listview_data In Me.list_search_results.value
            If data.t_info.Item("list_item_url").ToString = url Then
                Dim towrite As xsd_rss.tbl_rssRow = ds.tbl_rss.Newtbl_rssRow()
                towrite.rss_url = url
                towrite.rss_name = data.t_info.Item("list_item_name").ToString
                ds.tbl_rss.Rows.Add(towrite)
                ds.AcceptChanges()
                ds.WriteXml(xml_path)
                create_rss_list()
                cls_binder.dialog_manager.show_info("Le flux '" & towrite.rss_name & "' a bien été ajouté à votre liste")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saves the value as "True" or "False" text, which declare_properties reads back. The guard
    ''' skips saving while pref is not set.
    ''' </summary>
    Private Sub alert_on_new_rss_evt_value_has_changed() Handles alert_on_new_rss.evt_value_has_changed
        If Not IsNothing(pref) Then
            pref.set_param("alert_on_new_rss", IIf(alert_on_new_rss.value, "True", "False"))
            pref.save()
        End If
    End Sub
End Class
