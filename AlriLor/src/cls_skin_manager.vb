Imports ZalviVo
Imports ZalviVo.DomotixModules
Imports DomotixTools

''' <summary>
''' Module "skins": lists skin folders on disk, merges the online catalogue on a background thread,
''' and applies the chosen skin.
''' </summary>
Public Class cls_skin_manager
    Inherits cls_module

#Region "variables"

    Public skins As col_skin
    ''' <summary>
    ''' Shared, so every instance sees one active skin. It is Nothing until set_current_skin assigns
    ''' it.
    ''' </summary>
    Public Shared current_skin As cls_skin
    Public skins_folder As String
    Public Shared t_fonts As New Hashtable()
    Public Shared col_fonts As System.Drawing.Text.PrivateFontCollection

    Private thread_skin As Threading.Thread

#End Region

#Region "properties"

    Public list_skin As ZalviVo.DomotixProperties.cls_property_list
    Public current_skin_name As ZalviVo.DomotixProperties.cls_property_string
    Public current_skin_version As ZalviVo.DomotixProperties.cls_property_string
    Public new_skin_version_available As ZalviVo.DomotixProperties.cls_property_boolean

#End Region

#Region "events"
    Public Event evt_skin_has_changed()
#End Region

    Public Sub New(ByVal e_skin_directory As String)
        MyBase.New("skins", "", "")
        skins_folder = e_skin_directory

        skins = New col_skin

        ' fill_skin_list dereferences list_skin, so declare_properties must already have created
        ' it when this runs.
        load_skins()
        fill_skin_list()

        ' The catalogue fetch can be slow, so it runs on a low-priority background thread that
        ' cannot keep the process alive. The list is refilled when the fetch ends.
        thread_skin = New Threading.Thread(AddressOf get_internet_skins)
        thread_skin.Name = "thread_skins"
        thread_skin.IsBackground = True
        thread_skin.Priority = Threading.ThreadPriority.Lowest
        thread_skin.Start()
    End Sub

    ''' <summary>
    ''' Shows a message and returns Nothing when the XML cannot be loaded. Child element names match
    ''' case-insensitively, and unknown ones are ignored.
    ''' </summary>
    Private Function get_skin_information(ByVal e_skin_xml_path As String) As cls_skin
        Dim l_skin As New cls_skin
        Dim doc As New Xml.XmlDocument

        Try
            doc.Load(e_skin_xml_path)
        Catch ex As Exception
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("presentation", "error_while_reading_skin_file"))
            Return Nothing
        End Try
        l_skin.path = e_skin_xml_path.Substring(0, e_skin_xml_path.LastIndexOf("\")) + "\"
        For Each l_node As Xml.XmlNode In doc.DocumentElement.ChildNodes
            Select Case l_node.Name.ToLower
                Case "name"
                    l_skin.name = l_node.Attributes("value").Value
                Case "author"
                    l_skin.author = l_node.Attributes("value").Value
                Case "screenshot"
                    l_skin.screenshot = cls_image.load_image(l_skin.path & "\" & l_node.Attributes("img").Value, True)
                Case "version"
                    l_skin.version = l_node.Attributes("value").Value
            End Select
        Next
        doc = Nothing
        Return l_skin
    End Function

    ''' <summary>
    ''' Appends every subfolder that holds a skin_info.xml. Folders without one, or with an
    ''' unreadable file, are skipped. Nothing is cleared first, so a second call adds duplicates.
    ''' </summary>
    Public Sub load_skins()
        For Each l_folder As String In IO.Directory.GetDirectories(skins_folder)
            If IO.File.Exists(l_folder & "\skin_info.xml") = True Then
                Dim l_new_skin = get_skin_information(l_folder & "\skin_info.xml")
                If IsNothing(l_new_skin) = False Then
                    skins.add(l_new_skin)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs on the background thread. If the catalogue cannot be fetched, it logs and returns with
    ''' skins untouched.
    ''' </summary>
    Public Sub load_skins_from_internet()
        cls_log.log(cls_log.enum_log_criticity.debug, "Recherche des skins dispo sur Intenret")
        Dim ws As New ws_skin.ws_skin
        ws.Proxy = System.Net.WebProxy.GetDefaultProxy
        ws.Proxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials


        Dim l_list() As ws_skin.cls_skin
        Try
            l_list = ws.get_list
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible d'obtenir la liste des skins du serveur: " & ex.Message)
            Return
        End Try
        For Each l_internet_skin As ws_skin.cls_skin In l_list
            Dim l_existing_skin = skins.get_item_by_name(l_internet_skin.name)
            ' For a known skin, only an older local version is marked for update. The shared flag
            ' is raised only for the skin in use; before the start has chosen one, set_current_skin
            ' raises it from the mark.
            If IsNothing(l_existing_skin) = False Then
                If l_existing_skin.version < l_internet_skin.version Then
                    l_existing_skin.newer_version_available = True
                    l_existing_skin.zip_url = l_internet_skin.zip_url
                    If Not IsNothing(current_skin) AndAlso l_existing_skin.name = current_skin.name Then
                        new_skin_version_available.value = True
                    End If
                End If
            Else
                ' A catalogue-only skin is kept as not installed with an empty path; its zip_url
                ' is kept for a later install.
                Dim local_skin As New cls_skin
                local_skin.author = l_internet_skin.author
                local_skin.is_installed = False
                local_skin.name = l_internet_skin.name
                local_skin.newer_version_available = True
                local_skin.path = ""
                local_skin.screenshot = cls_http.instance.get_picture(l_internet_skin.img_url, False)
                local_skin.version = l_internet_skin.version
                local_skin.zip_url = l_internet_skin.zip_url
                skins.add(local_skin)
            End If
        Next
        cls_log.log(cls_log.enum_log_criticity.debug, "Recherche de skins terminée")
    End Sub

    ''' <summary>
    ''' The name must exist in skins, because current_skin is used right after the lookup. Handlers
    ''' of evt_skin_has_changed run before the new skin's fonts, templates and translations load.
    ''' </summary>
    Public Sub set_current_skin(ByVal e_skin_name As String, Optional ByVal e_load_fonts As Boolean = True)
        current_skin = skins.get_item_by_name(e_skin_name)
        current_skin_name.value = e_skin_name
        current_skin_version.value = current_skin.version
        ' Only ever set to True here. An earlier True stays even when the newly chosen skin is up
        ' to date.
        If current_skin.newer_version_available = True Then
            new_skin_version_available.value = True
        End If
        RaiseEvent evt_skin_has_changed()
        If e_load_fonts = True Then
            current_skin.load_skin_fonts(col_fonts, t_fonts, System.Windows.Forms.Application.StartupPath + "\fonts\")
        End If

        current_skin.load_templates()

        'translations
        Dim l_file As String = current_skin.path & "translation_skin.xml"
        ' The translation file is optional; a skin without one registers nothing.
        If IO.File.Exists(l_file) = True Then
            cls_translation.register_file("skin", l_file)
        End If
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        e_methods.add("select_skin", AddressOf select_skin, "sélectionner une skin", "nom du skin à appliquer")
    End Sub

    ''' <summary>
    ''' A missing skin shows a message and stops. A skin that is not installed asks first; a refusal
    ''' or a failed install stops. An installed but outdated skin is reinstalled without asking.
    ''' Only after that is it applied and the application restarted.
    ''' </summary>
    Public Sub select_skin(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_skin As cls_skin = skins.get_item_by_name(e_param.ToString)
        If IsNothing(l_skin) Then
            cls_binder.dialog_manager.show_info("Impossible de trouver le skin " & e_param.ToString)
            Return
        Else
            If l_skin.is_installed = False Then
                If cls_binder.dialog_manager.show_yes_no("Le skin " & l_skin.name & " n'est pas installé, souhaitez vous le télécharger ?") Then
                    If l_skin.install(skins_folder) = False Then
                        Return
                    End If
                Else
                    Return
                End If
            Else
                If l_skin.newer_version_available = True Then
                    If l_skin.install(skins_folder) = False Then
                        Return
                    End If
                End If
            End If
        End If
        cls_view_state.clear_viewstate()
        ' Passes False, so fonts are not loaded on this path; templates and translations still
        ' are.
        Me.set_current_skin(e_param.ToString, False)
        cls_binder.execute("navigator.restart_domotix", "", Nothing)
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        list_skin = New ZalviVo.DomotixProperties.cls_property_list("list_skin", Me.module_name)
        e_properties.add(list_skin)

        current_skin_name = New ZalviVo.DomotixProperties.cls_property_string("current_skin_name", Me.module_name)
        e_properties.add(current_skin_name)

        current_skin_version = New ZalviVo.DomotixProperties.cls_property_string("current_skin_version", Me.module_name)
        e_properties.add(current_skin_version)

        new_skin_version_available = New ZalviVo.DomotixProperties.cls_property_boolean("new_skin_version_available", Me.module_name)
        e_properties.add(new_skin_version_available)
    End Sub


    ''' <summary>
    ''' Rebuilds the list from scratch. Booleans go out as "1" or "0" strings.
    ''' </summary>
    Private Sub fill_skin_list()
        list_skin.value.Clear()
        For Each l_skin As cls_skin In skins
            Dim l_lvd As New ZalviVo.DomotixProperties.cls_listview_data
            l_lvd.add_info("list_item_name", l_skin.name)
            l_lvd.add_info("list_item_author", l_skin.author)
            l_lvd.add_info("list_item_image", l_skin.screenshot)
            l_lvd.add_info("list_item_version", l_skin.version)
            l_lvd.add_info("list_item_is_installed", IIf(l_skin.is_installed = True, "1", "0"))
            l_lvd.add_info("list_item_newer_version_available", IIf(l_skin.newer_version_available = True, "1", "0"))
            list_skin.add_item(l_lvd, True)
        Next
    End Sub

    ''' <summary>
    ''' Thread entry point. The list is refilled only after the merge, so new and outdated skins
    ''' appear together.
    ''' </summary>
    Public Sub get_internet_skins()
        load_skins_from_internet()
        Me.fill_skin_list()
    End Sub
End Class
