' Abstract media-player module built on cls_module. It registers five transport methods (stop,
' play, pause, previous, next) and eleven properties that describe the playback state and the
' current track. The base constructor calls declare_methods and declare_properties, so all of
' these are registered while the object is being built. Derived players supply the transport
' actions and enable_sleep.
Namespace DomotixModules
    Public MustInherit Class cls_module_player
        Inherits ZalviVo.DomotixModules.cls_module

        ''' <summary>
        ''' These fields are created in declare_properties, so they are Nothing until the base
        ''' constructor reaches that hook.
        ''' </summary>
        Public is_playing As DomotixProperties.cls_property_boolean
        Public is_stop As DomotixProperties.cls_property_boolean
        Public is_pause As DomotixProperties.cls_property_boolean
        Public current_cover As DomotixProperties.cls_property_image
        Public current_title, current_album, current_author As DomotixProperties.cls_property_string
        Public elapsed_time, remaining_time, total_time As DomotixProperties.cls_property_string
        Public progress As DomotixProperties.cls_property_integer

#Region "Déclaration des méthodes et propriétés"

        Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
            ' The first argument is the name callers pass to execute, and the delegate is what
            ' execute invokes with its two parameters.
            e_methods.add("stop", AddressOf [stop], "Stop", "Aucun")
            e_methods.add("play", AddressOf play, "play", "Aucun")
            e_methods.add("pause", AddressOf pause, "pause", "Aucun")
            e_methods.add("previous", AddressOf previous, "Précédent", "Aucun")
            e_methods.add("next", AddressOf [next], "Suivant", "Aucun")
        End Sub

        Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
            ' module_name is already set here, because the base constructor assigns it before
            ' calling this hook.
            is_playing = New DomotixProperties.cls_property_boolean("is_playing", module_name)
            is_stop = New DomotixProperties.cls_property_boolean("is_stop", module_name)
            is_pause = New DomotixProperties.cls_property_boolean("is_pause", module_name)
            current_author = New DomotixProperties.cls_property_string("current_author", module_name)
            current_cover = New DomotixProperties.cls_property_image("current_cover", module_name)
            current_title = New DomotixProperties.cls_property_string("current_title", module_name)
            current_album = New DomotixProperties.cls_property_string("current_album", module_name)
            elapsed_time = New DomotixProperties.cls_property_string("elapsed_time", module_name)
            remaining_time = New DomotixProperties.cls_property_string("remaining_time", module_name)
            total_time = New DomotixProperties.cls_property_string("total_time", module_name)
            progress = New DomotixProperties.cls_property_integer("progress", module_name)
            ' The initial state is stopped: is_stop is True and is_playing and is_pause are False.
            ' These values are set before the properties are added to the collection.
            is_playing.value = False
            is_stop.value = True
            is_pause.value = False
            e_properties.add(is_stop)
            e_properties.add(is_playing)
            e_properties.add(is_pause)
            e_properties.add(current_author)
            e_properties.add(current_cover)
            e_properties.add(current_title)
            e_properties.add(current_album)
            e_properties.add(elapsed_time)
            e_properties.add(remaining_time)
            e_properties.add(total_time)
            e_properties.add(progress)

        End Sub

#End Region

#Region "Lecture des musiques"

        Public MustOverride Sub [stop](ByVal e_param As Object, ByVal e_param2 As Object)

        Public MustOverride Sub [pause](ByVal e_param As Object, ByVal e_param2 As Object)

        Public Overridable Sub [play](ByVal e_param As Object, ByVal e_param2 As Object)
            ' Calls cls_current_playing.stop_all with this object's full type name, e.g. a
            ' subclass's namespace-qualified name. An override that does not call MyBase.play
            ' skips this call.
            Call cls_current_playing.stop_all(Me.GetType.ToString)

        End Sub

        Public MustOverride Sub [previous](ByVal e_param As Object, ByVal e_param2 As Object)
        ' gestion des méthodes à implémenter
        ' le metteur en veille
        Public MustOverride Sub [next](ByVal e_param As Object, ByVal e_param2 As Object)

        Public MustOverride Function enable_sleep() As Boolean

#End Region

        Public Sub New(ByVal e_module_name As String, ByVal e_module_directory As String, ByVal e_pref_directory As String)

            ' Only forwards to the base constructor, which runs the declare hooks above.
            MyBase.new(e_module_name, e_module_directory, e_pref_directory)

        End Sub

    End Class
End Namespace
