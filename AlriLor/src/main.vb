Imports System.Threading.Thread
Imports ZalviVo
Imports DomotixTools
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixOsLink
Module main
    Private main_form As frm_main
    Private t As Threading.Thread
    Public obj_param As cls_parameter
    Private WithEvents obj_skins As cls_skin_manager
    Private obj_dialog As cls_dialog

    <STAThread()> _
    Public Sub Main(ByVal CmdArgs() As String)
        ' Logging must start first because every later step logs. On failure the program stops
        ' before showing anything.
        If Not cls_log.init_log() Then
            MsgBox("Impossible d'initialiser les logs")
            Exit Sub
        End If
        cls_log.log(cls_log.enum_log_criticity.info, "Démarrage de Domotix")
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Ouverture de l'ecran de splash screen
        Dim v_splash As New frm_splash()
        v_splash.Show()
        ' No message loop runs yet, so this lets the splash paint before the long licence check
        ' and module loading.
        Application.DoEvents()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Verification de la licence
        cls_log.log(cls_log.enum_log_criticity.info, "Vérification de la licence")
        If Not cls_authentication.is_authenticated() Then
            ' Pas licencié
            MsgBox("Votre informations de licence sont erronées ou votre licence est désactivée")
            Exit Sub
        End If
        ' The form must exist before load_modules, which hands it to the navigator, the window
        ' module and the dialogs.
        main_form = New frm_main
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Chargement des modules et observes
        Try
            load_modules()
        Catch ex As Exception
            MsgBox("Erreur lors du chargement initial des modules: " & ex.Message _
             & vbCrLf & ex.StackTrace)
            Exit Sub
        End Try
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' LOG
        Try
            ' A failure here is only logged and does not stop start-up.
            cls_binder.log_connexion()
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors du log de la connexion")
        End Try
        v_splash.Close()
        Try
            obj_param.set_main_form_position(main_form)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' MainForm
            cls_log.log(cls_log.enum_log_criticity.info, "Affichage de la fenetre principale")
            ' Relies on "binder_module" having been registered in load_modules. ShowDialog below
            ' blocks until the main window closes.
            cls_binder.h_modules.get_item_by_name("binder_module").objet.raise_event("dmtx_start", "")
            main_form.BringToFront()
            main_form.ShowDialog()
            obj_param.store_form_position(main_form)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, _
            "=================================================================================" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & _
            "=================================================================================")
            ' dialog_manager is set in load_modules, so a wait dialog can be closed here after any
            ' error in the main window.
            cls_binder.dialog_manager.close_wait()
        End Try

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim v_end As New AlriLor.frm_end
        ' Shutdown runs whether the main window ended normally or with an error.
        Try
            v_end.Show()
            obj_dialog.Dispose()
            main_form.stop_draw()
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Déchargement de tout
            Application.DoEvents()
            cls_log.log(cls_log.enum_log_criticity.info, "Début de déchargement des modules")
            ' Modules are finalized before the connection is unlogged.
            cls_binder.finalize_all_modules()
            cls_binder.unlog_connexion()
            cls_log.log(cls_log.enum_log_criticity.info, "Fin de déchargement des modules")
            cls_taskbar.show_taskbar()

            GC.Collect()
            cls_log.log(cls_log.enum_log_criticity.info, "== FIN ==")
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur tout à la fin: " & ex.Message)
        End Try
        ' Kept outside the Try so the log is always closed, after the last message is written.
        cls_log.finalize_log()
        v_end.Close()
    End Sub

    ''' <summary>
    ''' Order matters: tools and translations first, then plugins, then built-in modules. Parameters
    ''' are applied before the skin is chosen, and screens load from that skin before events and the
    ''' home screen.
    ''' </summary>
    Private Sub load_modules()
        cls_log.log(cls_log.enum_log_criticity.info, "Initialisation des domotix tools")
        cls_init_tools.init_tools()
        cls_navigator.main_form = main_form
        Dim v_file As String
        v_file = Application.StartupPath & "\translation_presentation.xml"
        cls_translation.register_file("presentation", v_file)
        cls_log.log(cls_log.enum_log_criticity.info, "Discover des plugins")
        cls_binder.discover_modules(Application.StartupPath & "\plugins")
        cls_log.log(cls_log.enum_log_criticity.info, "Chargement des modules spécifiques")
        obj_skins = New cls_skin_manager(Application.StartupPath & "\skin")
        ' Must exist before set_current_skin, because the skin-changed handler writes into it.
        obj_param = New cls_parameter
        cls_binder.add_module("navigator", GetType(AlriLor.cls_navigator), New AlriLor.cls_navigator, True)
        cls_binder.add_module("window", GetType(AlriLor.cls_window_module), New AlriLor.cls_window_module(main_form), True)
        cls_binder.add_module("parameter", GetType(AlriLor.cls_parameter), obj_param, True)
        cls_binder.add_module("skins", GetType(AlriLor.cls_skin_manager), obj_skins, True)

        '''''''''''''''''''''''''''''''''''''''''''''
        cls_binder.add_module("binder_module", GetType(ZalviVo.cls_binder_module), New ZalviVo.cls_binder_module, True)
        cls_binder.add_module("current_playing", GetType(ZalviVo.cls_current_playing), New ZalviVo.cls_current_playing, True)
        cls_binder.add_module("domotix_computer", GetType(domotix_computer), New domotix_computer, True)
        cls_binder.add_module("shortcut", GetType(AlriLor.cls_send_shortcut), New AlriLor.cls_send_shortcut(), True)
        ' End
        '''''''''''''''''''''''''''''''''''''''''''''
        cls_binder.add_module("communication_module", GetType(communication_module), communication_module.instance, True)
        cls_log.log(cls_log.enum_log_criticity.info, "Application des parametres")
        apply_parameters()
        cls_log.log(cls_log.enum_log_criticity.info, "Déclaration des dialogues")
        obj_dialog = New AlriLor.cls_dialog(main_form)
        obj_dialog.declare_dialogs()

        ' Main's error handler calls close_wait through this reference.
        cls_binder.dialog_manager = obj_dialog
        cls_log.log(cls_log.enum_log_criticity.info, "Chargement du viewstate")
        cls_view_state.init(Application.StartupPath & "\pref\")
        cls_log.log(cls_log.enum_log_criticity.info, "Chargement du skin")
        obj_skins.set_current_skin(obj_param.current_skin.value, True)
        AlriLor.cls_navigator.load_all_screens(AlriLor.cls_skin_manager.current_skin.path)
        cls_log.log(cls_log.enum_log_criticity.info, "Chargement des evenements")
        ' The skin path is concatenated directly with the file name, so it must end with a
        ' separator.
        AlriLor.cls_navigator.load_events_file(AlriLor.cls_skin_manager.current_skin.path & "events.xml")

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        cls_mouse.start_mouse_hiding_on_idle()
        ' "home_menu" must be among the screens just loaded from the skin.
        AlriLor.cls_navigator.activate_screen("home_menu")
    End Sub

    Private Sub apply_parameters()
        If obj_param.is_launch_high_priority.value Then
            Dim p As Process = Process.GetCurrentProcess
            p.PriorityClass = ProcessPriorityClass.High
        End If
        ZalviVo.cls_control.select_remote(obj_param.current_remote.value)
    End Sub

    ''' <summary>
    ''' Keeps the stored skin parameter in step with every skin change, including the one made at
    ''' start-up.
    ''' </summary>
    Private Sub obj_skins_evt_skin_has_changed() Handles obj_skins.evt_skin_has_changed
        obj_param.current_skin.value = cls_skin_manager.current_skin.name
    End Sub

End Module
