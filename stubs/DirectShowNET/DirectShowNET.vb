' Stand-in for the DirectShowNET library (DirectShow from .NET, namespaces DShowNET and
' DShowNET.Dvd), which no registry serves, with the members DalsaZa (cls_video_player_dx) and ValreRia
' (cls_dvd_player) call. DirectShow can't be had here: a FilterGraph hands its file on to Debian's
' libvlc, which plays it into the owner window, and reports the position, the length and the end
' (EC_COMPLETE) as a filter graph does. There is no DVD navigator: IsCorrectDirectXVersion answers
' False, as on a PC without DirectX 8.1, and the DVD interfaces are declared only. A file in which
' libvlc finds no track is refused (VFW_E_CANNOT_RENDER), as DirectShow refuses what no filter renders.
Imports System.Runtime.InteropServices

Public Enum DsEvCode
    Complete = &H1
    ErrorAbort = &H3
    DvdDomChange = &H101
    DvdTitleChange = &H102
    DvdChaptStart = &H103
    DvdStillOn = &H105
    DvdStillOff = &H106
    DvdButtonChange = &H108
    DvdNoFpPgc = &H109
    DvdDiscEjected = &H118
    DvdCurrentHmsfTime = &H11A
    DvdCmdStart = &H11C
    DvdCmdEnd = &H11D
End Enum

<StructLayout(LayoutKind.Sequential)>
Public Structure DsPOINT
    Public X As Integer
    Public Y As Integer
End Structure

Public Class Clsid
    Public Shared ReadOnly DvdGraphBuilder As New Guid("FCC152B7-F372-11d0-8E00-00C04FD7C08B")
End Class

