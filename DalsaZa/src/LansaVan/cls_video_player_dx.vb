Imports DomotixTools
Imports ZalviVo

Namespace LansaVan

    ''' <summary>
    ''' The default player: a DirectShow filter graph (through DirectShowNET) renders the file, its
    ''' video window owned by this control. The graph's end event (EC_COMPLETE) ends the film.
    ''' </summary>
    Public Class cls_video_player_dx
        Inherits cls_video_player_base

        Private Const WS_CHILD As Integer = &H40000000
        Private Const WS_CLIPSIBLINGS As Integer = &H4000000

        Private graph As DShowNET.IGraphBuilder
        Private media_control As DShowNET.IMediaControl
        Private media_position As DShowNET.IMediaPosition
        Private media_event As DShowNET.IMediaEventEx
        Private video_window As DShowNET.IVideoWindow

        Public Sub New()
            Me.BackColor = Drawing.Color.Black
            AddHandler tim.Tick, AddressOf check_end
        End Sub

        Public Overrides ReadOnly Property CurrentTime() As Long
            Get
                Dim l_seconds As Double = 0
                If Not IsNothing(media_position) Then media_position.get_CurrentPosition(l_seconds)
                Return CLng(l_seconds * 1000)
            End Get
        End Property

        Public Overrides ReadOnly Property TotalTime() As Long
            Get
                Dim l_seconds As Double = 0
                If Not IsNothing(media_position) Then media_position.get_Duration(l_seconds)
                Return CLng(l_seconds * 1000)
            End Get
        End Property

        Public Overrides Function open(ByVal e_path As String) As Boolean
            Close()
            is_dvd = False
            graph = New DShowNET.FilterGraph
            If graph.RenderFile(e_path, Nothing) < 0 Then
                cls_log.log(cls_log.enum_log_criticity.error, "DirectShow ne sait pas lire " & e_path)
                graph = Nothing
                Return False
            End If
            media_control = CType(graph, DShowNET.IMediaControl)
            media_position = CType(graph, DShowNET.IMediaPosition)
            media_event = CType(graph, DShowNET.IMediaEventEx)
            video_window = CType(graph, DShowNET.IVideoWindow)
            video_window.put_Owner(Me.Handle)
            video_window.put_WindowStyle(WS_CHILD Or WS_CLIPSIBLINGS)
            video_window.SetWindowPosition(0, 0, Me.Width, Me.Height)
            Return True
        End Function

        Public Overrides Function Close() As Boolean
            If IsNothing(graph) Then Return True
            media_control.Stop()
            video_window.put_Owner(IntPtr.Zero)
            graph = Nothing
            media_control = Nothing
            media_position = Nothing
            media_event = Nothing
            video_window = Nothing
            raise_evt_playing_state_change(enum_play_state.stopped)
            Return True
        End Function

        Public Overrides Function play() As Boolean
            If IsNothing(media_control) OrElse media_control.Run() < 0 Then Return False
            raise_evt_playing_state_change(enum_play_state.playing)
            Return True
        End Function

        ''' <summary>
        ''' Pauses, or goes on when paused.
        ''' </summary>
        Public Overrides Function pause() As Boolean
            If IsNothing(media_control) Then Return False
            If playing_state = enum_play_state.pause Then Return play()
            media_control.Pause()
            raise_evt_playing_state_change(enum_play_state.pause)
            Return True
        End Function

        ''' <summary>
        ''' Tells the end (OnEnd) while the position can still be read, then stops.
        ''' </summary>
        Public Overrides Function [stop]() As Boolean
            If IsNothing(media_control) OrElse playing_state = enum_play_state.stopped Then Return False
            raise_OnEnd(Me, EventArgs.Empty)
            Return Close()
        End Function

        Public Overrides Sub backward()
            move_by(-30)
        End Sub

        Public Overrides Sub forward()
            move_by(30)
        End Sub

        Public Overrides Sub bigbackward()
            move_by(-TotalTime / 10000.0)
        End Sub

        Public Overrides Sub bigforward()
            move_by(TotalTime / 10000.0)
        End Sub

        Public Overrides Sub MoveToPurcent(ByVal e_purcent As Byte)
            If Not IsNothing(media_position) Then media_position.put_CurrentPosition(TotalTime / 100000.0 * e_purcent)
        End Sub

        Public Overrides Sub MoveToTime(ByVal Milliseconds As Long)
            If Not IsNothing(media_position) Then media_position.put_CurrentPosition(Milliseconds / 1000.0)
        End Sub

        Public Overrides Sub configure()
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("video", "video_player_no_config"))
        End Sub

        Private Sub move_by(ByVal e_seconds As Double)
            If Not IsNothing(media_position) Then media_position.put_CurrentPosition(Math.Max(0, CurrentTime / 1000.0 + e_seconds))
        End Sub

        ''' <summary>
        ''' Reads the graph's events at each tick; EC_COMPLETE ends the film, EC_ERRORABORT stops it.
        ''' </summary>
        Private Sub check_end(ByVal sender As Object, ByVal e As EventArgs)
            If IsNothing(media_event) Then Exit Sub
            Dim l_code As DShowNET.DsEvCode
            Dim l_param1, l_param2 As Integer
            While Not IsNothing(media_event) AndAlso media_event.GetEvent(l_code, l_param1, l_param2, 0) = 0
                media_event.FreeEventParams(l_code, l_param1, l_param2)
                If l_code = DShowNET.DsEvCode.Complete Or l_code = DShowNET.DsEvCode.ErrorAbort Then raise_evt_playing_state_change(enum_play_state.stopped)
                If l_code = DShowNET.DsEvCode.Complete Then raise_OnEnd(Me, EventArgs.Empty)
            End While
        End Sub

        Private Sub ctrl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
            If Not IsNothing(video_window) Then video_window.SetWindowPosition(0, 0, Me.Width, Me.Height)
        End Sub

    End Class

End Namespace
