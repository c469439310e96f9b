''' <summary>
''' The web TV streams of the catalogue that ships with the webtv module (host tv.webtv.example),
''' read from that catalogue (web_data\webtv_streams\domotix_webtv.xml): each channel address
''' /&lt;name&gt; gives a 20 second video (YUV4MPEG2, 64x48 at 10 frames a second) whose picture
''' takes its colour from the channel's name; any other address is not found.
''' </summary>
Public Class webtv_streams
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"tv.webtv.example"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_name As String = e_request.url.AbsolutePath.Trim("/"c)
        Dim l_catalogue As New XmlDocument
        l_catalogue.Load(Path.Combine(data_path("webtv_streams"), "domotix_webtv.xml"))
        Dim l_known As Boolean = False
        For Each l_url As XmlNode In l_catalogue.SelectNodes("/ds_webtv/tbl_webtv/wtv_url")
            Dim l_uri As New Uri(l_url.InnerText)
            If l_uri.Host = e_request.url.Host AndAlso l_uri.AbsolutePath.Trim("/"c) = l_name Then l_known = True
        Next
        If l_name = "" Or Not l_known Then Return not_found(e_request)
        Dim l_luma As Byte = CByte(40 + Math.Abs(l_name.GetHashCode) Mod 180)
        Using l_video As New MemoryStream
            Dim l_head As Byte() = Encoding.ASCII.GetBytes("YUV4MPEG2 W64 H48 F10:1 Ip A1:1 C420jpeg" & vbLf)
            l_video.Write(l_head, 0, l_head.Length)
            Dim l_frame(64 * 48 * 3 \ 2 - 1) As Byte
            For l_index As Integer = 0 To l_frame.Length - 1
                l_frame(l_index) = If(l_index < 64 * 48, l_luma, CByte(128))
            Next
            Dim l_marker As Byte() = Encoding.ASCII.GetBytes("FRAME" & vbLf)
            For l_count As Integer = 1 To 200
                l_video.Write(l_marker, 0, l_marker.Length)
                l_video.Write(l_frame, 0, l_frame.Length)
            Next
            Return New cls_response(200, "video/x-yuv4mpeg", l_video.ToArray)
        End Using
    End Function
End Class
