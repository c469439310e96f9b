' Exposes one shared DVD player control to the home-automation layer. Registered commands forward
' straight to the player, and playback flags and disc information are published as properties. All
' instances share the one static player and each adds its own handlers to it, so every instance
' reflects the same player's state. The two event handlers write into property objects created by
' declare_properties, so declare_properties must run before the player raises events.
Imports ZalviVo
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixProperties
Imports ValreRia
Imports System.Windows.Forms

Public Class cls_control_dvd
    Inherits cls_control_windows

    ''' <summary>
    ''' Shared by all instances. The first constructor call creates it and later calls reuse it, so
    ''' get_control returns the same control for every instance.
    ''' </summary>
    Private Shared WithEvents ctrl_dvd As cls_dvd_player

    ''' <summary>
    ''' The state-change handler keeps these three flags mutually exclusive: after any handled state
    ''' exactly one of them is True.
    ''' </summary>
    Public is_playing As cls_property_boolean
    Public is_pause As cls_property_boolean
    Public is_stop As cls_property_boolean

    ''' <summary>
    ''' These string properties are refreshed together from the player each time it reports that
    ''' disc information changed.
    ''' </summary>
    Public current_chapter As cls_property_string
    Public current_title As cls_property_string
    Public duration As cls_property_string

    Public chapter_count As cls_property_string

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String)
        MyBase.New(e_parent_name, e_name)

        ' Only the first instance builds the player. Later instances add another pair of handlers
        ' to the same object, so one player event updates the properties of every instance.
        If IsNothing(ctrl_dvd) Then
            ctrl_dvd = New cls_dvd_player()
        End If
        AddHandler ctrl_dvd.evt_playing_state_change, AddressOf ctrl_dvd_evt_playing_state_change
        AddHandler ctrl_dvd.evt_information_has_change, AddressOf ctrl_dvd_evt_information_has_change
    End Sub

    Public Overrides Function get_control() As Control
        Return ctrl_dvd
    End Function

    ''' <summary>
    ''' Each command key is built as screen.&lt;parent_name&gt;.&lt;name&gt;.&lt;action&gt;, the
    ''' same owner path given to the properties. The command delegates ignore their parameter.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        e_methods.add("screen." & parent_name & "." & name & ".pause", AddressOf pause, "pause", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".stop", AddressOf [stop], "stop", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".play", AddressOf play, "play", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".previous_chapter", AddressOf previous_chapter, "chapitre précédent", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".next_chapter", AddressOf next_chapter, "chapitre suivant", "Aucun")

        e_methods.add("screen." & parent_name & "." & name & ".home_menu", AddressOf home_menu, "menu principal du dvd", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".title_menu", AddressOf title_menu, "menu des titres", "Aucun")
    End Sub

    Public Sub pause(ByVal e_param As Object)
        ctrl_dvd.pause()
    End Sub

    Public Sub [stop](ByVal e_param As Object)
        ctrl_dvd.stop()
    End Sub

    Public Sub play(ByVal e_param As Object)
        ctrl_dvd.play()
    End Sub

    Public Sub previous_chapter(ByVal e_param As Object)
        ctrl_dvd.previous_chapter()
    End Sub

    Public Sub next_chapter(ByVal e_param As Object)
        ctrl_dvd.next_chapter()
    End Sub

    Public Sub home_menu(ByVal e_param As Object)
        ctrl_dvd.show_root_menu()
    End Sub

    Public Sub title_menu(ByVal e_param As Object)
        ctrl_dvd.show_title_menu()
    End Sub


    ''' <summary>
    ''' Maps the player's state onto the three flags. The not-connected state is published as
    ''' stopped, so a disconnected player shows is_stop True. Any other state value leaves the flags
    ''' unchanged.
    ''' </summary>
    Private Sub ctrl_dvd_evt_playing_state_change(ByVal e_state As cls_dvd_player.enumPlayState)
        Select Case e_state
            Case cls_dvd_player.enumPlayState.etat_pause
                is_pause.value = True
                is_stop.value = False
                is_playing.value = False
            Case cls_dvd_player.enumPlayState.etat_play
                is_pause.value = False
                is_stop.value = False
                is_playing.value = True
            Case cls_dvd_player.enumPlayState.etat_stop, cls_dvd_player.enumPlayState.etat_non_connecte
                is_pause.value = False
                is_stop.value = True
                is_playing.value = False
        End Select
    End Sub

    ''' <summary>
    ''' is_stop starts True, so the published state is stopped before any player event arrives. The
    ''' other flags keep their default.
    ''' </summary>
    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        is_pause = New cls_property_boolean("is_pause", "screen." & parent_name & "." & name)
        e_properties.add(is_pause)

        is_playing = New cls_property_boolean("is_playing", "screen." & parent_name & "." & name)
        e_properties.add(is_playing)

        is_stop = New cls_property_boolean("is_stop", "screen." & parent_name & "." & name)
        is_stop.value = True
        e_properties.add(is_stop)

        duration = New cls_property_string("duration", "screen." & parent_name & "." & name)
        e_properties.add(duration)

        current_title = New cls_property_string("current_title", "screen." & parent_name & "." & name)
        e_properties.add(current_title)

        current_chapter = New cls_property_string("current_chapter", "screen." & parent_name & "." & name)
        e_properties.add(current_chapter)

        chapter_count = New cls_property_string("chapter_count", "screen." & parent_name & "." & name)
        e_properties.add(chapter_count)


    End Sub

    ''' <summary>
    ''' Copies four pieces of disc information from the player into the published properties in one
    ''' pass. The player's information-changed event triggers it.
    ''' </summary>
    Private Sub ctrl_dvd_evt_information_has_change()
        current_chapter.value = ctrl_dvd.current_chapitre
        current_title.value = ctrl_dvd.current_title
        duration.value = ctrl_dvd.current_duration
        chapter_count.value = ctrl_dvd.chapter_count

    End Sub
End Class
