''' <summary>
''' Module named binder_module that exposes the binder to the module system: three actions callable
''' through cls_binder.execute, a version property, a log property that mirrors the latest log text,
''' and start and stop events. The constructor registers the translation file when it exists and
''' subscribes to log changes. Those changes write into log_content, so declare_properties must have
''' created it first.
''' </summary>
Public Class cls_binder_module

  Inherits ZalviVo.DomotixModules.cls_module

  Public version As ZalviVo.DomotixProperties.cls_property_string
  Public log_content As ZalviVo.DomotixProperties.cls_property_string

  Public Sub New()
    MyBase.New("binder_module", "", "")
    Dim l_file_path As String = System.Windows.Forms.Application.StartupPath & "\translation_domotix.xml"
    If System.IO.File.Exists(l_file_path) Then
      DomotixTools.cls_translation.register_file("dmtx", l_file_path)
    End If

    AddHandler cls_log.evt_log_has_change, AddressOf handler_log_has_changes
  End Sub

  Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
    ' Each name is reachable as binder_module plus the name, e.g.
    ' execute("binder_module.stop_all", Nothing, Nothing).
    e_methods.add("create_catalog", AddressOf Me.create_catalog, "Créer le catalogues des méthodes & fonctions", "Aucun")
    e_methods.add("stop_all", AddressOf Me.stop_all, "Arreter toutes les lectures (audio & vidéo en cours", "Aucun")
    e_methods.add("load_module", AddressOf Me.load_module, "charge un module (si il existe et qu'il n'est pas chargé)", "nom du module")
  End Sub

  Sub create_catalog(ByVal e_param As Object, ByVal e_param2 As Object)
    ' Needs cls_binder.dialog_manager to be set; the wait message stays up while all three catalog
    ' files are written.
    ZalviVo.cls_binder.dialog_manager.show_wait(DomotixTools.cls_translation.get_translation("dmtx", "generating_catalog"))
    ZalviVo.cls_binder.create_catalog_files()
    ZalviVo.cls_binder.dialog_manager.close_wait()
  End Sub

  Sub stop_all(ByVal e_param As Object, ByVal e_param2 As Object)
    ZalviVo.cls_current_playing.stop_all("")
  End Sub

  Sub load_module(ByVal e_param As Object, ByVal e_param2 As Object)
    If Not IsNothing(e_param) Then
      Dim l_module_name As String = e_param.ToString
      If ZalviVo.cls_binder.h_modules.does_module_exist(l_module_name) Then
        Dim l_module As ZalviVo.DomotixModules.cls_module = ZalviVo.cls_binder.h_modules.get_item_by_name(l_module_name).objet
      End If
    End If
  End Sub

  Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
    version = New DomotixProperties.cls_property_string("version", Me.module_name)
    version.value = "2.8.2.3"
    e_properties.add(version)

    ' Named log, so controls bind to it as binder_module.log.
    log_content = New DomotixProperties.cls_property_string("log", Me.module_name)
    e_properties.add(log_content)
  End Sub

  Public Overrides Sub create_objects()
    MyBase.create_objects()
  End Sub

  Sub handler_log_has_changes(ByVal e_log As String)
    log_content.value = e_log
  End Sub

  Public Overrides Sub declare_events(ByRef e_events As DomotixEvent.col_event)
    ' The base events are declared first, then the two events with the codes dmtx_start and
    ' dmtx_stop.
    MyBase.declare_events(e_events)
    e_events.add(Me.module_name, "dmtx_start", "Démarrage de Domotix")
    e_events.add(Me.module_name, "dmtx_stop", "Fermeture de Domotix")
  End Sub
End Class
