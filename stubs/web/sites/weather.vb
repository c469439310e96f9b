''' <summary>
''' The weather site the meteo module reads, built from web_data\weather\places.xml: the ten-day
''' forecast page of a city code (one row a day of its data, dated from today), the four search
''' steps of the city finder (continents, countries, regions, cities), and on the image host the
''' maps and their legends, drawn from the cities' forecasts.
''' </summary>
Public Class weather
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"fr.weather.com", "uk.weather.com", "espanol.weather.com", "i.fr.imwx.com"}
        End Get
    End Property

    Private Shared Function places() As XmlDocument
        Dim l_doc As New XmlDocument
        l_doc.Load(Path.Combine(data_path("weather"), "places.xml"))
        Return l_doc
    End Function

    ''' <summary>
    ''' The place of this kind (continent, country, region, city, map) whose e_key is e_value.
    ''' </summary>
    Private Shared Function find(ByVal e_doc As XmlDocument, ByVal e_kind As String, ByVal e_key As String, ByVal e_value As String) As XmlElement
        For Each l_place As XmlElement In e_doc.GetElementsByTagName(e_kind)
            If l_place.GetAttribute(e_key) = e_value Then Return l_place
        Next
        Return Nothing
    End Function

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_path As String = e_request.url.AbsolutePath
        If e_request.host = "i.fr.imwx.com" And l_path.StartsWith("/global/images/maps/") Then Return map(e_request)
        If l_path.StartsWith("/weather/10dayPrinterFriendly-") Then Return forecast(e_request)
        If l_path = "/search" Then Return search(e_request)
        Return not_found(e_request)
    End Function

    Private Shared Function forecast(ByVal e_request As cls_request) As cls_response
        Dim l_code As String = e_request.url.AbsolutePath.Substring(e_request.url.AbsolutePath.LastIndexOf("-") + 1)
        Dim l_city As XmlElement = find(places, "city", "code", l_code)
        If l_city Is Nothing Then Return New cls_response(200, "text/html", "<html><body><p>Aucun lieu ne correspond à " & l_code & ".</p></body></html>")
        Dim l_culture As New Globalization.CultureInfo(If(e_request.host.StartsWith("uk"), "en-GB", If(e_request.host.StartsWith("espanol"), "es-ES", "fr-FR")))
        Dim l_html As New StringBuilder("<html><head><title>" & l_city.GetAttribute("name") & "</title></head><body>" & vbLf)
        l_html.Append("<table cellpadding=""0"" cellspacing=""0"" class=""prntTbl"" width=""732"">" & vbLf)
        l_html.Append("<tr><th>Jour</th><th>Max/Min</th><th>Ciel</th><th>Description</th></tr>" & vbLf)
        Dim l_day As Date = Today
        For Each l_data As XmlElement In l_city.SelectNodes("day")
            l_html.Append("<tr>" & vbLf & "<td align=""center"" valign=""middle"">" & l_day.ToString("ddd d MMM", l_culture) & "</td>" & vbLf)
            l_html.Append("<td align=""center"" valign=""middle""><strong>" & l_data.GetAttribute("max") & "&deg;</strong>/" & l_data.GetAttribute("min") & "&deg;</td>" & vbLf)
            l_html.Append("<td style=""border-right: none;"" valign=""middle""><img class=""transparent"" align=""left"" img src=""http://i.fr.imwx.com/global/images/31x31/" & l_data.GetAttribute("icon") & ".png"" width=""31"" height=""31""  alt=""""></td>" & vbLf)
            l_html.Append("<td valign=""middle"">" & l_data.GetAttribute("text") & "</td>" & vbLf & "</tr>" & vbLf)
            l_day = l_day.AddDays(1)
        Next
        l_html.Append("</table></body></html>")
        Return New cls_response(200, "text/html", l_html.ToString)
    End Function

    ''' <summary>
    ''' A search step: the places it lists, as links of its search form (searchForm__4 the
    ''' continents, __2 the countries, __1 the regions) or, for the cities, as links to their page.
    ''' </summary>
    Private Shared Function search(ByVal e_request As cls_request) As cls_response
        Dim l_doc As XmlDocument = places()
        Dim l_html As New StringBuilder("<html><body>" & vbLf)
        Dim l_parent As XmlElement = Nothing
        Dim l_form As String = ""
        Select Case e_request.query("searchType")
            Case "3"
                If e_request.query("searchSourceType") = "5" Then
                    l_parent = l_doc.DocumentElement
                    l_form = "searchForm__4"
                Else
                    l_parent = find(l_doc, "country", "code", e_request.query("searchText"))
                    l_form = "searchForm__1"
                End If
            Case "4"
                l_parent = find(l_doc, "continent", "code", e_request.query("searchText"))
                l_form = "searchForm__2"
            Case "2"
                l_parent = find(l_doc, "region", "code", e_request.query("searchText"))
                If Not l_parent Is Nothing AndAlso CType(l_parent.ParentNode, XmlElement).GetAttribute("code") <> e_request.query("locationId") Then l_parent = Nothing
        End Select
        If Not l_parent Is Nothing Then
            For Each l_node As XmlNode In l_parent.ChildNodes
                Dim l_place As XmlElement = TryCast(l_node, XmlElement)
                If l_place Is Nothing OrElse l_place.Name = "map" Then Continue For
                If l_form = "" Then
                    l_html.Append("<a href=""/weather/today-" & l_place.GetAttribute("slug") & "-" & l_place.GetAttribute("code") & "?fromSearch=true"">" & l_place.GetAttribute("name") & "</a><br/>" & vbLf)
                Else
                    Dim l_location As String = If(l_form = "searchForm__4", "", l_place.GetAttribute("code"))
                    l_html.Append("<a href=""javascript:void(0);"" onclick=""document.forms['" & l_form & "'].elements['search_loc_id'].value='" & l_place.GetAttribute("code") & _
                        "';document.forms['" & l_form & "'].elements['search_location_id'].value='" & l_location & "';document.forms['" & l_form & "'].submit();return false;"" >" & _
                        l_place.GetAttribute("name") & "</a><br/>" & vbLf)
                End If
            Next
        End If
        l_html.Append("</body></html>")
        Return New cls_response(200, "text/html", l_html.ToString)
    End Function

    ''' <summary>
    ''' maps/&lt;name&gt;.png: the map's title and, for each city under its place, today's maximum
    ''' and minimum; maps/&lt;name&gt;_legend.png: its legend.
    ''' </summary>
    Private Shared Function map(ByVal e_request As cls_request) As cls_response
        Dim l_name As String = Path.GetFileNameWithoutExtension(e_request.url.AbsolutePath)
        Dim l_is_legend As Boolean = l_name.EndsWith("_legend")
        If l_is_legend Then l_name = l_name.Substring(0, l_name.Length - 7)
        Dim l_doc As XmlDocument = places()
        Dim l_map As XmlElement = find(l_doc, "map", "name", l_name)
        If l_map Is Nothing Then Return not_found(e_request)
        Dim l_lines As New List(Of String)
        If l_is_legend Then
            l_lines.Add(l_map.GetAttribute("legend"))
        Else
            l_lines.Add(l_map.GetAttribute("title"))
            Dim l_place As XmlElement = find(l_doc, "country", "code", l_map.GetAttribute("place"))
            If l_place Is Nothing Then l_place = find(l_doc, "continent", "code", l_map.GetAttribute("place"))
            If Not l_place Is Nothing Then
                For Each l_city As XmlElement In l_place.GetElementsByTagName("city")
                    Dim l_today As XmlElement = CType(l_city.SelectSingleNode("day"), XmlElement)
                    If Not l_today Is Nothing Then l_lines.Add(l_city.GetAttribute("name") & " : " & l_today.GetAttribute("max") & "° / " & l_today.GetAttribute("min") & "°")
                Next
            End If
        End If
        Using l_image As New Drawing.Bitmap(480, 20 + 26 * l_lines.Count), l_graphics As Drawing.Graphics = Drawing.Graphics.FromImage(l_image), _
              l_font As New Drawing.Font(Drawing.FontFamily.GenericSansSerif, 12), l_stream As New MemoryStream
            l_graphics.Clear(Drawing.Color.LightSkyBlue)
            For l_index As Integer = 0 To l_lines.Count - 1
                l_graphics.DrawString(l_lines(l_index), l_font, Drawing.Brushes.Black, 10, 10 + 26 * l_index)
            Next
            l_image.Save(l_stream, Drawing.Imaging.ImageFormat.Png)
            Return New cls_response(200, "image/png", l_stream.ToArray)
        End Using
    End Function
End Class
