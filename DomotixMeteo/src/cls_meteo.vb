' Looks up weather forecasts and walks a user through picking a city by downloading pages from the
' weather site and pulling values out of the HTML with regular expressions. find_meteo_code chains
' four lookups (continent, country, region and city), each fed by the code chosen at the step
' before, and leaves the chosen city's code and name in public fields. get_meteo takes such a city
' code, turns the ten-day page into cls_meteo_info objects and keeps them in a per-instance cache.
' cls_meteo_map separately loads a list of map images from an XML file into the typed collection
' col_meteo_map_item.
Imports ZalviVo
Imports System.Text.RegularExpressions
Imports System.xml
Imports System.IO

Public Class cls_meteo

#Region " Attributes "
    ''' <summary>
    ''' Cache from city code to the ArrayList of cls_meteo_info returned by get_meteo; entries live
    ''' as long as this instance and only non-empty results are stored.
    ''' </summary>
    Private t_meteo_forcasts As New Hashtable
    Public meteo_code As String
    Public city_name As String
    Private xml_country_path As String
    Private url_prefix As String
#End Region

#Region " Constructors "
    ''' <summary>
    ''' e_folder is joined directly to the file name, so it must end with a path separator. The
    ''' language from the translation settings picks the host prefix of forecast URLs; names other
    ''' than the three listed leave url_prefix unset.
    ''' </summary>
    Public Sub New(ByVal e_folder As String)
        xml_country_path = e_folder & "meteo_countries.xml"

        Select Case DomotixTools.cls_translation.get_language.ToLower
            Case "francais"
                url_prefix = "fr"
            Case "espanol"
                url_prefix = "espanol"
            Case "english"
                url_prefix = "uk"
        End Select
    End Sub

#End Region

#Region " Public methods "
    Public Function get_meteo(ByVal e_city_code As String) As ArrayList
        Dim ar_data As New ArrayList
        ' An empty code returns a new empty list without any download.
        If e_city_code = "" Then Return New ArrayList
        ' A cached list is returned as the same instance, so a caller that changes it changes the
        ' cache too.
        If t_meteo_forcasts.ContainsKey(e_city_code) Then Return CType(t_meteo_forcasts(e_city_code), ArrayList)

        Dim url As String = "http://" & url_prefix & ".weather.com/weather/10dayPrinterFriendly-XXX-" & e_city_code
        Dim html_data As String = DomotixTools.cls_http.instance.get_url(url)
        ' Everything before the forecast table is cut away so the row pattern only scans the
        ' table; a page without this exact table tag gives an empty list, which is not cached, so
        ' the next call downloads again.
        Dim start_index As Integer = html_data.IndexOf("<table cellpadding=""0"" cellspacing=""0"" class=""prntTbl"" width=""732"">")
        If start_index = -1 Then Return ar_data
        html_data = html_data.Substring(start_index)

        ' Each match is one forecast row. The groups used are 2 for the day, 4 for the bold
        ' maximum temperature, 5 for the text after it up to the cell end, 9 for the image file
        ' name without ".png", and 12 for the description. The [^<]* groups between tags absorb
        ' the whitespace and line breaks of the markup.
        Dim pattern As String = "<tr>([^<]*)<td align=""center"" valign=""middle"">([^<]*)</td>([^<]*)<td align=""center"" valign=""middle""><strong>([^<]*)</strong>([^<]*)</td>([^<]*)<td style=""border-right: none;"" valign=""middle"">([^<]*)<img class=""transparent"" align=""left"" img src=""http://i.fr.imwx.com/global/images/([^/]*)/([^/]*).png"" width=""31"" height=""31""  alt="""">([^<]*)</td>([^<]*)<td valign=""middle"">([^<]*)</td>"
        Dim regex_obj As New Regex(pattern, RegexOptions.IgnoreCase)


        If regex_obj.IsMatch(html_data) Then
            Dim j As Integer = 0
            For Each match As Match In regex_obj.Matches(html_data)
                Dim forecast As New cls_meteo_info
                ' Every captured value has carriage returns, line feeds and tabs removed and is
                ' then trimmed, since the cells span several lines.
                forecast.day = Trim(match.Groups(2).Value.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, ""))
                ' For example "25&deg;" gives "25°".
                forecast.temp_max = Trim(match.Groups(4).Value.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "")).Replace("&deg;", "°")
                ' The minimum cell follows a slash after the maximum, so the slash is dropped. For
                ' example "/14&deg;" gives "14°".
                forecast.temp_min = Trim(match.Groups(5).Value.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "")).Replace("&deg;", "°").Replace("/", "")
                forecast.description = Trim(match.Groups(12).Value.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, ""))
                ' weather_id is the image file name from the path, so ".../images/x/y.png" gives
                ' "y".
                forecast.weather_id = Trim(match.Groups(9).Value.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, ""))
                ar_data.Add(forecast)
                j += 1
            Next
        End If

        ' Removing an existing key first keeps Hashtable.Add from throwing on a duplicate; an
        ' empty list is never stored.
        If t_meteo_forcasts.ContainsKey(e_city_code) Then t_meteo_forcasts.Remove(e_city_code)
        If ar_data.Count > 0 Then t_meteo_forcasts.Add(e_city_code, ar_data)
        Return ar_data
    End Function

    ''' <summary>
    ''' Each of the four steps downloads its list using the code picked at the step before. At every
    ''' step an empty list shows a message and a choice of -1 means cancel; either ends the method
    ''' with False and leaves meteo_code and city_name unchanged.
    ''' </summary>
    Public Function find_meteo_code() As Boolean
        Dim ar_lettres As New ArrayList
        For i As Integer = Asc("A"c) To Asc("Z"c)
            ar_lettres.Add(Chr(i))
        Next

        Dim choosed_continent As cls_meteo_continent
        Dim choosed_country As cls_meteo_country
        Dim choosed_region As cls_meteo_region
        Dim choosed_city As cls_meteo_city

        Dim ar_continent As ArrayList = get_continent_list()
        If ar_continent.Count = 0 Then
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("meteo", "no_continent_found"))
            Return False
        End If
        Dim i_choice As Integer = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("meteo", "select_continent"), ar_continent)
        If i_choice = -1 Then Return False
        choosed_continent = CType(ar_continent(i_choice), cls_meteo_continent)

        Dim ar_country As ArrayList = get_country_list(choosed_continent)
        If ar_country.Count = 0 Then
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("meteo", "no_country"))
            Return False
        End If
        i_choice = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("meteo", "select_country"), ar_country)
        If i_choice = -1 Then Return False
        choosed_country = CType(ar_country(i_choice), cls_meteo_country)

        Dim ar_region As ArrayList = get_region_list(choosed_country)
        If ar_region.Count = 0 Then
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("meteo", "no_regions_for_this_country"))
            Return False
        End If
        i_choice = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("meteo", "select_region"), ar_region)
        If i_choice = -1 Then Return False
        choosed_region = CType(ar_region(i_choice), cls_meteo_region)

        ' Cities are searched with both the country code and the region code.
        Dim ar_city As ArrayList = get_city_list(choosed_country, choosed_region)
        If ar_city.Count = 0 Then
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("meteo", "no_city"))
            Return False
        End If
        i_choice = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("meteo", "select_city"), ar_city)
        If i_choice = -1 Then Return False
        choosed_city = CType(ar_city(i_choice), cls_meteo_city)

        ' These two fields are the method's output; the callers read them right after a True
        ' result.
        Me.meteo_code = choosed_city.code
        Me.city_name = choosed_city.name

        choosed_city = Nothing
        choosed_continent = Nothing
        choosed_country = Nothing
        choosed_region = Nothing
        GC.Collect()

        Return True
    End Function

 
