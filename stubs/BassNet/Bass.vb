' Stand-in for Bass.Net, the .NET wrapper of the BASS audio library, which no registry serves: the
' members the audio player (WellaVik) calls, as a sound device that makes no sound. A stream is
' opened from the file itself (an MP3's frames, a WAV header, a CD track's .cda entry, a web radio
' through the default proxy); its length and position come from it; it plays in time, silently,
' and stops when its time is up. Tags come from the file's ID3 data or the radio's ICY metadata.
Imports System.Net
Imports Un4seen.Bass.AddOn.Tags

Namespace Un4seen.Bass

    Public Enum BASSInit
        BASS_DEVICE_DEFAULT = 0
    End Enum

    <Flags()> Public Enum BASSStream
        BASS_DEFAULT = 0
        BASS_STREAM_AUTOFREE = &H40000
        BASS_STREAM_STATUS = &H800000
    End Enum

    Public Enum BASSSync
        BASS_SYNC_META = 4
    End Enum

    Public Enum BASSActive
        BASS_ACTIVE_STOPPED = 0
        BASS_ACTIVE_PLAYING = 1
        BASS_ACTIVE_PAUSED = 3
    End Enum

    Public Delegate Sub SYNCPROC(ByVal handle As Integer, ByVal channel As Integer, ByVal data As Integer, ByVal user As Integer)
    Public Delegate Sub DOWNLOADPROC(ByVal buffer As IntPtr, ByVal length As Integer, ByVal user As Integer)

    Public Class BASS_CHANNELINFO
        Public freq As Integer
        Public chans As Integer
        Public filename As String
    End Class

    Public NotInheritable Class Utils
        ''' <summary>
        ''' "MMSS" gives minutes and seconds, "04:05" for 245 s.
        ''' </summary>
        Public Shared Function FixTimespan(ByVal seconds As Double, ByVal format As String) As String
            Dim l_seconds As Long = CLng(Math.Floor(Math.Max(0, seconds)))
            Return String.Format("{0:00}:{1:00}", l_seconds \ 60, l_seconds Mod 60)
        End Function
    End Class

    Public NotInheritable Class Bass

        Private Shared channels As New Dictionary(Of Integer, cls_channel)
        Private Shared next_handle As Integer = 100000

        Public Shared Function BASS_Init(ByVal device As Integer, ByVal freq As Integer, ByVal flags As BASSInit, ByVal win As IntPtr, ByVal clsid As Object) As Boolean
            Return True
        End Function

        Public Shared Function BASS_Stop() As Boolean
            SyncLock channels
                For Each l_channel As cls_channel In channels.Values
                    l_channel.stop_clock()
                Next
            End SyncLock
            Return True
        End Function

        Public Shared Function BASS_Free() As Boolean
            SyncLock channels
                For Each l_channel As cls_channel In channels.Values
                    l_channel.close()
                Next
                channels.Clear()
            End SyncLock
            Return True
        End Function

        Friend Shared Function add(ByVal e_channel As cls_channel) As Integer
            SyncLock channels
                next_handle += 1
                e_channel.handle = next_handle
                channels(next_handle) = e_channel
                Return next_handle
            End SyncLock
        End Function

        Friend Shared Function get_channel(ByVal e_handle As Integer) As cls_channel
            SyncLock channels
                If channels.ContainsKey(e_handle) Then Return channels(e_handle)
            End SyncLock
            Return Nothing
        End Function

        Public Shared Function BASS_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As BASSStream) As Integer
            Return cls_channel.open(file)
        End Function

        Public Shared Function BASS_StreamCreateURL(ByVal url As String, ByVal offset As Integer, ByVal flags As BASSStream, ByVal proc As DOWNLOADPROC, ByVal user As Integer) As Integer
            Return cls_channel.open(url)
        End Function

        Public Shared Function BASS_StreamFree(ByVal handle As Integer) As Boolean
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return False
            SyncLock channels
                channels.Remove(handle)
            End SyncLock
            l_channel.close()
            Return True
        End Function

        Public Shared Function BASS_ChannelGetInfo(ByVal handle As Integer, ByVal info As BASS_CHANNELINFO) As Boolean
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return False
            info.freq = 44100
            info.chans = 2
            info.filename = l_channel.source
            Return True
        End Function

        Public Shared Function BASS_ChannelPlay(ByVal handle As Integer, ByVal restart As Boolean) As Boolean
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return False
            l_channel.play(restart)
            Return True
        End Function

        Public Shared Function BASS_ChannelPause(ByVal handle As Integer) As Boolean
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) OrElse l_channel.state <> BASSActive.BASS_ACTIVE_PLAYING Then Return False
            l_channel.pause()
            Return True
        End Function

        Public Shared Function BASS_ChannelStop(ByVal handle As Integer) As Boolean
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return False
            l_channel.stop_clock()
            Return True
        End Function

        Public Shared Function BASS_ChannelIsActive(ByVal handle As Integer) As BASSActive
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return BASSActive.BASS_ACTIVE_STOPPED
            Return l_channel.state
        End Function

        ''' <summary>
        ''' In decoded bytes (44.1 kHz, 16-bit stereo); 0 for a web radio, which has no end.
        ''' </summary>
        Public Shared Function BASS_ChannelGetLength(ByVal handle As Integer) As Long
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return -1
            Return l_channel.length
        End Function

        Public Shared Function BASS_ChannelGetPosition(ByVal handle As Integer) As Long
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return -1
            Return l_channel.position
        End Function

        Public Shared Function BASS_ChannelSetPosition(ByVal handle As Integer, ByVal seconds As Double) As Boolean
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) OrElse l_channel.length <= 0 Then Return False
            l_channel.seek(CLng(seconds * cls_channel.bytes_per_second))
            Return True
        End Function

        Public Shared Function BASS_ChannelBytes2Seconds(ByVal handle As Integer, ByVal pos As Long) As Double
            If IsNothing(get_channel(handle)) Then Return -1
            Return pos / cls_channel.bytes_per_second
        End Function

        Public Shared Function BASS_ChannelSetSync(ByVal handle As Integer, ByVal type As BASSSync, ByVal param As Long, ByVal proc As SYNCPROC, ByVal user As Integer) As Integer
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return 0
            If type = BASSSync.BASS_SYNC_META Then l_channel.meta_syncs.Add(proc)
            Return l_channel.meta_syncs.Count
        End Function

        Public Shared Function BASS_ChannelGetTagsICY(ByVal handle As Integer) As String()
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return Nothing
            Return l_channel.icy_headers
        End Function

        Public Shared Function BASS_ChannelGetTagsHTTP(ByVal handle As Integer) As String()
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) Then Return Nothing
            Return l_channel.http_headers
        End Function

        Public Shared Function BASS_ChannelGetTagsMETA(ByVal handle As Integer) As String()
            Dim l_channel As cls_channel = get_channel(handle)
            If IsNothing(l_channel) OrElse IsNothing(l_channel.meta) Then Return Nothing
            Return New String() {l_channel.meta}
        End Function

        Public Shared Function BASS_ChannelGetTagsOGG(ByVal handle As Integer) As String()
            Return Nothing
        End Function

        Public Shared Function BASS_ChannelGetTagsWMA(ByVal handle As Integer) As String()
            Return Nothing
        End Function

        Public Shared Function BASS_ChannelGetTagsID3V1(ByVal handle As Integer) As String()
            Return Nothing
        End Function

        Public Shared Function BASS_ChannelGetTagsID3V2(ByVal handle As Integer) As String()
            Return Nothing
        End Function

        Public Shared Function BASS_ChannelGetTagsMP4(ByVal handle As Integer) As String()
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' One open stream: its source, its length in decoded bytes and the clock of its playing. A
    ''' stream that reaches its end still reports playing for a second, as the device plays out what
    ''' it holds, then stopped.
    ''' </summary>
    Friend Class cls_channel
        Public Const bytes_per_second As Integer = 176400

        Public handle As Integer
        Public source As String
        Public length As Long
        Public tags As New TAG_INFO
        Public icy_headers, http_headers As String()
        Public meta As String
        Public meta_syncs As New List(Of SYNCPROC)

        Private clock As New Stopwatch
        Private base As Long
        Private is_paused As Boolean

        ' a web radio
        Private response As WebResponse
        Private byte_rate As Double
        Private read_seconds As Double
        Private is_ended, is_closed As Boolean

        ''' <summary>
        ''' Opens a file (MP3, WAV, a CD track's .cda entry) or a web stream; 0 when it can't be read.
        ''' </summary>
        Public Shared Function open(ByVal e_source As String) As Integer
            Dim l_channel As New cls_channel
            l_channel.source = e_source
            Try
                If e_source.ToLower.StartsWith("http") Then
                    If Not l_channel.connect() Then Return 0
                ElseIf Not cls_media_file.read(e_source, l_channel.length, l_channel.tags) Then
                    Return 0
                End If
            Catch ex As Exception
                Return 0
            End Try
            Return Bass.add(l_channel)
        End Function

        Private Function played_bytes() As Long
            Return base + CLng(clock.Elapsed.TotalSeconds * bytes_per_second)
        End Function

        Public ReadOnly Property position() As Long
            Get
                If length > 0 Then Return Math.Min(played_bytes, length)
                Return played_bytes()
            End Get
        End Property

        Public ReadOnly Property state() As BASSActive
            Get
                If clock.IsRunning Then
                    If length > 0 AndAlso played_bytes() > length + bytes_per_second Then Return BASSActive.BASS_ACTIVE_STOPPED
                    If is_ended AndAlso played_bytes() / bytes_per_second > read_seconds Then Return BASSActive.BASS_ACTIVE_STOPPED
                    Return BASSActive.BASS_ACTIVE_PLAYING
                End If
                If is_paused Then Return BASSActive.BASS_ACTIVE_PAUSED
                Return BASSActive.BASS_ACTIVE_STOPPED
            End Get
        End Property

        Public Sub play(ByVal e_restart As Boolean)
            If e_restart Then base = 0
            is_paused = False
            clock.Start()
        End Sub

        Public Sub pause()
            base = position
            clock.Reset()
            is_paused = True
        End Sub

        Public Sub stop_clock()
            base = position
            clock.Reset()
            is_paused = False
        End Sub

        Public Sub seek(ByVal e_bytes As Long)
            base = Math.Max(0, Math.Min(e_bytes, length))
            If clock.IsRunning Then clock.Restart()
        End Sub

        Public Sub close()
            is_closed = True
            stop_clock()
            If Not IsNothing(response) Then response.Close()
        End Sub

