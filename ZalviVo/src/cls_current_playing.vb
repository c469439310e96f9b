''' <summary>
'''     Cette classe défini un module standard qui représente la lecture courante, et ses propriétés.
''' </summary>
''' <remarks></remarks>
Public Class cls_current_playing
    Inherits ZalviVo.DomotixModules.cls_module

#Region " Attributes "
    ''' <summary>
    ''' Every property is Shared, so all instances of this module expose one set of values that
    ''' mirrors a single player. The fields stay Nothing until declare_properties runs, so
    ''' set_current_source and stop depend on it having run first.
    ''' </summary>
    Public Shared artist As ZalviVo.DomotixProperties.cls_property_string
    Public Shared title As ZalviVo.DomotixProperties.cls_property_string
    Public Shared album As ZalviVo.DomotixProperties.cls_property_string
    Public Shared image As ZalviVo.DomotixProperties.cls_property_image
    Public Shared elapsed_time As ZalviVo.DomotixProperties.cls_property_string
    Public Shared total_time As ZalviVo.DomotixProperties.cls_property_string
    Public Shared remaining_time As ZalviVo.DomotixProperties.cls_property_string
    Public Shared is_playing As ZalviVo.DomotixProperties.cls_property_boolean
    Public Shared is_paused As ZalviVo.DomotixProperties.cls_property_boolean
    Public Shared is_stopped As ZalviVo.DomotixProperties.cls_property_boolean
    Public Shared enable_sleep As ZalviVo.DomotixProperties.cls_property_boolean
    ''' <summary>
    ''' This is the player that commands are forwarded to and whose property events are followed.
    ''' While it is Nothing, every command method does nothing and the properties hold the stopped,
    ''' empty state written by set_current_source.
    ''' </summary>
    Private Shared current_source As ZalviVo.DomotixModules.cls_module_player
#End Region