#End Region

#Region " Private methods "
    ''' <summary>
    ''' Downloads the search results for one region of a country and returns cls_meteo_city objects.
    ''' A wait dialog is shown during the download and parsing and closed before returning, also
    ''' when no city matches.
    ''' </summary>
    Private Function get_city_list(ByVal e_country As cls_meteo_country, ByVal e_region As cls_meteo_region) As ArrayList
        ZalviVo.cls_binder.dialog_manager.show_wait("Récupération de la liste des villes")
        Dim url As String = "http://fr.weather.com/search?locationId=" & e_country.code & "&sourcePageId=7&searchText=" & e_region.code & "&searchType=2&searchSourceType=2&localeCode=fr_FR&gprId="
        Dim html_data As String = DomotixTools.cls_http.instance.get_url(url)

        Dim ar_data As New ArrayList
        ' The "." before fromSearch stands for the "?" of the query string, and group 1 stops at
        ' that "?", so it holds the path after "today-".
        Dim pattern As String = "<a href=""/weather/today-([^?]*).fromSearch=true"">([^<]*)</a>"
        Dim regex_obj As New Regex(pattern, RegexOptions.IgnoreCase)
        If regex_obj.IsMatch(html_data) Then
            For Each match As Match In regex_obj.Matches(html_data)
                Dim city As New cls_meteo_city
                city.code = match.Groups(1).Value.ToString
                ' Only the text after the last hyphen is kept as the code, so a captured "a-b-c"
                ' gives "c". Text without a hyphen is kept whole, because LastIndexOf gives -1 and
                ' Substring(0) is used.
                city.code = city.code.Substring(city.code.LastIndexOf("-") + 1)
                city.name = match.Groups(2).Value.ToString
                ar_data.Add(city)
            Next
        End If

        ZalviVo.cls_binder.dialog_manager.close_wait()
        Return ar_data
    End Function

    ''' <summary>
    ''' Lists the countries of a continent by searching with the continent code. This pattern is
    ''' case-sensitive, unlike the forecast and city patterns.
    ''' </summary>
    Private Function get_country_list(ByVal e_continent As cls_meteo_continent) As ArrayList
        ZalviVo.cls_binder.dialog_manager.show_wait("Récupération de la liste des pays")

        Dim ar_data As New ArrayList
        Dim url As String = "http://fr.weather.com/search?locationId=&sourcePageId=7&searchText=" & e_continent.code & "&searchType=4&searchSourceType=2&localeCode=fr_FR&gprId=*"
        Dim html_data As String = DomotixTools.cls_http.instance.get_url(url)
        ' Each "." here stands for one character of the JavaScript link, such as the parentheses
        ' of "void(0)" and the brackets around the form names. Group 1 is the country code, group
        ' 3 the link text used as the name, and group 2 is matched but not stored.
        Dim pattern As String = "<a href=""javascript:void.0.;"" onclick=""document.forms.'searchForm__2'..elements.'search_loc_id'..value='([^']*)';document.forms.'searchForm__2'..elements.'search_location_id'..value='([^']*)';document.forms.'searchForm__2'..submit..;return false;"" >([^<]*)</a>"
        Dim regex_obj As New Regex(pattern)
        If regex_obj.IsMatch(html_data) Then
            For Each match As Match In regex_obj.Matches(html_data)
                Dim country As New cls_meteo_country
                country.code = match.Groups(1).Value.ToString
                country.name = match.Groups(3).Value.ToString
                ar_data.Add(country)
            Next
        End If

        ZalviVo.cls_binder.dialog_manager.close_wait()
        Return ar_data
    End Function

    ''' <summary>
    ''' Lists continents from a fixed search with "*" as the search text. Group 1 is the continent
    ''' code later passed to get_country_list and group 2 its name; "void..." accepts any three
    ''' characters after "void".
    ''' </summary>
    Private Function get_continent_list() As ArrayList
        Dim ar_continent As New ArrayList
        ZalviVo.cls_binder.dialog_manager.show_wait("Récupération de la liste des continents")
        Dim url As String = "http://fr.weather.com/search?searchSourceType=5&sourcePageId=7&localeCode=fr_FR&searchType=3&locationId=&searchText=*"
        Dim html_data As String = DomotixTools.cls_http.instance.get_url(url)
        Dim pattern As String = "<a href=""javascript:void...;"" onclick=""document.forms.'searchForm__4'..elements.'search_loc_id'..value='([^']*)';document.forms.'searchForm__4'..elements.'search_location_id'..value='';document.forms.'searchForm__4'..submit..;return false;"" >([^<]*)</a>"
        Dim regex_obj As New Regex(pattern)
        If regex_obj.IsMatch(html_data) Then
            For Each match As Match In regex_obj.Matches(html_data)
                Dim continent As New cls_meteo_continent
                continent.name = match.Groups(2).ToString
                continent.code = match.Groups(1).ToString
                ar_continent.Add(continent)
            Next
        End If
        ZalviVo.cls_binder.dialog_manager.close_wait()
        Return ar_continent
    End Function

    ''' <summary>
    ''' Lists the regions of a country by searching with the country code; the code is taken from
    ''' group 1 and the name from group 3.
    ''' </summary>
    Public Function get_region_list(ByVal e_country As cls_meteo_country) As ArrayList
        Dim ar_data As New ArrayList
        ZalviVo.cls_binder.dialog_manager.show_wait("Récupération de la liste des régions")
        Dim url As String = "http://fr.weather.com/search?sourcePageId=7&searchText=" & e_country.code & "&searchType=3&searchSourceType=2&localeCode=fr_FR"
        Dim html_data As String = DomotixTools.cls_http.instance.get_url(url)
        Dim pattern As String = "<a href=""javascript:void.0.;"" onclick=""document.forms.'searchForm__1'..elements.'search_loc_id'..value='([^<]*)';document.forms.'searchForm__1'..elements.'search_location_id'..value='([^<]*)';document.forms.'searchForm__1'..submit..;return false;"" >([^<]*)</a>"
        Dim regex_obj As New Regex(pattern)
        If regex_obj.IsMatch(html_data) Then
            For Each match As Match In regex_obj.Matches(html_data)
                Dim region As New cls_meteo_region
                region.code = match.Groups(1).Value.ToString
                region.name = match.Groups(3).Value.ToString
                ar_data.Add(region)
            Next
        End If
        ZalviVo.cls_binder.dialog_manager.close_wait()
        Return ar_data
    End Function
