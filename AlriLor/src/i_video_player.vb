''' <summary>
''' Contract for a video player. The Boolean commands return an outcome to the caller; the four step
''' Subs return nothing.
''' </summary>
Public Interface i_video_player
    Event evt_playing_state_change()
    Event OnEnd()
    Event evt_LeftClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Event evt_RightClick(ByVal sender As Object, ByVal e As System.EventArgs)

    Function [stop]() As Boolean
    Function open() As Boolean
    Function play() As Boolean
    Function pause() As Boolean
    Function [resume]() As Boolean
    Function movetotime(ByVal ms As Long) As Boolean
    Function MoveToPurcent(ByVal e_purcent As Integer) As Boolean
    Sub bigforward()
    Sub forward()
    Sub bigbackward()
    Sub backward()
    ReadOnly Property TotalTime() As Long
    ReadOnly Property CurrentTime() As Long
End Interface