#Region " Methodes "
    Sub New()
        ' Registers the module under the name current_playing and leaves the two other constructor
        ' arguments empty.
        MyBase.New("current_playing", "", "")
    End Sub

    ''' <summary>
    '''     Add methods supported by a module et affect properties values
    ''' </summary>
    ''' <param name="e_methods"></param>
    ''' <remarks></remarks>
    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        ' Each entry binds a command name to an instance method taking two Object parameters, the
        ' shape dlg_method wraps, followed by two descriptive strings. The names registered here
        ' are the ones callers use to reach these commands.
        e_methods.add("play", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf play), "Play sur la lecture courante", "Aucun")
        e_methods.add("pause", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf pause), "pause sur la lecture courante", "Aucun")
        e_methods.add("stop", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf [stop]), "stop sur la lecture courante", "Aucun")
        e_methods.add("previous", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf previous), "précédent sur la lecture courante", "Aucun")
        e_methods.add("next", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf [next]), "suivant sur la lecture courante", "Aucun")
    End Sub

    ''' <summary>
    '''     Play the current playing
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub play(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Only the first parameter is passed on to the player and the second is replaced by
        ' Nothing. Without a source, the call is dropped silently, and the same pattern holds for
        ' pause, next and previous.
        If Not IsNothing(current_source) Then
            current_source.play(e_param, Nothing)
        End If
    End Sub

    ''' <summary>
    '''     pause the current playing
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub pause(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then
            current_source.pause(e_param, Nothing)
        End If
    End Sub

    ''' <summary>
    '''     stop the current playing
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub [stop](ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then
            ' After the player is told to stop, the track fields are cleared here at once rather
            ' than waiting for the player's own events. is_playing, is_paused and is_stopped are
            ' left for the player's handlers to update, and enable_sleep is not touched.
            current_source.stop(e_param, Nothing)
            artist.value = ""
            title.value = ""
            album.value = ""
            image.value = Nothing
            elapsed_time.value = ""
            total_time.value = ""
            remaining_time.value = ""
        End If
    End Sub

    ''' <summary>
    '''     move the next playing
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub [next](ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then
            current_source.next(e_param, Nothing)
        End If
    End Sub

    ''' <summary>
    '''     move the previous playing
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub previous(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then
            current_source.previous(e_param, Nothing)
        End If
    End Sub

    ''' <summary>
    '''     Add available properties and subscribe their evt_value_has_changed
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        'Déclaration des proprités
        artist = New ZalviVo.DomotixProperties.cls_property_string("artist", module_name)
        ' Each property is built with this module's name and added immediately, so the collection
        ' receives exactly the eleven Shared fields that the handlers and set_current_source write
        ' to.
        e_properties.add(artist)
        title = New ZalviVo.DomotixProperties.cls_property_string("title", module_name)
        e_properties.add(title)
        album = New ZalviVo.DomotixProperties.cls_property_string("album", module_name)
        e_properties.add(album)
        image = New ZalviVo.DomotixProperties.cls_property_image("image", module_name)
        e_properties.add(image)
        remaining_time = New ZalviVo.DomotixProperties.cls_property_string("remaining_time", module_name)
        e_properties.add(remaining_time)
        total_time = New ZalviVo.DomotixProperties.cls_property_string("total_time", module_name)
        e_properties.add(total_time)
        elapsed_time = New ZalviVo.DomotixProperties.cls_property_string("elapsed_time", module_name)
        e_properties.add(elapsed_time)
        is_playing = New ZalviVo.DomotixProperties.cls_property_boolean("is_playing", module_name)
        e_properties.add(is_playing)
        is_paused = New ZalviVo.DomotixProperties.cls_property_boolean("is_paused", module_name)
        e_properties.add(is_paused)
        is_stopped = New ZalviVo.DomotixProperties.cls_property_boolean("is_stopped", module_name)
        e_properties.add(is_stopped)
        ' enable_sleep starts as True here. set_current_source replaces it with the source's own
        ' value only when a source is given, and clearing the source to Nothing keeps whatever
        ' value it last had.
        enable_sleep = New ZalviVo.DomotixProperties.cls_property_boolean("enable_sleep", module_name)
        'La lecture courante peut se mettre en pause automatiquement par défaut
        enable_sleep.value = True
        e_properties.add(enable_sleep)
    End Sub

    ''' <summary>
    '''     Changes the current_source and refresh properties values.
    ''' </summary>
    ''' <param name="e_source"></param>
    ''' <remarks></remarks>
    Public Shared Sub set_current_source(ByRef e_source As ZalviVo.DomotixModules.cls_module_player)
        'On déconnecte l'ancienne source
        If Not IsNothing(current_source) Then
            ' The handlers are detached from the old player before the switch, so that player
            ' keeps no delegates to these Shared handlers and its changes no longer trigger
            ' refreshes. Each RemoveHandler here must match an AddHandler below, or a stale
            ' subscription would remain.
            RemoveHandler current_source.current_title.evt_value_has_changed, AddressOf handler_update_title
            RemoveHandler current_source.current_author.evt_value_has_changed, AddressOf handler_update_author
            RemoveHandler current_source.current_cover.evt_value_has_changed, AddressOf handler_update_cover
            RemoveHandler current_source.current_album.evt_value_has_changed, AddressOf handler_update_album
            RemoveHandler current_source.elapsed_time.evt_value_has_changed, AddressOf handler_update_elapsed_time
            RemoveHandler current_source.remaining_time.evt_value_has_changed, AddressOf handler_update_remaining_time
            RemoveHandler current_source.total_time.evt_value_has_changed, AddressOf handler_update_total_time

            ' The three state flags are mapped by name: is_pause feeds is_paused, is_playing feeds
            ' is_playing, and is_stop feeds is_stopped.
            RemoveHandler current_source.is_pause.evt_value_has_changed, AddressOf handler_update_is_paused
            RemoveHandler current_source.is_playing.evt_value_has_changed, AddressOf handler_update_is_playing
            RemoveHandler current_source.is_stop.evt_value_has_changed, AddressOf handler_update_is_stop
        End If
        ' The new source is stored before anything else, then every value is reset to a stopped,
        ' empty state. Passing Nothing therefore leaves the module showing is_stopped = True with
        ' blank metadata.
        current_source = e_source
        'on efface les valeurs.  les proprités
        artist.value = ""
        title.value = ""
        album.value = ""
        image.value = Nothing
        elapsed_time.value = ""
        remaining_time.value = ""
        total_time.value = ""
        is_playing.value = False
        is_paused.value = False
        is_stopped.value = True
        'si une source est spéficiée, on abonne et on rempli les proprités
        If Not IsNothing(current_source) Then
            ' The handlers are attached before the values are copied below, so any change the
            ' player raises afterwards reaches the Shared properties through them.
            AddHandler current_source.current_title.evt_value_has_changed, AddressOf handler_update_title
            AddHandler current_source.current_author.evt_value_has_changed, AddressOf handler_update_author
            AddHandler current_source.current_cover.evt_value_has_changed, AddressOf handler_update_cover
            AddHandler current_source.current_album.evt_value_has_changed, AddressOf handler_update_album
            AddHandler current_source.elapsed_time.evt_value_has_changed, AddressOf handler_update_elapsed_time
            AddHandler current_source.remaining_time.evt_value_has_changed, AddressOf handler_update_remaining_time
            AddHandler current_source.total_time.evt_value_has_changed, AddressOf handler_update_total_time

            AddHandler current_source.is_pause.evt_value_has_changed, AddressOf handler_update_is_paused
            AddHandler current_source.is_playing.evt_value_has_changed, AddressOf handler_update_is_playing
            AddHandler current_source.is_stop.evt_value_has_changed, AddressOf handler_update_is_stop

            current_source = e_source
            'on défini les proprités
            artist.value = e_source.current_author.value
            title.value = e_source.current_title.value
            album.value = e_source.current_album.value
            image.value = e_source.current_cover.value
            elapsed_time.value = e_source.elapsed_time.value
            remaining_time.value = e_source.remaining_time.value
            total_time.value = e_source.total_time.value
            is_playing.value = e_source.is_playing.value
            is_paused.value = e_source.is_pause.value
            is_stopped.value = e_source.is_stop.value
            ' Unlike the other values, enable_sleep comes from a method on the player rather than
            ' from one of its properties, and it has no event handler, so it is refreshed only
            ' when the source changes.
            enable_sleep.value = e_source.enable_sleep()
        End If
    End Sub

    ''' <summary>
    '''     Stop all players except e_class_name
    ''' </summary>
    ''' <param name="e_class_name">Class type to do not stop</param>
    ''' <remarks></remarks>
    Public Shared Sub stop_all(ByVal e_class_name As String)
        Dim module_ As ZalviVo.DomotixModules.cls_module_referer

        ' The loop walks every entry in cls_binder.h_modules and stops each loaded module whose
        ' object is a cls_module_player, except the one whose type matches e_class_name.
        For Each module_ In cls_binder.h_modules
            ' The exclusion compares against GetType.ToString, which is the namespace-qualified
            ' type name. A bare class name therefore matches nothing, and every loaded player is
            ' stopped.
            If module_.is_loaded AndAlso TypeOf module_.objet Is ZalviVo.DomotixModules.cls_module_player AndAlso _
                    module_.objet.GetType.ToString() <> e_class_name Then

                DirectCast(module_.objet, ZalviVo.DomotixModules.cls_module_player).stop(Nothing, Nothing)
            End If
        Next
    End Sub

#End Region

#Region " Handlers "
    ''' <summary>
    ''' The handlers take no arguments and re-read the value from current_source. They can only fire
    ''' while it is set, because they are attached only when it is not Nothing and are detached
    ''' before it changes.
    ''' </summary>
    Private Shared Sub handler_update_title()
        title.value = current_source.current_title.value
    End Sub
    Private Shared Sub handler_update_author()
        artist.value = current_source.current_author.value
    End Sub
    Private Shared Sub handler_update_cover()
        image.value = current_source.current_cover.value
    End Sub
    Private Shared Sub handler_update_album()
        album.value = current_source.current_album.value
    End Sub
    Private Shared Sub handler_update_remaining_time()
        remaining_time.value = current_source.remaining_time.value
    End Sub
    Private Shared Sub handler_update_elapsed_time()
        elapsed_time.value = current_source.elapsed_time.value
    End Sub
    Private Shared Sub handler_update_total_time()
        total_time.value = current_source.total_time.value
    End Sub

    Private Shared Sub handler_update_is_playing()
        is_playing.value = current_source.is_playing.value
    End Sub
    Private Shared Sub handler_update_is_paused()
        is_paused.value = current_source.is_pause.value
    End Sub
    Private Shared Sub handler_update_is_stop()
        is_stopped.value = current_source.is_stop.value
    End Sub
#End Region
End Class