#End Region

End Class




''' <summary>
''' Holds one forecast day as display strings; get_meteo fills day, temp_max, temp_min, description
''' and weather_id.
''' </summary>
Public Class cls_meteo_info
#Region " Attributes "
    Public day As String
    Public temp_max As String
    Public temp_min As String
    Public city_name As String
    Public uv_level As String
    Public description As String
    Public weather_id As String

#End Region

#Region " Constructors "
#End Region

#Region " Public methods "
#End Region

#Region " Private methods "
#End Region
End Class

''' <summary>
''' Pairs a display name with the code used for the forecast lookup in get_meteo; ToString returns
''' the name rather than the type name.
''' </summary>
Public Class cls_meteo_city

#Region " Attributes "
    Public name As String
    Public code As String
#End Region

#Region " Constructors "
    Public Sub New(ByVal e_name As String, ByVal e_code As String)
        Me.name = e_name
        Me.code = e_code
    End Sub
    Public Sub New()

    End Sub
#End Region

#Region " Public methods "
    Public Overrides Function ToString() As String
        Return Me.name
    End Function
#End Region

#Region " Private methods "
#End Region

End Class


''' <summary>
''' Country picked in find_meteo_code; its code is passed to get_region_list and get_city_list, and
''' ToString returns the name.
''' </summary>
Public Class cls_meteo_country

