' Shows video on a black panel by driving a cls_vlc engine, which is set up in the constructor
' with the vlc folder under the application's start path and with this panel as its output.
' Callers use open to load a single file, then play, pause, stop or seek. State changes and end of
' playback are reported through Shared events, so handlers hear about every player instance.
' TotalTime and CurrentTime scale engine values by 1000, and MoveToTime divides by 1000, so all
' three use the same unit.
Imports DomotixTools
Imports DomotixVlc
Public Class cls_video_player
    Inherits Panel
    ''' <summary>
    ''' Raised by play, pause and stop, after the engine call.
    ''' </summary>
    Public Shared Event evt_playing_state_change(ByVal e_state As enum_play_state)
    Public Enum enum_play_state
        playing
        stopped
        pause
        unknown
    End Enum
    Private obj_vlc As cls_vlc
    Public Shared Event OnEnd(ByVal sender As Object, ByVal e As EventArgs)
    Public Sub New()
        BackColor = Drawing.Color.Black
        obj_vlc = New cls_vlc
        obj_vlc.VlcInstallDir = Application.StartupPath + "\vlc"
        obj_vlc.VideoOutput = Me
        obj_vlc.Initialize()

    End Sub
    ''' <summary>
    ''' Reading this property also raises OnEnd when the engine's position falls outside 0 to 1.
    ''' </summary>
    Public ReadOnly Property CurrentTime() As Long
        Get
            Debug.WriteLine(obj_vlc.PositionGet)
            If obj_vlc.PositionGet < 0 Or obj_vlc.PositionGet > 1 Then
                RaiseEvent OnEnd(Nothing, Nothing)
            End If
            Return obj_vlc.TimeGet * 1000
        End Get
    End Property

    Public ReadOnly Property TotalTime() As Long
        Get
            Return obj_vlc.LengthGet * 1000
        End Get
    End Property

    ''' <summary>
    ''' Stops and empties the playlist before adding the file, so only the new file is queued; True
    ''' means AddTarget returned 0. Call play afterwards to start it.
    ''' </summary>
    Public Function open(ByVal e_file_path As String) As Boolean
        obj_vlc.Stop()
        obj_vlc.PlaylistClear()
        Dim l_Ret = obj_vlc.AddTarget(e_file_path)
        Return l_Ret = 0
    End Function
    ''' <summary>
    ''' A return of 0 from the engine means success and reports playing; any other value reports
    ''' stopped.
    ''' </summary>
    Public Function play() As Boolean
        Try
            Dim l_Ret = obj_vlc.Play()
            If l_Ret = 0 Then
                RaiseEvent evt_playing_state_change(enum_play_state.playing)
            Else
                RaiseEvent evt_playing_state_change(enum_play_state.stopped)
            End If
            Return l_Ret = 0
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
            Return False
        End Try
    End Function
    Public Sub pause()
        obj_vlc.Pause()
        RaiseEvent evt_playing_state_change(enum_play_state.pause)

    End Sub
    ''' <summary>
    ''' Because the playlist is cleared, open must run again before play.
    ''' </summary>
    Public Sub [stop]()
        obj_vlc.Stop()
        obj_vlc.PlaylistClear()
        RaiseEvent evt_playing_state_change(enum_play_state.stopped)
        RaiseEvent OnEnd(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Passes a fixed offset of 30 with the True flag, while MoveToPurcent and MoveToTime pass a
    ''' full position with False.
    ''' </summary>
    Public Sub backward()
        obj_vlc.TimeSet(-30, True)
    End Sub
    Public Sub forward()
        obj_vlc.TimeSet(+30, True)
    End Sub

    ''' <summary>
    ''' Jumps by a tenth of the length: a length of 600 gives an offset of 60.
    ''' </summary>
    Public Sub bigbackward()
        obj_vlc.TimeSet(CInt(-(obj_vlc.LengthGet / 10)), True)
    End Sub
    Public Sub bigforward()
        obj_vlc.TimeSet(CInt(obj_vlc.LengthGet / 10), True)
    End Sub
    ''' <summary>
    ''' A length of 600 at 25 percent gives position 150.
    ''' </summary>
    Public Sub MoveToPurcent(ByVal e_purcent As Integer)
        obj_vlc.TimeSet(CInt(obj_vlc.LengthGet / 100 * e_purcent), False)
    End Sub
    ''' <summary>
    ''' Waits 500 ms on the calling thread first; 90000 becomes 90.
    ''' </summary>
    Public Sub MoveToTime(ByVal e_position As Integer)
        System.Threading.Thread.Sleep(500)
        Dim l_Ret = obj_vlc.TimeSet(CInt(e_position / 1000), False)
        If l_Ret <> 0 Then
            Debug.WriteLine("erreur: " + CStr(CInt(l_Ret)))
        End If
    End Sub
End Class