Public Class DsUtils
    ''' <summary>
    ''' False: no DirectX here, so the DVD player builds no graph.
    ''' </summary>
    Public Shared Function IsCorrectDirectXVersion() As Boolean
        Return False
    End Function
End Class

Public Interface IGraphBuilder
    Function RenderFile(ByVal file As String, ByVal playlist As String) As Integer
End Interface

Public Interface IMediaControl
    Function Run() As Integer
    Function Pause() As Integer
    Function [Stop]() As Integer
End Interface

Public Interface IMediaPosition
    Function get_Duration(<Out()> ByRef duration As Double) As Integer
    Function get_CurrentPosition(<Out()> ByRef position As Double) As Integer
    Function put_CurrentPosition(ByVal position As Double) As Integer
End Interface

Public Interface IMediaEventEx
    Function GetEvent(<Out()> ByRef code As DsEvCode, <Out()> ByRef param1 As Integer, <Out()> ByRef param2 As Integer, ByVal timeout As Integer) As Integer
    Function FreeEventParams(ByVal code As DsEvCode, ByVal param1 As Integer, ByVal param2 As Integer) As Integer
    Function SetNotifyWindow(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal instance As IntPtr) As Integer
End Interface

Public Interface IVideoWindow
    Function put_Owner(ByVal owner As IntPtr) As Integer
    Function put_WindowStyle(ByVal style As Integer) As Integer
    Function put_MessageDrain(ByVal drain As IntPtr) As Integer
    Function put_Visible(ByVal visible As Integer) As Integer
    Function SetWindowPosition(ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
End Interface

Public Interface IVideoFrameStep
    Function CanStep(ByVal multiple As Integer, ByVal filter As Object) As Integer
End Interface

''' <summary>
''' A filter graph playing one file through libvlc.
''' </summary>
Public Class FilterGraph
    Implements IGraphBuilder, IMediaControl, IMediaPosition, IMediaEventEx, IVideoWindow

    Private Const E_ABORT As Integer = &H80004004
    Private Const E_FAIL As Integer = &H80004005
    Private Const VFW_E_CANNOT_RENDER As Integer = &H80040218
    Private Shared h_vlc As IntPtr
    Private h_player As IntPtr
    Private h_owner As IntPtr
    Private end_told As Boolean

    Public Function RenderFile(ByVal file As String, ByVal playlist As String) As Integer Implements IGraphBuilder.RenderFile
        If Not IO.File.Exists(file) Then Return &H80070002
        If h_vlc = IntPtr.Zero Then h_vlc = libvlc_new(2, New String() {"--no-xlib", "--quiet"})
        If h_vlc = IntPtr.Zero Then Return E_FAIL
        Dim l_media As IntPtr = libvlc_media_new_path(h_vlc, file.Replace("\"c, IO.Path.DirectorySeparatorChar))
        libvlc_media_parse(l_media)
        Dim l_tracks As IntPtr
        Dim l_count As UInteger = libvlc_media_tracks_get(l_media, l_tracks)
        libvlc_media_tracks_release(l_tracks, l_count)
        If l_count = 0 Then
            libvlc_media_release(l_media)
            Return VFW_E_CANNOT_RENDER
        End If
        h_player = libvlc_media_player_new_from_media(l_media)
        libvlc_media_release(l_media)
        Return If(h_player = IntPtr.Zero, E_FAIL, 0)
    End Function

    Public Function Run() As Integer Implements IMediaControl.Run
        If h_player = IntPtr.Zero Then Return E_FAIL
        If h_owner <> IntPtr.Zero Then libvlc_media_player_set_xwindow(h_player, CUInt(h_owner.ToInt64))
        end_told = False
        Return libvlc_media_player_play(h_player)
    End Function

    Public Function Pause() As Integer Implements IMediaControl.Pause
        If h_player <> IntPtr.Zero Then libvlc_media_player_set_pause(h_player, 1)
        Return 0
    End Function

    Public Function [Stop]() As Integer Implements IMediaControl.Stop
        If h_player <> IntPtr.Zero Then libvlc_media_player_stop(h_player)
        Return 0
    End Function

    Public Function get_Duration(<Out()> ByRef duration As Double) As Integer Implements IMediaPosition.get_Duration
        duration = If(h_player = IntPtr.Zero, 0, Math.Max(0, libvlc_media_player_get_length(h_player)) / 1000.0)
        Return 0
    End Function

    Public Function get_CurrentPosition(<Out()> ByRef position As Double) As Integer Implements IMediaPosition.get_CurrentPosition
        position = If(h_player = IntPtr.Zero, 0, Math.Max(0, libvlc_media_player_get_time(h_player)) / 1000.0)
        Return 0
    End Function

    Public Function put_CurrentPosition(ByVal position As Double) As Integer Implements IMediaPosition.put_CurrentPosition
        If h_player = IntPtr.Zero Then Return E_FAIL
        libvlc_media_player_set_time(h_player, CLng(Math.Max(0, position) * 1000))
        Return 0
    End Function

    ''' <summary>
    ''' EC_COMPLETE once the file has played to its end (libvlc's state "ended"), EC_ERRORABORT if it
    ''' ended unread (no length), else E_ABORT: no event within the time-out.
    ''' </summary>
    Public Function GetEvent(<Out()> ByRef code As DsEvCode, <Out()> ByRef param1 As Integer, <Out()> ByRef param2 As Integer, ByVal timeout As Integer) As Integer Implements IMediaEventEx.GetEvent
        param1 = 0
        param2 = 0
        code = 0
        If h_player = IntPtr.Zero OrElse end_told OrElse libvlc_media_player_get_state(h_player) <> 6 Then Return E_ABORT
        end_told = True
        code = If(libvlc_media_player_get_length(h_player) > 0, DsEvCode.Complete, DsEvCode.ErrorAbort)
        Return 0
    End Function

    Public Function FreeEventParams(ByVal code As DsEvCode, ByVal param1 As Integer, ByVal param2 As Integer) As Integer Implements IMediaEventEx.FreeEventParams
        Return 0
    End Function

    Public Function SetNotifyWindow(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal instance As IntPtr) As Integer Implements IMediaEventEx.SetNotifyWindow
        Return 0
    End Function

    Public Function put_Owner(ByVal owner As IntPtr) As Integer Implements IVideoWindow.put_Owner
        h_owner = owner
        Return 0
    End Function

    Public Function put_WindowStyle(ByVal style As Integer) As Integer Implements IVideoWindow.put_WindowStyle
        Return 0
    End Function

    Public Function put_MessageDrain(ByVal drain As IntPtr) As Integer Implements IVideoWindow.put_MessageDrain
        Return 0
    End Function

    Public Function put_Visible(ByVal visible As Integer) As Integer Implements IVideoWindow.put_Visible
        Return 0
    End Function

    Public Function SetWindowPosition(ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer) As Integer Implements IVideoWindow.SetWindowPosition
        Return 0
    End Function

    ''' <summary>
    ''' The player goes with the graph, as the COM graph's filters go with its last reference.
    ''' </summary>
    Protected Overrides Sub Finalize()
        If h_player <> IntPtr.Zero Then libvlc_media_player_release(h_player)
        MyBase.Finalize()
    End Sub

    <DllImport("libvlc")> Private Shared Function libvlc_new(ByVal argc As Integer, ByVal argv As String()) As IntPtr
    End Function
    <DllImport("libvlc")> Private Shared Function libvlc_media_new_path(ByVal instance As IntPtr, ByVal path As String) As IntPtr
    End Function
    <DllImport("libvlc")> Private Shared Sub libvlc_media_release(ByVal media As IntPtr)
    End Sub
    <DllImport("libvlc")> Private Shared Sub libvlc_media_parse(ByVal media As IntPtr)
    End Sub
    <DllImport("libvlc")> Private Shared Function libvlc_media_tracks_get(ByVal media As IntPtr, <Out()> ByRef tracks As IntPtr) As UInteger
    End Function
    <DllImport("libvlc")> Private Shared Sub libvlc_media_tracks_release(ByVal tracks As IntPtr, ByVal count As UInteger)
    End Sub
    <DllImport("libvlc")> Private Shared Function libvlc_media_player_new_from_media(ByVal media As IntPtr) As IntPtr
    End Function
    <DllImport("libvlc")> Private Shared Sub libvlc_media_player_release(ByVal player As IntPtr)
    End Sub
    <DllImport("libvlc")> Private Shared Sub libvlc_media_player_set_xwindow(ByVal player As IntPtr, ByVal drawable As UInteger)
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
    <DllImport("libvlc")> Private Shared Function libvlc_media_player_get_state(ByVal player As IntPtr) As Integer
    End Function
End Class

Namespace Dvd

    Public Enum DvdGraphFlags
    [Default] = 0
    End Enum

    <Flags()>
    Public Enum DvdCmdFlags
        None = 0
        Flush = 1
        SendEvt = 2
        Block = 4
    End Enum

    Public Enum DvdOptionFlag
        ResetOnStop = 1
        HmsfTimeCodeEvents = 3
    End Enum

    Public Enum DvdMenuID
        Title = 2
        Root = 3
    End Enum

    Public Enum DvdDomain
        FirstPlay = 1
        VideoManagerMenu
        VideoTitleSetMenu
        Title
        [Stop]
    End Enum

    <StructLayout(LayoutKind.Sequential)>
    Public Structure DvdTimeCode
        Public bHours As Byte
        Public bMinutes As Byte
        Public bSeconds As Byte
        Public bFrames As Byte
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure DvdRenderStatus
        Public hrVPEStatus As Integer
        Public bDvdVolInvalid As Boolean
        Public bDvdVolUnknown As Boolean
        Public bNoLine21In As Boolean
        Public bNoLine21Out As Boolean
        Public iNumStreams As Integer
        Public iNumStreamsFailed As Integer
        Public dwFailedStreamsFlag As Integer
    End Structure

    Public Class OptIDvdCmd
        Public dvdCmd As Object
    End Class

    Public Interface IDvdGraphBuilder
        Function GetFiltergraph(<Out()> ByRef graph As IGraphBuilder) As Integer
        Function GetDvdInterface(ByRef riid As Guid, <Out()> ByRef obj As Object) As Integer
        Function RenderDvdVideoVolume(ByVal path As String, ByVal flags As DvdGraphFlags, <Out()> ByRef status As DvdRenderStatus) As Integer
    End Interface

    Public Interface IDvdControl2
        Function SetOption(ByVal flag As DvdOptionFlag, ByVal value As Boolean) As Integer
        Function PlayForwards(ByVal speed As Double, ByVal flags As DvdCmdFlags, ByVal cmd As OptIDvdCmd) As Integer
        Function PlayTitle(ByVal title As Integer, ByVal flags As DvdCmdFlags, ByVal cmd As OptIDvdCmd) As Integer
        Function PlayAtTime(ByRef time As DvdTimeCode, ByVal flags As DvdCmdFlags, ByVal cmd As OptIDvdCmd) As Integer
        Function PlayNextChapter(ByVal flags As DvdCmdFlags, ByVal cmd As OptIDvdCmd) As Integer
        Function PlayPrevChapter(ByVal flags As DvdCmdFlags, ByVal cmd As OptIDvdCmd) As Integer
        Function ShowMenu(ByVal menu As DvdMenuID, ByVal flags As DvdCmdFlags, ByVal cmd As OptIDvdCmd) As Integer
        Function StillOff() As Integer
        Function SelectAtPosition(ByVal point As DsPOINT) As Integer
        Function ActivateAtPosition(ByVal point As DsPOINT) As Integer
    End Interface

    Public Interface IDvdInfo2
        Function GetNumberOfChapters(ByVal title As Integer, <Out()> ByRef count As Integer) As Integer
        Function GetTotalTitleTime(<Out()> ByRef time As DvdTimeCode, <Out()> ByRef flags As Integer) As Integer
    End Interface

End Namespace
