' Names the playback and recording states that a play state change can report.
Namespace MimeLor
Public Class cls_enumeration
    Public Enum enum_play_state_change
        playing
        stopped
        paused
        recording
    End Enum

End Class
End Namespace