#Region " Attributes "
    Public name As String
    Public code As String
#End Region

#Region " Constructors "
    Public Sub New(ByVal e_name As String, ByVal e_code As String)
        Me.name = e_name
        Me.code = e_code
    End Sub
    Public Sub New()

    End Sub
#End Region

#Region " Public methods "
    Public Overrides Function ToString() As String
        Return Me.name
    End Function
#End Region

#Region " Private methods "
#End Region

End Class


''' <summary>
''' Region picked in find_meteo_code; its code becomes the search text of get_city_list.
''' </summary>
Public Class cls_meteo_region

#Region " Attributes "
    Public name As String
    Public code As String
#End Region

#Region " Constructors "
    Public Sub New(ByVal e_name As String, ByVal e_code As String)
        Me.name = e_name
        Me.code = e_code
    End Sub
    Public Sub New()

    End Sub
#End Region

#Region " Public methods "
    Public Overrides Function ToString() As String
        Return Me.name
    End Function
#End Region

#Region " Private methods "
#End Region

End Class

''' <summary>
''' Continent picked in find_meteo_code; its code becomes the search text of get_country_list.
''' </summary>
Public Class cls_meteo_continent

#Region " Attributes "
    Public name As String
    Public code As String
#End Region

#Region " Constructors "
    Public Sub New(ByVal e_name As String, ByVal e_code As String)
        Me.name = e_name
        Me.code = e_code
    End Sub
    Public Sub New()

    End Sub
