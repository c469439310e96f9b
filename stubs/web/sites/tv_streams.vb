''' <summary>
''' The TV playlists of the two boxes, built from web_data\tv_streams\channels.txt (one channel a
''' line: number;name;video file): the Neuf playlist (www.playlist-host.example) lists HTTP
''' streams that this site serves from the same folder; the Freebox playlist
''' (mafreebox.freebox.fr) lists the box's RTSP streams, a protocol this HTTP stand-in does not
''' serve.
''' </summary>
Public Class tv_streams
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.playlist-host.example", "mafreebox.freebox.fr"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_path As String = e_request.url.AbsolutePath
        If l_path.StartsWith("/streams/") Then Return file_response(Path.Combine(data_path("tv_streams"), Path.GetFileName(l_path)), "video/mp2t")
        Dim l_m3u As New StringBuilder("#EXTM3U" & vbLf)
        For Each l_line As String In File.ReadAllLines(Path.Combine(data_path("tv_streams"), "channels.txt"))
            Dim l_channel As String() = l_line.Split(";"c)
            If l_channel.Length < 3 Then Continue For
            Select Case e_request.host & l_path
                Case "www.playlist-host.example/tools/tvsurpc.m3u"
                    l_m3u.Append("#EXTINF:-1," & l_channel(1) & vbLf & "http://www.playlist-host.example/streams/" & l_channel(2) & vbLf)
                Case "mafreebox.freebox.fr/freeboxtv/playlist.m3u"
                    l_m3u.Append("#EXTINF:0," & l_channel(0) & " - " & l_channel(1) & vbLf & "rtsp://mafreebox.freebox.fr/freeboxtv/" & l_channel(2) & vbLf)
                Case Else
                    Return not_found(e_request)
            End Select
        Next
        Return New cls_response(200, "audio/x-mpegurl", l_m3u.ToString)
    End Function
End Class
