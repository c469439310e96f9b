' Checks a SOAP update service for newer stable or beta releases and installs one by downloading
' it, unzipping it into an update folder under the startup path, and launching a separate updater.
' check_update runs get_updates on a background thread. That thread fills update_available,
' update_version and update_description and keeps the chosen release in v_main. update depends on
' an earlier check having set both. The two enable flags are loaded from preferences in
' declare_properties and written back whenever either property changes.
Imports System.Windows.Forms
Imports ZalviVo
Imports ZalviVo.DomotixProperties

Public Class domotix_update
    Inherits DomotixModules.cls_module

    ''' <summary>
    ''' WithEvents lets the Handles clauses at the end of the class save each change of these flags
    ''' to preferences.
    ''' </summary>
    Private WithEvents enable_stable_update As cls_property_boolean
    Private WithEvents enable_beta_update As cls_property_boolean
    Private update_available As cls_property_boolean
    Private update_version As cls_property_string
    Private update_description As cls_property_string

    ''' <summary>
    ''' Release chosen by the last successful get_updates; update reads its zip_url for the
    ''' download.
    ''' </summary>
    Private v_main As ws_update.cls_version_info

    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("domotix_update", e_module_directory, e_pref_directory)
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        ' Besides its own two actions, the module lets each boolean flag property add its own
        ' methods to the collection.
        e_methods.add("update", AddressOf update, "Lance la mise a jour", "")
        e_methods.add("check_update", AddressOf check_update, "Verfiie si il y a des maj", "")
        enable_beta_update.declare_methods(e_methods)
        enable_stable_update.declare_methods(e_methods)
    End Sub

    ''' <summary>
    ''' Returns at once, and results appear only in the module properties once the thread ends. The
    ''' thread is a background thread, so it does not keep the process alive, and it runs at
    ''' below-normal priority.
    ''' </summary>
    Public Sub check_update(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim th As New System.Threading.Thread(AddressOf get_updates)
        th.Name = "thread_recherche_maj"
        th.IsBackground = True
        th.Priority = Threading.ThreadPriority.BelowNormal
        th.Start()
    End Sub

    ''' <summary>
    ''' Does nothing unless a previous check set update_available.
    ''' </summary>
    Public Sub update(ByVal e_param As Object, ByVal e_param2 As Object)
        If update_available.value Then
            cls_binder.dialog_manager.show_wait("Copie du programme de mise à jour...")
            ' The update folder is deleted and recreated on each run, so files left from an
            ' earlier attempt are not mixed with the new download.
            Dim str_update_folder As String = Application.StartupPath + "\update\"
            Try
                If System.IO.Directory.Exists(str_update_folder) Then
                    System.IO.Directory.Delete(str_update_folder, True)
                End If
                System.IO.Directory.CreateDirectory(str_update_folder)
            Catch ex As Exception
                cls_binder.dialog_manager.close_wait()
                cls_binder.dialog_manager.show_info("Impossible de créer le répertoire pour les maj : " + ex.Message)
                Return
            End Try
            ' The updater executable is copied into the update folder and is later launched from
            ' that copy.
            System.IO.File.Copy(Application.StartupPath + "\DomotixUpdator.exe", str_update_folder + "DomotixUpdator.exe")

            cls_binder.dialog_manager.show_wait("Téléchargement de la nouvelle version...")
            Dim str_zip As String = str_update_folder + "maj.zip"
            Try
                ' A False return is turned into an exception, so a failed download and a thrown
                ' error end with the same message.
                If Not DomotixTools.cls_http.instance.download_file(v_main.zip_url, str_zip) Then
                    Throw New Exception
                End If
            Catch ex As Exception
                cls_binder.dialog_manager.close_wait()
                cls_binder.dialog_manager.show_info("Impossible de télécharger les fichiers pour la mise à jour !")
                Return
            End Try

            cls_binder.dialog_manager.show_wait("Extraction des fichiers de la nouvelle version...")
            Dim str_folder As String = str_update_folder + "files\"
            If Not System.IO.Directory.Exists(str_folder) Then
                System.IO.Directory.CreateDirectory(str_folder)
            End If
            ' unzip reports failure by returning False rather than throwing.
            If Not DomotixTools.cls_zip.unzip(str_zip, str_folder) Then
                cls_binder.dialog_manager.close_wait()
                cls_binder.dialog_manager.show_info("Impossible d'extraire les fichires pour la mise à jour")
                Return
            End If

            cls_binder.dialog_manager.close_wait()
            ' The path is wrapped in double quotes so that spaces in the startup path do not split
            ' the command. Shell starts the updater without waiting, then the application is asked
            ' to quit through the navigator module.
            Dim str_command As String = """" + str_update_folder + "DomotixUpdator.exe"""
            Shell(str_command, AppWinStyle.MinimizedFocus)
            cls_binder.execute("navigator.quit_domotix", "", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Creates the five properties, then load_pref sets the two flags from stored preferences; that
    ''' call needs the flag objects created just above.
    ''' </summary>
    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        enable_beta_update = New cls_property_boolean("enable_beta_update", MyBase.module_name)
        e_properties.add(enable_beta_update)
        enable_stable_update = New cls_property_boolean("enable_stable_update", MyBase.module_name)
        e_properties.add(enable_stable_update)
        update_available = New cls_property_boolean("update_available", MyBase.module_name)
        e_properties.add(update_available)
        update_description = New cls_property_string("update_description", MyBase.module_name)
        e_properties.add(update_description)
        update_version = New cls_property_string("update_version", MyBase.module_name)
        e_properties.add(update_version)
        load_pref()
    End Sub

    Public Overrides Sub create_objects()
        MyBase.create_objects()
        ' Defaults: stable updates on, beta off, backup copy on. add_parameter takes the stored
        ' value as text.
        pref.add_parameter("enable_stable_update", "True", DomotixTools.cls_pref.enum_parameter_type.[boolean], "Activer les maj stables", "", False, "", "Tous")
        pref.add_parameter("enable_beta_update", "False", DomotixTools.cls_pref.enum_parameter_type.[boolean], "Activer les maj béta", "", False, "", "Tous")
        pref.add_parameter("create_backup_copy", "True", DomotixTools.cls_pref.enum_parameter_type.[boolean], "Créer une copie de sauvegarde lors de la mise à jour", "", False, "", "Tous")
        pref.save()
    End Sub

    ''' <summary>
    ''' Runs on the check thread. The service call goes through the system default proxy, using the
    ''' current user's network credentials.
    ''' </summary>
    Private Sub get_updates()
        cls_log.log(cls_log.enum_log_criticity.info, "Recherche des maj")
        Dim ws As New ws_update.ws_update
        ws.Proxy = System.Net.WebProxy.GetDefaultProxy()
        ws.Proxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials

        'on récupère la version actuelle du binder
        Dim str_version As String = CType(cls_binder.get_property("binder_module", "version"), cls_property_string).value
        ' The result properties are cleared before the query, so a failed query leaves them
        ' showing no update.
        update_available.value = False
        update_description.value = ""
        update_version.value = ""

        Dim v_beta As ws_update.cls_version_info
        Dim v_stable As ws_update.cls_version_info
        Try
            ' Only enabled channels are queried, and a disabled one leaves its variable Nothing.
            ' An exception from either call logs the error and ends the check.
            If enable_beta_update.value Then
                v_beta = ws.get_version("beta")
            End If
            If enable_stable_update.value Then
                v_stable = ws.get_version("stable")
            End If
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérer les maj: " + ex.Message)
            Return
        End Try

        ' When only one channel returned data, that one is chosen. When both did, the higher
        ' version wins and a tie goes to beta: stable 1.2.0 against beta 1.3.0 selects beta.
        If IsNothing(v_beta) And Not IsNothing(v_stable) Then
            v_main = v_stable
        End If
        If IsNothing(v_stable) And Not IsNothing(v_beta) Then
            v_main = v_beta
        End If
        If Not IsNothing(v_stable) And Not IsNothing(v_beta) Then
            If (New Version(v_stable.version) > New Version(v_beta.version)) Then
                v_main = v_stable
            Else
                v_main = v_beta
            End If
        End If


        If Not IsNothing(v_main) Then
            ' Version compares component by component as numbers, so 1.10 counts as newer than
            ' 1.9; update_version shows the version followed by the release type in parentheses.
            If New Version(v_main.version) > New Version(str_version) Then
                update_available.value = True
                update_description.value = v_main.description
                update_version.value = v_main.version + " (" + v_main.type + ")"
            End If
        End If
    End Sub

    Private Sub load_pref()
        ' A flag is on only when the stored text is exactly True, which matches what
        ' Boolean.ToString writes back.
        enable_beta_update.value = (pref.get_param("enable_beta_update") = "True")
        enable_stable_update.value = (pref.get_param("enable_stable_update") = "True")
    End Sub

    Private Sub save_pref()
        pref.set_param("enable_stable_update", enable_stable_update.value.ToString())
        pref.set_param("enable_beta_update", enable_beta_update.value.ToString())
        pref.save()
    End Sub

    ''' <summary>
    ''' Each change is written and saved at once, so the choice lasts across restarts.
    ''' </summary>
    Private Sub enable_beta_update_evt_value_has_changed() Handles enable_beta_update.evt_value_has_changed
        pref.set_param("enable_beta_update", enable_beta_update.value.ToString())
        pref.save()
    End Sub

    Private Sub enable_stable_update_evt_value_has_changed() Handles enable_stable_update.evt_value_has_changed
        pref.set_param("enable_stable_update", enable_stable_update.value.ToString())
        pref.save()
    End Sub

End Class
