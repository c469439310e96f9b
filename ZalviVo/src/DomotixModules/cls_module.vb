' Base class for plugin modules. Its constructor prepares preferences and translations, creates
' the property, method and event collections, then calls the derived class's declare hooks to fill
' them. Callers later run a declared method by name through execute, and a module announces its
' own events by code through raise_event, which passes them to cls_binder. Every lookup goes
' through these collections, so nothing works until the constructor has created them. Errors
' during construction and execution are logged, not rethrown.
Imports DomotixTools

Namespace DomotixModules
    Public MustInherit Class cls_module
        Implements IDisposable

        'Une classe de base que devra implémenter les plugins, et qui contient les éléments
        ' sans lesquels un plugin n'est d'aucune utilité.

        Public module_name As String
        ''' <summary>
        ''' When this is set and not yet stopped, execute refuses new calls.
        ''' </summary>
        Public mythread As Threading.Thread
        ''' <summary>
        ''' Last requested method name and first parameter, written by execute and read by
        ''' execute_method.
        ''' </summary>
        Private method_name As String
        Private param_value As Object

        ''' <summary>
        ''' Both are joined to file names with no separator added, e.g. pref_directory "prefs\" and
        ''' module "radio" give "prefs\pref_radio.xml".
        ''' </summary>
        Public module_directory, pref_directory As String
        Protected pref As DomotixTools.cls_pref
        Public properties As ZalviVo.DomotixProperties.col_properties
        Public methods As ZalviVo.DomotixMethods.col_methods
        Public events As ZalviVo.DomotixEvent.col_event


#Region "Déclaration des propriétés et des méthodes"

        Public MustOverride Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        Public MustOverride Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)

#End Region

#Region "Constructeur"

        Public Sub New(ByVal e_module_name As String, ByVal e_module_directory As String, ByVal e_pref_directory As String)
            Try
                cls_log.log(cls_log.enum_log_criticity.info, "Le module " & e_module_name & " est chargé")
                module_directory = e_module_directory
                module_name = e_module_name
                pref_directory = e_pref_directory
                ' An empty preference directory skips both the folder and pref, which leaves pref
                ' Nothing for derived code.
                If pref_directory <> "" Then
                    If Not System.IO.Directory.Exists(pref_directory) Then
                        Try
                            System.IO.Directory.CreateDirectory(pref_directory)
                        Catch ex As Exception
                            ' A failed creation is only logged, and cls_pref is still built on the
                            ' same path.
                            cls_log.log(cls_log.enum_log_criticity.error, "impossible de créer le répertoire des préférences: " & pref_directory)
                        End Try
                    End If
                    pref = New DomotixTools.cls_pref(pref_directory & "pref_" & module_name & ".xml")
                End If
                load_translation_file()
                ' create_objects runs before the collections exist, so an override must not touch
                ' properties, methods or events.
                create_objects()
                properties = New ZalviVo.DomotixProperties.col_properties
                methods = New ZalviVo.DomotixMethods.col_methods
                events = New ZalviVo.DomotixEvent.col_event
                ' These overridable hooks run from the base constructor, which is before the
                ' derived constructor body and before the derived field initialisers.
                declare_properties(properties)
                declare_methods(methods)
                declare_events(events)
            Catch ex As Exception
                ' The error is swallowed, so a module can come out half built, e.g. with methods
                ' Nothing if create_objects threw.
                cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de l'instanciation du module " & module_name & ": " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End Sub

        Public Sub add_property_handler(ByVal e_property_name As String, ByRef e_target As ZalviVo.i_bindable_target, Optional ByVal e_param As DomotixTools.col_sh_data = Nothing)
            properties.add_property_handler(e_property_name, e_target, e_param)
        End Sub

        Public Overridable Sub create_objects()

        End Sub


#End Region

#Region "Execution"

        Public Sub execute(ByVal e_method_name As String, ByVal e_param As Object, ByVal e_param2 As Object)
            Try
                If e_method_name = "" Then Exit Sub
                ' While mythread is alive, the call is dropped without logging.
                If Not IsNothing(mythread) AndAlso mythread.ThreadState <> Threading.ThreadState.Stopped Then Exit Sub

                method_name = e_method_name
                param_value = e_param
                Dim my_method As DomotixMethods.cls_method
                my_method = methods.get_item_from_name(method_name)
                If IsNothing(my_method) Then
                    cls_log.log(cls_log.enum_log_criticity.error, "La méthode " & method_name & " est introuvable")
                Else
                    ' The delegate receives the stored first parameter and e_param2 unchanged.
                    my_method.method.Invoke(param_value, e_param2)
                End If
            Catch ex As Exception
                Beep()
                ' The wait dialog is closed here so that one shown by the failing method does not
                ' stay open.
                cls_binder.dialog_manager.close_wait()
                cls_log.log(cls_log.enum_log_criticity.error, "Une erreur est survenue lors de l'execution de la méthode " & e_method_name & ": " & vbCrLf & ex.Message & vbCrLf & ex.Message & ex.StackTrace)
            End Try
        End Sub
        ''' <summary>
        ''' Runs the method stored by the last execute and passes Nothing as the second parameter.
        ''' An unknown name does nothing.
        ''' </summary>
        Private Sub execute_method()
            If methods.does_method_exists(method_name) Then
                methods.get_item_from_name(method_name).method.Invoke(param_value, Nothing)
            End If
        End Sub
        Public Overridable Function allow_to_quit() As Boolean
            Return True
        End Function
#End Region

#Region "Gestion des traductions"

        Private Sub load_translation_file()
            Dim my_translation_file As String
            my_translation_file = module_directory & "translation_" & module_name & ".xml"
            ' The file is registered under module_name only when it exists; otherwise nothing is
            ' registered.
            If IO.File.Exists(my_translation_file) Then cls_translation.register_file(module_name, my_translation_file)
        End Sub

#End Region

#Region "Quitter proprement"

        Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
            ' This only logs the unload, so anything a derived module holds must be released in
            ' its override.
            cls_log.log(cls_log.enum_log_criticity.info, "Le module " & module_name & " est déchargé")
        End Sub

#End Region

#Region "Déclaration des événements"

        Public Overridable Sub declare_events(ByRef e_events As ZalviVo.DomotixEvent.col_event)

        End Sub

        Public Sub raise_event(ByVal e_event_code As String, Optional ByVal e_param As Object = Nothing)
            Dim my_event As ZalviVo.DomotixEvent.cls_event
            ' An unknown code is only logged, naming it as module.code.
            my_event = events.get_item_by_code(e_event_code)
            If Not IsNothing(my_event) Then
                Call cls_binder.raise_event(my_event, e_param)
                ' DoEvents processes pending window messages before control returns to the caller.
                Application.DoEvents()
            Else
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de trouver l'evenement " & module_name & "." & e_event_code)
            End If
        End Sub

        Public Overridable Sub on_event_raised(ByVal e_event As ZalviVo.DomotixEvent.cls_event, ByVal e_param As Object)
        End Sub
#End Region

    End Class
End Namespace