#End Region

#Region " Public methods "
    Public Overrides Function ToString() As String
        Return Me.name
    End Function
#End Region

#Region " Private methods "
#End Region

End Class


Public Class cls_meteo_map

#Region " Attributes "
    Private xmldoc As XmlDocument
    Public maps As New col_meteo_map_item
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Reads meteo_maps.xml from e_directory, which must end with a path separator; a missing file
    ''' leaves maps empty. Every child of the root element must carry img, legend and caption
    ''' attributes, since reading Value of an absent attribute throws a NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal e_directory As String)
        Dim xml_path As String = e_directory & "meteo_maps.xml"
        If System.IO.File.Exists(xml_path) = True Then
            xmldoc = New XmlDocument
            xmldoc.Load(xml_path)

            For Each x_node As XmlNode In xmldoc.DocumentElement.ChildNodes
                Dim map_item As New cls_meteo_map_item
                map_item.map_url = x_node.Attributes("img").Value
                map_item.legend_url = x_node.Attributes("legend").Value
                map_item.caption = x_node.Attributes("caption").Value
                maps.add(map_item)
            Next
        End If
    End Sub
#End Region

#Region " Public methods "
#End Region

#Region " Private methods "
#End Region

End Class


''' <summary>
''' One map entry holding the image URL, the legend URL and the caption, as read from the XML
''' attributes.
''' </summary>
Public Class cls_meteo_map_item

#Region " Attributes "
    Public map_url As String
    Public legend_url As String
    Public caption As String
#End Region

#Region " Constructors "
    Public Sub New()

    End Sub
#End Region

#Region " Public methods "
#End Region

#Region " Private methods "
#End Region
End Class


''' <summary>
''' Typed list of cls_meteo_map_item over CollectionBase.InnerList. The indexer casts on read and
''' throws ArgumentOutOfRangeException for an index outside 0 to Count-1.
''' </summary>
Public Class col_meteo_map_item
    Inherits System.Collections.CollectionBase

#Region " Attributes "
#End Region

#Region " Constructors "
    Public Sub New()

    End Sub
#End Region

#Region " Public methods "
    Default Public Property item(ByVal e_index As Integer) As cls_meteo_map_item
        Get
            Return CType(InnerList(e_index), cls_meteo_map_item)
        End Get
        Set(ByVal value As cls_meteo_map_item)
            InnerList(e_index) = value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_meteo_map_item)
        InnerList.Add(e_value)
    End Sub
#End Region

#Region " Private methods "
#End Region

End Class
