' Holds what is needed to build one module on demand: its name, its directories and its type. The
' first read of objet creates the instance through reflection and marks it loaded, and later reads
' return that same object.
Namespace DomotixModules
    Public Class cls_module_referer
        Public name, module_directory, pref_directory As String
        Public module_class As Type
        ''' <summary>
        ''' This public field backs is_loaded, so it can be changed without going through the
        ''' property.
        ''' </summary>
        Public _is_loaded As Boolean = False
        Private mythread As Threading.Thread

#Region "Proprietes"

        Public Property is_loaded() As Boolean
            Get
                Return _is_loaded
            End Get
            Set(ByVal value As Boolean)
                _is_loaded = value
            End Set
        End Property

        Private _objet As DomotixModules.cls_module

        Public Property objet() As ZalviVo.DomotixModules.cls_module
            Get
                If IsNothing(_objet) Then
                    cls_log.log(cls_log.enum_log_criticity.info, DomotixTools.cls_translation.get_translation("dmtx", "loading_module", name))
                    ' Activator looks for a module_class constructor that matches these two
                    ' arguments. Nothing here catches a failure, so any exception reaches the code
                    ' reading objet.
                    _objet = Activator.CreateInstance(module_class, New Object() {module_directory, pref_directory})
                    is_loaded = True
                End If
                Return _objet
            End Get
            Set(ByVal value As ZalviVo.DomotixModules.cls_module)
                _objet = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Builds _objet with module_directory as its only constructor argument and logs a failure
        ''' instead of throwing.
        ''' </summary>
        Private Sub create_object()
            Try
                _objet = Activator.CreateInstance(module_class, New Object() {module_directory})
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Une erreur est survenue lors de l'instanciation de l'objet " & name & ":" & vbCrLf & ex.Message)
            End Try
        End Sub

    End Class
End Namespace
