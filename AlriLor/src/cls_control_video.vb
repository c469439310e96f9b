' Exposes a shared video player control to the automation layer. Playback starts when a video data
' object is pushed in, and playback flags, times and progress are published as properties.
' update_my_information receives the video and has launch_video open and play it on the main
' form's thread. A one-second timer polls the player through the same form to refresh the elapsed,
' remaining and total times. Each poll also writes the elapsed seconds back into the current video
' data, which launch_video uses to resume there next time. The end-of-playback event is forwarded
' to that same data object.
Imports ZalviVo
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixProperties
Imports LansaVan
Imports System.Windows.Forms
Imports System.Threading

Public Class cls_control_video
    Inherits cls_control_windows


    ''' <summary>
    ''' Shared by every instance. The first constructor creates it, and all later instances attach
    ''' their handlers and timers to the same player.
    ''' </summary>
    Private Shared WithEvents ctrl_video As cls_video_player

    Public is_playing As cls_property_boolean
    Public is_pause As cls_property_boolean
    Public is_stop As cls_property_boolean
    Public duration As cls_property_string
    Public elapsed_time As cls_property_string
    Public remaining_time As cls_property_string

    ''' <summary>
    ''' Integer percentage of the current position over the total length, recomputed on each timer
    ''' tick.
    ''' </summary>
    Public progress_purcents As cls_property_integer

    Public current_title As cls_property_string
    Public current_picture As cls_property_image

    ''' <summary>
    ''' Fires on a thread-pool thread, and tim_Tick marshals the actual work to the UI thread.
    ''' </summary>
    Dim tim As System.Threading.Timer
    Dim timerDelegate As New TimerCallback(AddressOf tim_Tick)


    ''' <summary>
    ''' The video currently loaded. get_information updates its elapsed_time and duration fields in
    ''' seconds.
    ''' </summary>
    Private video_data As cls_video_data

    Private handler_launch_video As dlg_launch_video
    ''' <summary>
    ''' One-slot argument array reused for every Invoke of handler_launch_video.
    ''' </summary>
    Private param_launch_video(0) As Object

    Private handler_ask_info As dlg_ask_info

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String)
        MyBase.New(e_parent_name, e_name)

        If IsNothing(ctrl_video) Then
            ctrl_video = New cls_video_player()
        End If
        AddHandler ctrl_video.evt_playing_state_change, AddressOf ctrl_video_evt_playing_state_change
        AddHandler ctrl_video.OnEnd, AddressOf ctrl_video_OnEnd
        ' Due time 0 and period 1000 ms: the first tick runs immediately, then once per second for
        ' the life of the instance.
        tim = New System.Threading.Timer(timerDelegate, Nothing, 0, 1000)
    End Sub

    Public Overrides Function get_control() As System.Windows.Forms.Control
        Return ctrl_video
    End Function

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)
        ' A Nothing value stops the player. Otherwise the video is launched on the main form's
        ' thread before the title and picture properties are set.
        video_data = CType(e_value, cls_video_data)
        If IsNothing(video_data) Then
            ctrl_video.stop()
        Else
            Me.handler_launch_video = AddressOf launch_video
            param_launch_video(0) = video_data
            ' Invoke blocks until launch_video has finished on the UI thread, so open, play and
            ' the seek all complete before current_title changes.
            cls_navigator.main_form.Invoke(handler_launch_video, param_launch_video)
            Me.current_title.value = video_data.title
            Me.current_picture.value = video_data.picture

        End If


    End Sub

    ''' <summary>
    ''' Opens the file at v.path and plays it. If play returns False, the wait dialog is closed and
    ''' an information message is shown. Otherwise playback jumps to the saved position, converting
    ''' seconds to milliseconds (elapsed_time 90 seeks to 90000).
    ''' </summary>
    Private Sub launch_video(ByVal v As cls_video_data)
        ctrl_video.open(v.path)
        If Not ctrl_video.play Then
            cls_binder.dialog_manager.close_wait()
            cls_binder.dialog_manager.show_info("Impossible de lire la vidéo")
        Else
            ctrl_video.MoveToTime(v.elapsed_time * 1000)
        End If

    End Sub

    ''' <summary>
    ''' Command keys follow screen.&lt;parent_name&gt;.&lt;name&gt;.&lt;action&gt;.
    ''' set_progress_purcent is the only command that uses its parameter, which it reads as a
    ''' percentage.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        e_methods.add("screen." & parent_name & "." & name & ".pause", AddressOf pause, "pause", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".stop", AddressOf [stop], "stop", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".play", AddressOf play, "play", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".set_progress_purcent", AddressOf set_progres_purcent, "définir le pourcentage d'avancemetn de la vidéo", "%")

        e_methods.add("screen." & parent_name & "." & name & ".big_backward", AddressOf big_backward, "grand retour", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".big_forward", AddressOf big_forward, "grand avance", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".small_backward", AddressOf small_backward, "petit retour", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".small_forward", AddressOf small_forward, "petit avance", "Aucun")

    End Sub

    Public Sub pause(ByVal e_param As Object)
        ctrl_video.pause()
    End Sub

    Public Sub [stop](ByVal e_param As Object)
        ctrl_video.stop()
    End Sub

    Public Sub play(ByVal e_param As Object)
        ctrl_video.play()
    End Sub

    Public Sub set_progres_purcent(ByVal e_param As Object)
        ' The parameter is converted to Integer, so a boxed 42.6 becomes 43 before the seek.
        ctrl_video.MoveToPurcent(CType(e_param, Integer))
    End Sub

    Public Sub big_forward(ByVal e_param As Object)
        ctrl_video.bigforward()
    End Sub

    Public Sub small_forward(ByVal e_param As Object)
        ctrl_video.forward()
    End Sub

    Public Sub big_backward(ByVal e_param As Object)
        ctrl_video.bigbackward()
    End Sub

    Public Sub small_backward(ByVal e_param As Object)
        ctrl_video.backward()
    End Sub

    ''' <summary>
    ''' The flags start as stopped. Because get_information returns early while is_stop is True, no
    ''' time properties are computed until the player reports another state.
    ''' </summary>
    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        is_pause = New cls_property_boolean("is_pause", "screen." & parent_name & "." & name)
        Me.is_pause.value = False
        e_properties.add(is_pause)

        is_stop = New cls_property_boolean("is_stop", "screen." & parent_name & "." & name)
        Me.is_stop.value = True
        e_properties.add(is_stop)

        is_playing = New cls_property_boolean("is_playing", "screen." & parent_name & "." & name)
        Me.is_playing.value = False
        e_properties.add(is_playing)

        duration = New cls_property_string("duration", "screen." & parent_name & "." & name)
        e_properties.add(duration)

        elapsed_time = New cls_property_string("elapsed_time", "screen." & parent_name & "." & name)
        e_properties.add(elapsed_time)

        remaining_time = New cls_property_string("remaining_time", "screen." & parent_name & "." & name)
        e_properties.add(remaining_time)

        progress_purcents = New cls_property_integer("progress_purcents", "screen." & parent_name & "." & name)
        e_properties.add(progress_purcents)

        current_picture = New cls_property_image("current_picture", "screen." & parent_name & "." & name)
        e_properties.add(current_picture)

        current_title = New cls_property_string("current_title", "screen." & parent_name & "." & name)
        e_properties.add(current_title)
    End Sub

    ''' <summary>
    ''' Keeps the three flags mutually exclusive for pause, play and stop. The is_nothing state
    ''' changes nothing, so the previous flags stay published.
    ''' </summary>
    Private Sub ctrl_video_evt_playing_state_change(ByVal e_state As cls_video_player.enum_play_state)
        Select Case e_state
            Case cls_video_player.enum_play_state.is_pause
                Me.is_pause.value = True
                Me.is_playing.value = False
                Me.is_stop.value = False
            Case cls_video_player.enum_play_state.is_play
                Me.is_pause.value = False
                Me.is_playing.value = True
                Me.is_stop.value = False
            Case cls_video_player.enum_play_state.is_nothing

            Case cls_video_player.enum_play_state.is_stop
                Me.is_pause.value = False
                Me.is_playing.value = False
                Me.is_stop.value = True
        End Select
    End Sub

    Private Delegate Sub dlg_ask_info()
    ''' <summary>
    ''' Any exception from Invoke is caught and discarded, so a tick that cannot reach the main form
    ''' is skipped and the next tick tries again.
    ''' </summary>
    Private Sub tim_Tick(ByVal state As [Object])
        handler_ask_info = AddressOf Me.get_information
        Try
            cls_navigator.main_form.Invoke(handler_ask_info)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread. The player's times are in milliseconds and are divided by 1000 into
    ''' whole seconds. Assigning the Double quotient to Integer rounds to the nearest value, with
    ''' halves going to the even number.
    ''' </summary>
    Private Sub get_information()
        If Me.is_stop.value Then
            Exit Sub
        End If
        ' Example: TotalTime 125000 and CurrentTime 30500 give left_time 94.5, stored as 94, so
        ' remaining_time is -01:34. Elapsed becomes 30 (00:30), duration 125 (02:05), and progress
        ' is computed as 30500/125000*100 = 24.4.
        Dim left_time As Integer = (ctrl_video.TotalTime - ctrl_video.CurrentTime) / 1000

        Dim min As Integer = left_time \ 60
        Dim sec As Integer = left_time Mod 60

        remaining_time.value = "-" & Format(min, "00") & ":" & Format(sec, "00")

        Dim elapsed_time_value As Integer = ctrl_video.CurrentTime / 1000
        min = elapsed_time_value \ 60
        sec = elapsed_time_value Mod 60

        elapsed_time.value = Format(min, "00") & ":" & Format(sec, "00")

        ' Saved here so that relaunching this video resumes from this point through launch_video.
        video_data.elapsed_time = elapsed_time_value

        Dim dur As Integer = ctrl_video.TotalTime / 1000

        min = dur \ 60
        sec = dur Mod 60

        duration.value = Format(min, "00") & ":" & Format(sec, "00")

        video_data.duration = dur

        ' Guards the division when the player reports no length, publishing 0 instead.
        If ctrl_video.TotalTime <> 0 Then
            progress_purcents.value = (ctrl_video.CurrentTime / ctrl_video.TotalTime) * 100
        Else
            progress_purcents.value = 0
        End If
    End Sub

    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)

    End Sub

    Private Delegate Sub dlg_launch_video(ByVal v As cls_video_data)

    ''' <summary>
    ''' Forwards the player's end-of-media event to the current video data, when one is loaded.
    ''' </summary>
    Private Sub ctrl_video_OnEnd(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not IsNothing(video_data) Then
            video_data.raise_video_onend()
        End If
    End Sub
End Class
