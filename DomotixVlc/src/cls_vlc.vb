''' <summary>
''' The program's VLC wrapper, over the libvlc library: plays a target (a file, a dvd:// folder or
''' a network address) into the control given as VideoOutput. Times are in seconds and the
''' position runs from 0 to 1.
''' </summary>
Public Class cls_vlc

    ''' <summary>
    ''' Result of each call: NoErr, or Generic when libvlc refused it (no instance, nothing to
    ''' play, nothing playing).
    ''' </summary>
    Public Enum [Error]
        NoErr = 0
        Generic = -666
    End Enum

    ''' <summary>
    ''' libvlc's player states, in its order.
    ''' </summary>
    Private Enum enum_state
        nothing_special
        opening
        buffering
        playing
        paused
        stopped
        ended
        [error]
    End Enum

    ''' <summary>
    ''' Folder holding the VLC libraries (on Windows); where it does not exist, the system's
    ''' libvlc is loaded.
    ''' </summary>
    Public VlcInstallDir As String = ""

    ''' <summary>
    ''' The control the picture is drawn into; Nothing plays without a picture (a recording).
    ''' </summary>
    Public VideoOutput As Control

    Private h_vlc As IntPtr
    Private h_player As IntPtr
    Private h_media As IntPtr
    ''' <summary>
    ''' Kept here: libvlc tells its own state late, so a pause asked just after a start or a resume
    ''' would be read against the state before it.
    ''' </summary>
    Private is_paused As Boolean

    ''' <summary>
    ''' Creates the libvlc instance and its player; False when libvlc can't be loaded or started.
    ''' </summary>
    Public Function Initialize() As Boolean
        If VlcInstallDir <> "" AndAlso IO.Directory.Exists(VlcInstallDir) Then
            Environment.SetEnvironmentVariable("PATH", VlcInstallDir & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        End If
        Try
            h_vlc = libvlc_new(2, New String() {"--no-xlib", "--quiet"})
            If h_vlc <> IntPtr.Zero Then h_player = libvlc_media_player_new(h_vlc)
        Catch ex As Exception
            Diagnostics.Trace.WriteLine("DomotixVlc: libvlc introuvable: " & ex.Message)
        End Try
        Return h_player <> IntPtr.Zero
    End Function

    ''' <summary>
    ''' Queues the target that Play starts, replacing the one queued before; each option
    ''' (":name=value") applies to this target only.
    ''' </summary>
    Public Function AddTarget(ByVal e_target As String, Optional ByVal e_options() As String = Nothing) As [Error]
        If h_player = IntPtr.Zero OrElse e_target = "" Then Return [Error].Generic
        release_media()
        If e_target.Contains("://") Then
            h_media = libvlc_media_new_location(h_vlc, e_target)
        Else
            ' The program writes its paths the Windows way; libvlc takes the system's separator.
            h_media = libvlc_media_new_path(h_vlc, e_target.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End If
        If h_media = IntPtr.Zero Then Return [Error].Generic
        If Not IsNothing(e_options) Then
            For Each l_option As String In e_options
                ' A :sout chain names the recording's file the Windows way too.
                If l_option.StartsWith(":sout") Then l_option = l_option.Replace("\"c, IO.Path.DirectorySeparatorChar)
                libvlc_media_add_option(h_media, l_option)
            Next
        End If
        libvlc_media_player_set_media(h_player, h_media)
        Return [Error].NoErr
    End Function

    ''' <summary>
    ''' Starts the queued target, or resumes it when paused.
    ''' </summary>
    Public Function Play() As [Error]
        If h_player = IntPtr.Zero OrElse h_media = IntPtr.Zero Then Return [Error].Generic
        ' The window is given at each start: the control may have got a new one since.
        If Not IsNothing(VideoOutput) Then
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                libvlc_media_player_set_xwindow(h_player, CUInt(VideoOutput.Handle.ToInt64))
            Else
                libvlc_media_player_set_hwnd(h_player, VideoOutput.Handle)
            End If
        End If
        If is_paused Then Return Pause()
        If libvlc_media_player_play(h_player) <> 0 Then Return [Error].Generic
        Return [Error].NoErr
    End Function

    ''' <summary>
    ''' Pauses, or resumes when paused.
    ''' </summary>
    Public Function Pause() As [Error]
        If h_player = IntPtr.Zero OrElse libvlc_media_player_get_time(h_player) < 0 Then Return [Error].Generic
        is_paused = Not is_paused
        libvlc_media_player_set_pause(h_player, If(is_paused, 1, 0))
        Return [Error].NoErr
    End Function

    Public Function [Stop]() As [Error]
        If h_player = IntPtr.Zero Then Return [Error].Generic
        is_paused = False
        libvlc_media_player_stop(h_player)
        Return [Error].NoErr
    End Function

    ''' <summary>
    ''' Empties the queue: Play has nothing to start until the next AddTarget.
    ''' </summary>
    Public Function PlaylistClear() As [Error]
        If h_player = IntPtr.Zero Then Return [Error].Generic
        libvlc_media_player_set_media(h_player, IntPtr.Zero)
        release_media()
        Return [Error].NoErr
    End Function

    ''' <summary>
    ''' Seconds played; 0 when nothing plays.
    ''' </summary>
    Public ReadOnly Property TimeGet() As Integer
        Get
            If h_player = IntPtr.Zero Then Return 0
            Return CInt(Math.Max(0, libvlc_media_player_get_time(h_player)) \ 1000)
        End Get
    End Property

    ''' <summary>
    ''' Length of the target in seconds; 0 while unknown (a stream, or not opened yet).
    ''' </summary>
    Public ReadOnly Property LengthGet() As Integer
        Get
            If h_player = IntPtr.Zero Then Return 0
            Return CInt(Math.Max(0, libvlc_media_player_get_length(h_player)) \ 1000)
        End Get
    End Property

    ''' <summary>
    ''' Position from 0 to 1; -1 when nothing plays, and once the target has ended or failed.
    ''' </summary>
    Public ReadOnly Property PositionGet() As Single
        Get
            If h_player = IntPtr.Zero Then Return -1
            Dim l_state As enum_state = CType(libvlc_media_player_get_state(h_player), enum_state)
            If l_state = enum_state.ended Or l_state = enum_state.error Then Return -1
            Return libvlc_media_player_get_position(h_player)
        End Get
    End Property

    ''' <summary>
    ''' Goes to e_value seconds, or e_value seconds from the current time when e_relative.
    ''' </summary>
    Public Function TimeSet(ByVal e_value As Double, ByVal e_relative As Boolean) As [Error]
        If h_player = IntPtr.Zero Then Return [Error].Generic
        Dim l_now As Long = libvlc_media_player_get_time(h_player)
        If l_now < 0 Then Return [Error].Generic
        Dim l_time As Long = CLng(e_value * 1000)
        If e_relative Then l_time += l_now
        libvlc_media_player_set_time(h_player, Math.Max(0, l_time))
        Return [Error].NoErr
    End Function

    Private Sub release_media()
        If h_media <> IntPtr.Zero Then libvlc_media_release(h_media)
        h_media = IntPtr.Zero
        is_paused = False
    End Sub

#Region "libvlc"
    <DllImport("libvlc")> Private Shared Function libvlc_new(ByVal argc As Integer, ByVal argv As String()) As IntPtr
    End Function
    <DllImport("libvlc")> Private Shared Function libvlc_media_player_new(ByVal instance As IntPtr) As IntPtr
    End Function
    <DllImport("libvlc")> Private Shared Function libvlc_media_new_path(ByVal instance As IntPtr, ByVal path As String) As IntPtr
    End Function
    <DllImport("libvlc")> Private Shared Function libvlc_media_new_location(ByVal instance As IntPtr, ByVal mrl As String) As IntPtr
    End Function
    <DllImport("libvlc")> Private Shared Sub libvlc_media_add_option(ByVal media As IntPtr, ByVal options As String)
    End Sub
    <DllImport("libvlc")> Private Shared Sub libvlc_media_release(ByVal media As IntPtr)
    End Sub
    <DllImport("libvlc")> Private Shared Sub libvlc_media_player_set_media(ByVal player As IntPtr, ByVal media As IntPtr)
    End Sub
    <DllImport("libvlc")> Private Shared Sub libvlc_media_player_set_xwindow(ByVal player As IntPtr, ByVal drawable As UInteger)
    End Sub
    <DllImport("libvlc")> Private Shared Sub libvlc_media_player_set_hwnd(ByVal player As IntPtr, ByVal drawable As IntPtr)
    End Sub
    <DllImport("libvlc")> Private Shared Function libvlc_media_player_play(ByVal player As IntPtr) As Integer
    End Function
    <DllImport("libvlc")> Private Shared Sub libvlc_media_player_set_pause(ByVal player As IntPtr, ByVal pause As Integer)
    End Sub
    <DllImport("libvlc")> Private Shared Sub libvlc_media_player_stop(ByVal player As IntPtr)
    End Sub
    <DllImport("libvlc")> Private Shared Function libvlc_media_player_get_time(ByVal player As IntPtr) As Long
    End Function
    <DllImport("libvlc")> Private Shared Sub libvlc_media_player_set_time(ByVal player As IntPtr, ByVal time As Long)
    End Sub
    <DllImport("libvlc")> Private Shared Function libvlc_media_player_get_length(ByVal player As IntPtr) As Long
    End Function
    <DllImport("libvlc")> Private Shared Function libvlc_media_player_get_position(ByVal player As IntPtr) As Single
    End Function
    <DllImport("libvlc")> Private Shared Function libvlc_media_player_get_state(ByVal player As IntPtr) As Integer
    End Function
#End Region

End Class