#Region "web radio"

        ''' <summary>
        ''' Connects through the default proxy asking for ICY metadata, then reads the stream on a
        ''' thread at its bit rate, as it is played; returns once the first metadata (or two seconds of
        ''' sound) is in.
        ''' </summary>
        Private Function connect() As Boolean
            Dim l_request As HttpWebRequest = CType(WebRequest.Create(source), HttpWebRequest)
            l_request.Proxy = WebRequest.DefaultWebProxy
            l_request.Headers.Add("Icy-MetaData", "1")
            l_request.Timeout = 10000
            Try
                response = l_request.GetResponse
            Catch ex As WebException
                Return False
            End Try
            Dim l_http As New List(Of String)
            Dim l_icy As New List(Of String)
            For Each l_name As String In response.Headers.AllKeys
                l_http.Add(l_name & ": " & response.Headers(l_name))
                If l_name.ToLower.StartsWith("icy-") Then l_icy.Add(l_name.ToLower & ":" & response.Headers(l_name))
            Next
            http_headers = l_http.ToArray
            If l_icy.Count > 0 Then icy_headers = l_icy.ToArray
            Dim l_bitrate As Integer = 128
            If IsNumeric(response.Headers("icy-br")) Then l_bitrate = CInt(response.Headers("icy-br"))
            byte_rate = l_bitrate * 125.0
            Dim l_thread As New Threading.Thread(AddressOf read_stream)
            l_thread.IsBackground = True
            l_thread.Start()
            For l_wait As Integer = 1 To 100
                If Not IsNothing(meta) OrElse is_ended OrElse read_seconds >= 2 Then Exit For
                Threading.Thread.Sleep(50)
            Next
            Return True
        End Function

        Private Sub read_stream()
            Dim l_metaint As Integer = 0
            If IsNumeric(response.Headers("icy-metaint")) Then l_metaint = CInt(response.Headers("icy-metaint"))
            Dim l_buffer(4095) As Byte
            Dim l_to_meta As Integer = l_metaint
            Try
                Using l_stream As Stream = response.GetResponseStream
                    Do
                        Dim l_count As Integer = l_buffer.Length
                        If l_metaint > 0 Then l_count = Math.Min(l_count, l_to_meta)
                        l_count = l_stream.Read(l_buffer, 0, l_count)
                        If l_count <= 0 Then Exit Do
                        read_seconds += l_count / byte_rate
                        l_to_meta -= l_count
                        If l_metaint > 0 AndAlso l_to_meta = 0 Then
                            read_meta(l_stream)
                            l_to_meta = l_metaint
                        End If
                        ' the stream is read as it is played, with two seconds ahead
                        While Not is_closed AndAlso read_seconds > position / bytes_per_second + 2
                            Threading.Thread.Sleep(50)
                        End While
                    Loop Until is_closed
                End Using
            Catch ex As Exception
            End Try
            is_ended = True
        End Sub

        Private Sub read_meta(ByVal e_stream As Stream)
            Dim l_size As Integer = e_stream.ReadByte * 16
            If l_size <= 0 Then Exit Sub
            Dim l_data(l_size - 1) As Byte
            Dim l_read As Integer = 0
            While l_read < l_size
                Dim l_count As Integer = e_stream.Read(l_data, l_read, l_size - l_read)
                If l_count <= 0 Then Exit Sub
                l_read += l_count
            End While
            Dim l_meta As String = Encoding.UTF8.GetString(l_data).TrimEnd(ChrW(0))
            If l_meta = meta Then Exit Sub
            meta = l_meta
            For Each l_sync As SYNCPROC In meta_syncs.ToArray
                l_sync.Invoke(handle, handle, 0, 0)
            Next
        End Sub

#End Region
    End Class

End Namespace
