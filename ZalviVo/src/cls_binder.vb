''' <summary>
''' Central shared registry that holds every module referer in h_modules and routes work to modules
''' by dotted names of the form module.member. Modules enter it through discover_modules, which
''' scans DLLs by reflection, or through add_module. bind_property_to_src and execute split a name
''' at its first dot, look up the module and hand the rest of the name to it. raise_event fans
''' events out to listeners and loaded modules, the catalog methods write every module's properties,
''' methods and events to XML beside the executable, and the last region serves shutdown.
''' </summary>
Public Class cls_binder

  ''' <summary>
  ''' Shared dialog service used by callers such as the binder module to show a wait message;
  ''' nothing here assigns it, so it must be set before those callers run.
  ''' </summary>
  Public Shared dialog_manager As ZalviVo.i_dialog

  Public Shared Event evt_event_raised(ByVal e_event As ZalviVo.DomotixEvent.cls_event, ByVal e_param As Object)
  ''' <summary>
  ''' Notification order is fixed: evt_event_raised handlers first, then each loaded module in its
  ''' h_modules order, with unloaded modules skipped; no Try is used, so an exception from one
  ''' module stops the rest.
  ''' </summary>
  Public Shared Sub raise_event(ByVal e_event As ZalviVo.DomotixEvent.cls_event, ByVal e_param As Object)

    RaiseEvent evt_event_raised(e_event, e_param)

    For Each l_module As ZalviVo.DomotixModules.cls_module_referer In h_modules
      If l_module.is_loaded Then
        l_module.objet.on_event_raised(e_event, e_param)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Single shared registry of module referers; every lookup by name goes through it, and an entry
  ''' may exist with no object.
  ''' </summary>
  Public Shared h_modules As New DomotixModules.col_module_referer

  ''' <summary>
  ''' Resolves a property in two lookups, module by name and then property by name, with no
  ''' existence check; log_connexion calls it inside a Try, so a failed lookup there only cuts the
  ''' info string short.
  ''' </summary>
  Public Shared Function get_property(ByVal e_module_name As String, ByVal e_property_name As String) As ZalviVo.DomotixProperties.cls_property
    Dim l_module As ZalviVo.DomotixModules.cls_module = h_modules.get_item_by_name(e_module_name).objet
    Dim l_prop As ZalviVo.DomotixProperties.cls_property = l_module.properties.get_item_from_name(e_property_name)
    Return l_prop
  End Function

  ''' <summary>
  ''' Binds each source name the control lists, in order and with no extra parameter, through
  ''' bind_property_to_src.
  ''' </summary>
  Public Shared Sub bind_control_to_src(ByRef e_ctrl As ZalviVo.i_bindable_target)
    For l_index As Integer = 0 To e_ctrl.h_sources.Count - 1
      Dim l_property As String = e_ctrl.h_sources(l_index).name
      bind_property_to_src(l_property, e_ctrl, Nothing)
    Next
  End Sub
  ''' <summary>
  ''' Splits e_property at its first dot into module and property and picks one route: "server" goes
  ''' to the communication module, a known module registers e_target as a handler of that property,
  ''' and anything else is dropped. For example, "player.volume" reaches module player with property
  ''' volume.
  ''' </summary>
  Public Shared Sub bind_property_to_src(ByVal e_property As String, ByRef e_target As ZalviVo.i_bindable_target, Optional ByVal e_param As DomotixTools.col_sh_data = Nothing)

    Dim l_status As Boolean = True
    Dim l_module_name As String = e_property
    Dim l_property_name As String = e_property

    ' A dot at index 0, as in ".volume", counts as no dot, since IndexOf must be greater than
    ' zero.
    If l_module_name.IndexOf(".") > 0 Then
      l_module_name = l_module_name.Substring(0, l_module_name.IndexOf("."))
      l_property_name = l_property_name.Substring(l_property_name.IndexOf(".") + 1)
    Else
      ' Names without a dot are never bound; only those not starting with list_item_ and not equal
      ' to value are logged, so "value" and "list_item_3" are skipped quietly.
      If Not l_module_name.ToLower.StartsWith("list_item_") And Not l_module_name = "value" Then
        cls_log.log(ZalviVo.cls_log.enum_log_criticity.info, "La source " & e_property & " du control pour le module (" & l_module_name & ") est incorrecte")
      End If
      l_status = False
    End If

    ' A dotted name whose module part is list_item or screen, in any case, is also dropped,
    ' without a log.
    If l_module_name.ToLower = "list_item" Or l_module_name.ToLower = "screen" Then
      l_status = False
    End If

    ' The check ignores case, so "Server.status" routes here too; clearing l_status skips the
    ' module lookup below.
    If l_status And l_module_name.ToLower = "server" Then
      communication_module.instance.add_server_property_handler(l_property_name, e_target)
      l_status = False
    End If

    ' An unknown module is logged and dropped rather than raising an error.
    If l_status And Not h_modules.does_module_exist(l_module_name) Then
      cls_log.log(ZalviVo.cls_log.enum_log_criticity.info, "Impossible de binder le control avec la source " & e_property)
      l_status = False
    End If


    If l_status Then
      Dim l_module As ZalviVo.DomotixModules.cls_module = h_modules.get_item_by_name(l_module_name).objet
      ' Only the part after the first dot is passed, so "a.b.c" binds property "b.c" of module a.
      l_module.add_property_handler(l_property_name, e_target, e_param)
    End If

  End Sub

  ''' <summary>
  ''' Registers under e_name only if that name is free; a repeated name is ignored, so the first
  ''' registration wins.
  ''' </summary>
  Public Shared Sub add_module(ByVal e_name As String, ByVal e_type As System.Type, ByRef e_module As ZalviVo.DomotixModules.cls_module, Optional ByVal e_is_loaded As Boolean = False)
    If Not h_modules.does_module_exist(e_name) Then
      Dim l_module As New ZalviVo.DomotixModules.cls_module_referer
      l_module.name = e_name
      l_module.module_class = e_type
      l_module.objet = e_module
      l_module.is_loaded = e_is_loaded

      h_modules.add(l_module)
    End If
  End Sub

  ''' <summary>
  ''' Runs an action named module.action; for example, "player.play" calls execute("play", e_param,
  ''' e_param2) on module player. A null or empty name returns silently, and a name without a dot or
  ''' with an unknown module is logged and ignored. An exception thrown by the action is caught and
  ''' logged with its stack trace, so callers never see it.
  ''' </summary>
  Public Shared Sub execute(ByVal e_action_name As String, ByVal e_param As Object, ByVal e_param2 As Object)

    If Not IsNothing(e_action_name) Then

      '-- Longueur
      If e_action_name.Length = 0 Then
        Return
      End If

      '-- On récupère le nom du module
      Dim l_module_name As String = e_action_name
      Dim l_action_name As String = e_action_name
      If e_action_name.IndexOf(".") > 0 Then
        l_module_name = l_module_name.Substring(0, l_module_name.IndexOf("."))
        l_action_name = l_action_name.Substring(l_action_name.IndexOf(".") + 1)
      Else
        cls_log.log(cls_log.enum_log_criticity.info, "Impossible d'executer l'action " & e_action_name)
        Return
      End If

      '-- On vérifie que le module est connu
      If Not h_modules.does_module_exist(l_module_name) Then
        cls_log.log(cls_log.enum_log_criticity.error, "Impossible de trouver le module " & l_module_name)
        Return
      End If

      '-- On instancie le module
      Dim l_module As ZalviVo.DomotixModules.cls_module = h_modules.get_item_by_name(l_module_name).objet
      If Not IsNothing(l_module) Then
        Try
          l_module.execute(l_action_name, e_param, e_param2)
        Catch ex As Exception
          cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Une erreur est survenue lors de l'execution de la méthode " & e_action_name & ":" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
      Else
        cls_log.log(cls_log.enum_log_criticity.error, "Impossible d'instancier l'objet " & l_module_name)
      End If
    End If
  End Sub

#Region "creation des catalogues"

  ''' <summary>
  ''' Scans e_directory and its subdirectories recursively for DLLs and registers each concrete type
  ''' whose direct base type is named cls_module or cls_module_player. A type deriving through
  ''' another intermediate class is not found. Each referer takes the type's name, the directory of
  ''' the DLL and a preference folder under pref in the startup path; no module object is created
  ''' here.
  ''' </summary>
  Public Shared Sub discover_modules(ByVal e_directory As String)

    '-- Load all dll files
    For Each l_file As String In System.IO.Directory.GetFiles(e_directory, "*.dll")
      ' A file that cannot be loaded, or whose types cannot be read, is skipped silently and the
      ' scan continues.
      Try
        Dim l_assembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(l_file)
        For Each l_type As System.Type In l_assembly.GetTypes()
          If Not IsNothing(l_type.BaseType) AndAlso Not l_type.IsAbstract AndAlso (l_type.BaseType.Name = "cls_module" Or l_type.BaseType.Name = "cls_module_player") Then
            Dim l_module_referer As New DomotixModules.cls_module_referer
            l_module_referer.name = l_type.Name
            l_module_referer.module_class = l_type
            l_module_referer.module_directory = e_directory & "\"
            l_module_referer.pref_directory = System.Windows.Forms.Application.StartupPath & "\pref\" & l_module_referer.name & "\"
            h_modules.add(l_module_referer)
          End If
        Next
      Catch ex As Exception

      End Try
    Next

    ' Subdirectories are scanned after the files of the current directory, depth first.
    For Each l_dir As String In System.IO.Directory.GetDirectories(e_directory)
      discover_modules(l_dir)
    Next
  End Sub

  ''' <summary>
  ''' Reads the name of each module not marked loaded and logs any error this raises, then writes
  ''' the three catalog files beside the executable.
  ''' </summary>
  Public Shared Sub create_catalog_files()

    For Each l_module As ZalviVo.DomotixModules.cls_module_referer In h_modules
      If Not l_module.is_loaded Then
        Try
          Dim l_module_name As String = l_module.objet.module_name
        Catch ex As Exception
          cls_log.log(cls_log.enum_log_criticity.error, ex.Message)
        End Try
      End If
    Next

    create_properties_file(System.Windows.Forms.Application.StartupPath & "\domotix_properties.xml")
    create_methods_file(System.Windows.Forms.Application.StartupPath & "\domotix_methods.xml")
    create_events_file(System.Windows.Forms.Application.StartupPath & "\domotix_events.xml")

  End Sub

  ''' <summary>
  ''' Writes one row per property of each module that has an object and a property list, plus one
  ''' row per direct child of a container property; the inner loop does not recurse, so a container
  ''' nested in a container adds its own row but not rows for its children.
  ''' </summary>
  Public Shared Sub create_properties_file(ByVal e_file_path As String)
    '-- Properties
    Dim ds As New ds_domotix_property

    For Each l_module As ZalviVo.DomotixModules.cls_module_referer In h_modules
      If Not IsNothing(l_module.objet) AndAlso Not IsNothing(l_module.objet.properties) Then
        For Each l_prop As ZalviVo.DomotixProperties.cls_property In l_module.objet.properties
          Dim dr_property As ds_domotix_property.tbl_domotix_propertiesRow = ds.tbl_domotix_properties.Newtbl_domotix_propertiesRow
          ' The module name comes from the property itself, not from the referer.
          dr_property.prop_module_name = l_prop.module_name
          dr_property.prop_name = l_prop.name
          ' Only hashtable properties fill prop_keys.
          If TypeOf (l_prop) Is ZalviVo.DomotixProperties.cls_property_hashtable Then
            dr_property.prop_keys = CType(l_prop, ZalviVo.DomotixProperties.cls_property_hashtable).keys
          End If
          ds.tbl_domotix_properties.Rows.Add(dr_property)

          '-- si il s'agit d'un container
          If TypeOf (l_prop) Is ZalviVo.DomotixProperties.cls_property_container Then
            '-- On recense toutes ses propriétés
            For Each l_sub_prop As ZalviVo.DomotixProperties.cls_property In CType(l_prop, ZalviVo.DomotixProperties.cls_property_container).properties
              dr_property = ds.tbl_domotix_properties.Newtbl_domotix_propertiesRow
              dr_property.prop_module_name = l_sub_prop.module_name
              dr_property.prop_name = l_sub_prop.name
              If TypeOf (l_sub_prop) Is ZalviVo.DomotixProperties.cls_property_hashtable Then
                dr_property.prop_keys = CType(l_sub_prop, ZalviVo.DomotixProperties.cls_property_hashtable).keys
              End If
              ds.tbl_domotix_properties.Rows.Add(dr_property)
            Next
          End If
        Next
      End If
    Next
    ds.WriteXml(e_file_path)

  End Sub

  ''' <summary>
  ''' Writes one row per method, named by the referer name, with the method's description and those
  ''' of its two parameters.
  ''' </summary>
  Public Shared Sub create_methods_file(ByVal e_file_path As String)
    '-- Methods
    Dim ds As New ds_domotix_functions

    For Each l_module As ZalviVo.DomotixModules.cls_module_referer In h_modules
      If Not IsNothing(l_module.objet) AndAlso Not IsNothing(l_module.objet.methods) Then
        For Each l_method As ZalviVo.DomotixMethods.cls_method In l_module.objet.methods
          Dim dr_method As ds_domotix_functions.tbl_domotix_methodRow = ds.tbl_domotix_method.Newtbl_domotix_methodRow

          dr_method.f_module_name = l_module.name
          dr_method.f_method_name = l_method.name
          dr_method.f_method_description = l_method.description
          dr_method.f_param_description = l_method.param_description
          dr_method.f_param2_description = l_method.param_description2

          ds.tbl_domotix_method.Rows.Add(dr_method)
        Next
      End If
    Next
    ds.WriteXml(e_file_path)

  End Sub

  ''' <summary>
  ''' Writes one row per declared event; the module name comes from the event itself.
  ''' </summary>
  Public Shared Sub create_events_file(ByVal e_file_path As String)
    '-- Methods
    Dim ds As New ds_domotix_event

    For Each l_module As ZalviVo.DomotixModules.cls_module_referer In h_modules
      If Not IsNothing(l_module.objet) AndAlso Not IsNothing(l_module.objet.events) Then
        For Each l_event As ZalviVo.DomotixEvent.cls_event In l_module.objet.events
          Dim dr_event As ds_domotix_event.tbl_domotix_eventRow = ds.tbl_domotix_event.Newtbl_domotix_eventRow

          dr_event.ev_module_name = l_event.module
          dr_event.ev_code = l_event.code
          dr_event.ev_name = l_event.name

          ds.tbl_domotix_event.Rows.Add(dr_event)
        Next
      End If
    Next
    ds.WriteXml(e_file_path)

  End Sub

#End Region

#Region "reset applicatif"
  ''' <summary>
  ''' Asks each loaded module in turn and returns False at the first refusal without asking the
  ''' rest; unloaded modules are not consulted, and an empty registry gives True.
  ''' </summary>
  Public Shared Function allow_to_quit() As Boolean

    For Each l_module As ZalviVo.DomotixModules.cls_module_referer In h_modules
      If l_module.is_loaded Then
        If Not l_module.objet.allow_to_quit Then
          Return False
        End If
      End If
    Next

    Return True

  End Function

  ''' <summary>
  ''' Builds a pipe-separated string of the form "os=...|resolution=...|skin=...|dmtx=..." and then
  ''' calls the logging web service through the default proxy with the default network credentials.
  ''' The inner Try stops only the info string on a failed lookup, while the outer Try turns a
  ''' service failure into an info log.
  ''' </summary>
  Public Shared Sub log_connexion()

    Try
      Dim l_info As String = ""

      Try
        l_info &= "os=" & System.Environment.OSVersion.ToString
        l_info &= "|resolution=" & DomotixTools.cls_screen.GetStringResolution2
        l_info &= "|skin=" & CType(get_property("parameter", "current_skin"), DomotixProperties.cls_property_string).value
        l_info &= "|dmtx=" & CType(get_property("binder_module", "version"), DomotixProperties.cls_property_string).value
      Catch ex As Exception
        cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Impossible de définir les infos de log : " & ex.Message)
      End Try

      cls_log.log(ZalviVo.cls_log.enum_log_criticity.info, "Log de la connexion...")
      Dim l_ws As New ws_log.ws_log
      l_ws.Proxy = System.Net.WebProxy.GetDefaultProxy
      l_ws.Proxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials()
      l_ws.Beginlog(Nothing, Nothing)
    Catch ex As Exception
      cls_log.log(ZalviVo.cls_log.enum_log_criticity.info, "Impossible de logger la connection: " & ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Calls the service's unlog with the default credentials; a failure is logged as info, not
  ''' raised.
  ''' </summary>
  Public Shared Sub unlog_connexion()

    Try
      cls_log.log(ZalviVo.cls_log.enum_log_criticity.info, "Unlog de la connexion...")
      Dim l_ws As New ws_log.ws_log
      l_ws.Credentials = System.Net.CredentialCache.DefaultCredentials
      l_ws.unlog()
    Catch ex As Exception
      cls_log.log(ZalviVo.cls_log.enum_log_criticity.info, "Impossible de delogger la connection: " & ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Disposes each loaded module's object, clears its reference and forces a collection after each
  ''' one; the referers stay in h_modules.
  ''' </summary>
  Public Shared Sub finalize_all_modules()
    For Each l_module As ZalviVo.DomotixModules.cls_module_referer In h_modules
      If l_module.is_loaded Then
        l_module.objet.Dispose()
        l_module.objet = Nothing
        l_module = Nothing
        GC.Collect()
      End If
    Next
  End Sub

#End Region


End Class
