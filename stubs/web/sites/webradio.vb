''' <summary>
''' The web radios, built from data\webradio\stations.xml:
''' - the web radio service (www.webradio-service.example): the SOAP call get_logo_directory gives
'''   the folder of the station list, webradio.xml, and of the stations' logos, radio_logo\N.jpg;
''' - the stations' streams (streams.webradio-service.example/&lt;id&gt;, the path in the id's own
'''   case as a server reads it, or &lt;id&gt;.pls or &lt;id&gt;.asx for a playlist): an ICY stream
'''   whose metadata names the song playing;
''' - the station directory (www.shoutcast.com): a search page in the form the search reads, and the
'''   playlist of each station, written with Windows line ends (CR LF).
''' </summary>
Public Class webradio
    Inherits cls_site

    Private Const service As String = "http://www.webradio-service.example/webradio/"
    Private Const streams As String = "http://streams.webradio-service.example/"
    Private Const metaint As Integer = 4000

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.webradio-service.example", "streams.webradio-service.example", "www.shoutcast.com"}
        End Get
    End Property

    Private Shared Function stations() As XmlNodeList
        Dim l_doc As New XmlDocument
        l_doc.Load(Path.Combine(data_path("webradio"), "stations.xml"))
        Return l_doc.SelectNodes("/stations/station")
    End Function

    Private Shared Function find(ByVal e_attribute As String, ByVal e_value As String) As XmlElement
        For Each l_station As XmlElement In stations()
            If l_station.GetAttribute(e_attribute).ToLower = e_value.ToLower Then Return l_station
        Next
        Return Nothing
    End Function

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_path As String = e_request.url.AbsolutePath
        Select Case e_request.host
            Case "www.webradio-service.example"
                If l_path = "/webservices/ws_webradio.asmx" Then
                    Dim l_args As Dictionary(Of String, String) = Nothing
                    If soap_call(e_request, l_args) = "get_logo_directory" Then Return soap_reply("get_logo_directory", "http://www.mylorvelor.fr", "<get_logo_directoryResult>" & service & "</get_logo_directoryResult>")
                ElseIf l_path = "/webradio/webradio.xml" Then
                    Return station_list()
                ElseIf l_path.StartsWith("/webradio/radio_logo/") AndAlso l_path.EndsWith(".jpg") Then
                    Dim l_station As XmlElement = find("num", Path.GetFileNameWithoutExtension(l_path))
                    If Not IsNothing(l_station) Then Return New cls_response(200, "image/jpeg", text_picture(l_station.GetAttribute("name"), 160, 120))
                End If
            Case "streams.webradio-service.example"
                If l_path.EndsWith(".pls") Then
                    Dim l_station As XmlElement = find("id", Path.GetFileNameWithoutExtension(l_path))
                    If Not IsNothing(l_station) Then Return playlist(l_station, vbLf)
                ElseIf l_path.EndsWith(".asx") Then
                    Dim l_station As XmlElement = find("id", Path.GetFileNameWithoutExtension(l_path))
                    If Not IsNothing(l_station) Then Return New cls_response(200, "video/x-ms-asf", "<ASX version=""3.0"">" & vbLf & "<Entry><Title>" & _
                        Security.SecurityElement.Escape(l_station.GetAttribute("name")) & "</Title><Ref href=""" & streams & l_station.GetAttribute("id") & """ /></Entry>" & vbLf & "</ASX>" & vbLf)
                Else
                    Dim l_station As XmlElement = find("id", l_path.Trim("/"c))
                    If Not IsNothing(l_station) AndAlso l_station.GetAttribute("id") = l_path.Trim("/"c) Then Return stream(l_station)
                End If
            Case "www.shoutcast.com"
                If l_path = "/directory/" Then Return directory(e_request.query("s"))
                If l_path = "/sbin/shoutcast-playlist.pls" Then
                    Dim l_station As XmlElement = find("id", e_request.query("rn"))
                    If Not IsNothing(l_station) Then Return playlist(l_station, vbCrLf)
                End If
        End Select
        Return not_found(e_request)
    End Function

    ''' <summary>
    ''' The stations with a number, as the DataSet the web radio reads (table 0: wr_num, wr_enable,
    ''' wr_nom, wr_category, wr_url).
    ''' </summary>
    Private Shared Function station_list() As cls_response
        Dim l_list As New StringBuilder("<?xml version=""1.0"" standalone=""yes""?>" & vbLf & "<NewDataSet>" & vbLf)
        For Each l_station As XmlElement In stations()
            If l_station.GetAttribute("num") = "" Then Continue For
            l_list.Append("  <Table>" & element("wr_num", l_station.GetAttribute("num")) & element("wr_enable", "true") & element("wr_nom", l_station.GetAttribute("name")) & _
                element("wr_category", l_station.GetAttribute("category")) & element("wr_url", streams & l_station.GetAttribute("id")) & "</Table>" & vbLf)
        Next
        Return New cls_response(200, "text/xml", l_list.Append("</NewDataSet>").ToString)
    End Function

    Private Shared Function element(ByVal e_name As String, ByVal e_value As String) As String
        Return "<" & e_name & ">" & Security.SecurityElement.Escape(e_value) & "</" & e_name & ">"
    End Function

    Private Shared Function playlist(ByVal e_station As XmlElement, ByVal e_line_end As String) As cls_response
        Return New cls_response(200, "audio/x-scpls", ("[playlist]" & vbLf & "NumberOfEntries=1" & vbLf & "File1=" & streams & e_station.GetAttribute("id") & vbLf & _
            "Title1=" & e_station.GetAttribute("name") & vbLf & "Length1=-1" & vbLf & "Version=2" & vbLf).Replace(vbLf, e_line_end))
    End Function

    ''' <summary>
    ''' The station's songs one after the other at its bit rate: silent MPEG frames, with the song's
    ''' "StreamTitle='Artist - Title';" in the metadata block that follows each icy-metaint bytes when
    ''' the song changes.
    ''' </summary>
    Private Shared Function stream(ByVal e_station As XmlElement) As cls_response
        Dim l_byte_rate As Integer = CInt(e_station.GetAttribute("bitrate")) * 125
        Dim l_titles As New List(Of String)
        For Each l_song As XmlElement In e_station.SelectNodes("song")
            For l_second As Integer = 1 To CInt(l_song.GetAttribute("seconds")) * l_byte_rate \ metaint
                l_titles.Add(l_song.GetAttribute("artist") & " - " & l_song.GetAttribute("title"))
            Next
        Next
        Dim l_body As New MemoryStream
        Dim l_audio(metaint - 1) As Byte
        For l_index As Integer = 0 To l_audio.Length - 1 Step 104
            l_audio(l_index) = &HFF
            l_audio(l_index + 1) = &HFB
            l_audio(l_index + 2) = &H10
        Next
        Dim l_last As String = ""
        For Each l_title As String In l_titles
            l_body.Write(l_audio, 0, l_audio.Length)
            If l_title = l_last Then
                l_body.WriteByte(0)
            Else
                Dim l_meta As Byte() = Encoding.UTF8.GetBytes("StreamTitle='" & l_title.Replace("'", "`") & "';")
                Dim l_blocks As Integer = (l_meta.Length + 15) \ 16
                l_body.WriteByte(CByte(l_blocks))
                l_body.Write(l_meta, 0, l_meta.Length)
                l_body.Write(New Byte(l_blocks * 16 - l_meta.Length - 1) {}, 0, l_blocks * 16 - l_meta.Length)
                l_last = l_title
            End If
        Next
        Dim l_response As New cls_response(200, "audio/mpeg", l_body.ToArray)
        l_response.headers("icy-name") = e_station.GetAttribute("name")
        l_response.headers("icy-genre") = e_station.GetAttribute("genre")
        l_response.headers("icy-br") = e_station.GetAttribute("bitrate")
        l_response.headers("icy-metaint") = metaint.ToString
        Return l_response
    End Function

    ''' <summary>
    ''' The stations whose name or genre holds the words searched, in the directory's page layout:
    ''' per station its tune-in link, genre, name and bit rate.
    ''' </summary>
    Private Shared Function directory(ByVal e_words As String) As cls_response
        Dim l_page As New StringBuilder("<html><body><table>" & vbLf)
        For Each l_station As XmlElement In stations()
            If e_words.Trim = "" OrElse (l_station.GetAttribute("name") & " " & l_station.GetAttribute("genre")).ToLower.IndexOf(e_words.Trim.ToLower) < 0 Then Continue For
            l_page.Append("<tr><td><a href=""sbin/shoutcast-playlist.pls?rn=" & l_station.GetAttribute("id") & "&file=filename.pls""><img src=""/images/tunein.gif"" border=""0"" width=""49"" height=""15""></a></td>")
            l_page.Append("<td><font size=""1""><b>[" & l_station.GetAttribute("genre") & "]</font></b></td>")
            l_page.Append("<td><a id=""listlinks"" target=""_scurl"" href=""" & streams & l_station.GetAttribute("id") & """>" & l_station.GetAttribute("name") & "</a></td>")
            l_page.Append("<td><font face=""Arial, Helvetica"" size=""2"" color=""#FFFFFF"">" & l_station.GetAttribute("bitrate") & "</font></td></tr>" & vbLf)
        Next
        Return New cls_response(200, "text/html", l_page.Append("</table></body></html>").ToString)
    End Function
End Class
