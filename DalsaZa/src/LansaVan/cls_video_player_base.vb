' Abstract Windows Forms panel that concrete video players inherit, declaring the playback
' operations and time properties they must supply. Subclasses report events through the protected
' raise helpers, since VB events can only be raised by the declaring class. Reporting a state
' change also stores it in playing_state. A timer started in the constructor reads that state on
' each tick, and only while it is playing does it turn TotalTime and CurrentTime into a progress
' event with percent and mm:ss strings.
Namespace LansaVan
Public MustInherit Class cls_video_player_base
    Inherits System.Windows.Forms.Panel
    Public Sub New()
        MyBase.New()
        ' The timer runs from construction with its default interval, but each tick returns at
        ' once until a subclass reports the playing state.
        tim.Start()
    End Sub
    Public Event OnEnd(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event evt_playing_state_change(ByVal e_state As enum_play_state)
    Public Event evt_LeftClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event evt_RightClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event evt_playing_progress_info(ByVal e_progress_purcent As Integer, ByVal e_elapsed_time As String, ByVal e_total_time As String, ByVal e_remaining_time As String)
    Protected Overloads Sub raise_OnEnd(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent OnEnd(sender, e)
    End Sub
    Protected Overloads Sub raise_evt_playing_state_change(ByVal e_state As enum_play_state)
        ' The state is stored before the event fires, so the next tick already uses the new state
        ' to start or stop progress reporting.
        Me.playing_state = e_state
        RaiseEvent evt_playing_state_change(e_state)
    End Sub
    Protected Overloads Sub raise_evt_LeftClick(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent evt_LeftClick(sender, e)
    End Sub
    Protected Overloads Sub raise_evt_RightClick(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent evt_RightClick(sender, e)
    End Sub
    Enum enum_play_state
        playing
        stopped
        pause
        unknown
    End Enum

    ''' <summary>
    ''' Starts as stopped, so no progress is reported until a subclass reports playing.
    ''' </summary>
    Protected playing_state As enum_play_state = enum_play_state.stopped
    Public is_dvd As Boolean = False
    'function
    Public MustOverride Function play() As Boolean
    Public MustOverride Function pause() As Boolean
    Public MustOverride Function [stop]() As Boolean
    Public MustOverride Function open(ByVal e_path As String) As Boolean
    Public MustOverride Function Close() As Boolean
    'function quiestent
    Public Overridable Function play_dvd() As Boolean
        Return False
    End Function

    Public MustOverride Sub backward()
    Public MustOverride Sub forward()
    Public MustOverride Sub bigbackward()
    Public MustOverride Sub bigforward()
    Public MustOverride Sub MoveToPurcent(ByVal e_purcent As Byte)
    Public MustOverride Sub MoveToTime(ByVal Milliseconds As Long)
    Public MustOverride Sub configure()

    'properti
    Public MustOverride ReadOnly Property TotalTime() As Long
    Public MustOverride ReadOnly Property CurrentTime() As Long
    Public WithEvents tim As New Timer
    'event
    Private Sub tim_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tim.Tick
        If playing_state <> enum_play_state.playing Then Exit Sub
        Try
            Dim remaining_time_str As String = ""
            Dim total_time_str As String = ""

            Dim elapsed_time_str As String, int_purcent As Integer

            ' CInt rounds to the nearest second. With TotalTime 125000 and CurrentTime 65000 this
            ' gives 60, shown as "-01:00".
            Dim time_seconds As Integer = CInt((TotalTime - CurrentTime) / 1000)
            'Remaining Time
            Dim mins As Integer = time_seconds \ 60
            Dim sec As Integer = time_seconds Mod 60
            remaining_time_str = "-" & Format(mins, "00") & ":" & Format(sec, "00")

            'Elapsed Time
            time_seconds = CInt(CurrentTime / 1000)
            mins = time_seconds \ 60
            sec = time_seconds Mod 60
            elapsed_time_str = Format(mins, "00") & ":" & Format(sec, "00")

            'Total Time
            time_seconds = CInt(TotalTime / 1000)
            mins = time_seconds \ 60
            sec = time_seconds Mod 60
            total_time_str = Format(mins, "00") & ":" & Format(sec, "00")

            ' Continuing the example, 65000 / 125000 * 100 gives 52. A TotalTime of zero makes
            ' this NaN or Infinity, so CInt throws and the catch drops that tick's event.
            int_purcent = CInt(CurrentTime / TotalTime * 100)
            RaiseEvent evt_playing_progress_info(int_purcent, elapsed_time_str, total_time_str, remaining_time_str)
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
