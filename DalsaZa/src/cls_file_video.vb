' Looks up film metadata on a web film site through two scrapers that share one abstract contract:
' a Spanish-language site and a French-language site. First, get_propositions turns a file name
' into a search query, fetches the results page and returns candidate films with their site
' numbers. Next, the chosen number is passed to set_informations of the same scraper, which
' fetches that film's page and fills a cls_movie_tags using regexes and string offsets.
' cls_film_search_manager picks the scraper from the interface language, and cls_movie_list keeps
' the candidates in page order.
Imports System.Text.RegularExpressions
Imports DomotixTools

''' <summary>
''' The contract has two steps: the num that get_propositions stores on each candidate is the
''' e_film_num that set_informations of the same subclass expects.
''' </summary>
Public MustInherit Class cls_film_search_base
    Public MustOverride Function get_propositions(ByVal e_title As String) As cls_movie_list

    Public MustOverride Function set_informations(ByVal e_film_num As Integer) As cls_movie_tags
End Class

Public Class cls_film_search_es
    Inherits cls_film_search_base


    Public Overrides Function get_propositions(ByVal e_title As String) As cls_movie_list

        Dim result As New cls_movie_list()
        Dim buffer As String

        ' Only the last extension is dropped. For example, "My.Movie.xvid.avi" becomes
        ' "My.Movie.xvid", and the replacements below then give "My Movie " before URL encoding.
        If e_title.LastIndexOf(".") > -1 Then
            e_title = e_title.Substring(0, e_title.LastIndexOf("."))
        End If

        e_title = e_title.Replace("_", " ").Replace(".", " ")
        ' These removals are case-sensitive, so "XviD" or "DVD" stay in the query.
        e_title = e_title.Replace("xvid", "").Replace("dvd", "").Replace("ripped", "")
        Dim url As String = "http://www.alpacine.com/buscar/?buscar=" & Web.HttpUtility.UrlEncode(e_title)
        ' The fetch sits outside the Try below, so errors from it reach the caller; only errors
        ' raised while parsing are logged here.
        buffer = cls_http.instance.get_url(url)
        Try

            ' Each result link gives the film number in group 1 and its title text in group 2, and
            ' candidates are added in page order.
            Dim reg As New Regex("<a href=""http://www.alpacine.com/pelicula/(\d*)/"">([^<]*)</a>", RegexOptions.IgnoreCase)

            If reg.IsMatch(buffer) = True Then
                Dim match As Match
                For Each match In reg.Matches(buffer)

                    Dim movie_tags As New cls_movie_tags()
                    ' CInt throws on an empty group 1; the Catch then logs it, and the films added
                    ' before that point are still returned.
                    movie_tags.num = CInt(match.Groups.Item(1).Value)
                    movie_tags.title = cls_http.remove_html_tags(match.Groups.Item(2).Value)
                    result.add(movie_tags)

                Next
            End If
        Catch ex As Exception
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur lors de la récupération des infos d'un film (en es) " & ex.Message)
        End Try

        Return result

    End Function

    Public Overrides Function set_informations(ByVal e_film_num As Integer) As cls_movie_tags
        Dim result As New cls_movie_tags()
        ' The page URL is stored in the result, so the caller gets it even when none of the fields
        ' below match.
        result.url = "http://www.alpacine.com/pelicula/" & e_film_num.ToString & "/"

        ' Every field below is optional: a regex or marker that does not match leaves that
        ' property unset, and this method catches no exceptions.
        Dim buffer As String = cls_http.instance.get_url(result.url)

        Dim reg As New Regex("<span class=""titulo"">Título original:</span>([^<]*)</div>", RegexOptions.IgnoreCase)


        Dim match As Match = reg.Match(buffer)


        If match.Success = True Then
            ' &nbsp; entities are removed from every captured field that goes through this
            ' Replace.
            result.title = match.Groups(1).Value.Replace("&nbsp;", "")
        End If

        ' The dot stands for any single character where the accented letter sits; a match of "120"
        ' is stored as "120min".
        reg = New Regex("Duraci.n:</span> (\d*) minutos</div>", RegexOptions.IgnoreCase)

        match = reg.Match(buffer)
        If match.Success = True Then
            result.duration = match.Groups(1).Value.Replace("&nbsp;", "") & "min"
        End If
        'Realisateur
        reg = New Regex("Direcci.n:</div><div class=""cuerpo""><a href=""http://www.alpacine.com/celebridad/(\d*)/"">([^<]*)</a>", RegexOptions.IgnoreCase)


        match = reg.Match(buffer)
        If match.Success = True Then
            ' Group 1 is the person's site number and is ignored; group 2 is the displayed name.
            result.realisator = match.Groups(2).Value.Replace("&nbsp;", "")
        End If
        'Acteurs
        Dim current_position As Integer = buffer.IndexOf("<div class=""titulo"">Interpretaci")
        If current_position > -1 Then
            ' Moves 35 characters on from the start of the marker, which is past the marker text,
            ' to where the cast block begins; the block runs to the next "clear" div.
            current_position += 35

            Dim beg_desc_position As Integer = buffer.IndexOf("<div class=""clear"">", current_position)
            ' Requiring the end to come after the start also rejects a missing end marker (-1).
            If beg_desc_position > current_position Then
                result.actors = buffer.Substring(current_position, beg_desc_position - current_position)
                ' Each cast entry sits in its own div, so these boundaries become " , " separators
                ' before entities are decoded and tags are removed.
                result.actors = result.actors.Replace("</div><div>", " , ")
                result.actors = cls_http.replace_html_entities(result.actors)
                result.actors = cls_http.remove_html_tags(result.actors)
            End If

        End If

        'Genre
        reg = New Regex("Género:</span> <a href=""http://www.alpacine.com/peliculas/generos/(\d*)/"">([^<]*)</a>", RegexOptions.IgnoreCase)

        match = reg.Match(buffer)

        If match.Success = True Then
            result.category = cls_http.replace_html_entities(match.Groups(2).Value.Replace("&nbsp;", ""))
        End If

        'Annee
        reg = New Regex("<title>([^(]*).(\d*)", RegexOptions.IgnoreCase)
        ' Group 1 takes everything before the first "(", the dot skips that one character, and
        ' group 2 takes the digits after it: "<title>Film (1999)" gives "1999". IsNumeric rejects
        ' an empty group 2.
        match = reg.Match(buffer)

        If match.Success = True AndAlso IsNumeric(match.Groups(2).Value) Then
            result.year = match.Groups(2).Value
        End If

        'Synopsis
        current_position = buffer.IndexOf("Sinopsis:</div><div class=""cuerpo"">")

        If current_position > -1 Then
            ' 35 is the length of the Sinopsis marker, so the synopsis starts right after it and
            ' ends at the next closing div.
            current_position += 35
            Dim end_position As Integer = buffer.IndexOf("</div>", current_position)
            If end_position > current_position Then
                result.synopsis = buffer.Substring(current_position, end_position - current_position)
                result.synopsis = cls_http.replace_html_entities(result.synopsis)
                result.synopsis = cls_http.remove_html_tags(result.synopsis)
            End If

        End If

        'image
        reg = New Regex("src=""http://img.alpacine.com/carteles/([^-]*)-150.jpg", RegexOptions.IgnoreCase)
        match = reg.Match(buffer)

        If match.Success = True Then
            ' The poster URL is rebuilt from the captured id, placed between the same fixed prefix
            ' and suffix that the regex matched.
            Dim image_url As String = "http://img.alpacine.com/carteles/" & match.Groups(1).Value & "-150.jpg"
            result.image = cls_http.instance.get_picture(image_url, False)

        End If

        Return result
    End Function
End Class


Public Class cls_film_search_fr
    Inherits cls_film_search_base


    Public Overrides Function get_propositions(ByVal e_title As String) As cls_movie_list

        Dim result As New cls_movie_list()
        Dim buffer As String

        If e_title.LastIndexOf(".") > -1 Then
            e_title = e_title.Substring(0, e_title.LastIndexOf("."))
        End If

        ' Unlike the Spanish search, apostrophes also become spaces here.
        e_title = e_title.Replace("_", " ").Replace(".", " ").Replace("'", " ")
        e_title = e_title.Replace("xvid", "").Replace("dvd", "").Replace("ripped", "")
        Dim url As String = "http://www.allocine.fr/recherche/?motcle=" & Web.HttpUtility.UrlEncode(e_title) & "&f=3&rub=1"
        buffer = cls_http.instance.get_url(url)

        ' Bold tags are removed first, so highlighted search words inside a title do not cut off
        ' the [^<]* title capture.
        buffer = buffer.Replace("<b>", "").Replace("</b>", "")
        Try


            ' The link class is "link" followed by one digit; number and title are captured as in
            ' the Spanish search.
            Dim reg As New Regex("<a href=""/film/fichefilm_gen_cfilm=(\d*).html"" class=""link\d"">([^<]*)</a>", RegexOptions.IgnoreCase)
            If reg.IsMatch(buffer) = True Then

                Dim match As Match
                For Each match In reg.Matches(buffer)

                    Dim movie_tags As New cls_movie_tags()
                    movie_tags.num = CInt(match.Groups.Item(1).Value)
                    movie_tags.title = cls_http.remove_html_tags(match.Groups.Item(2).Value)
                    result.add(movie_tags)

                Next
            End If
            ' Year headings are paired with films by position: the nth year found is appended to
            ' the nth film's title, so "Alien" becomes "Alien (1979)". Years beyond the number of
            ' films are skipped, but num_title still advances for each heading.
            reg = New Regex("<h4 style=""color: #808080"">(\d\d\d\d)</h4>")
            Dim num_title As Integer = 0
            If reg.IsMatch(buffer) = True Then


                Dim match As Match
                For Each match In reg.Matches(buffer)
                    If IsNumeric(match.Groups.Item(1).Value) And num_title < result.Count Then
                        Dim movie_tags As cls_movie_tags = result.item(num_title)
                        movie_tags.title &= " (" & CInt(match.Groups.Item(1).Value) & ")"
                    End If
                    num_title += 1
                Next
            End If
        Catch ex As Exception
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur lors de la récupération des infos d'un film: " & ex.Message)
        End Try

        Return result

    End Function

    Public Overrides Function set_informations(ByVal e_film_num As Integer) As cls_movie_tags
        Dim result As New cls_movie_tags()
        ' The film number is concatenated directly into the page URL, which is kept on the result.
        result.url = "http://www.allocine.fr/film/fichefilm_gen_cfilm=" & e_film_num & ".html"


        Dim buffer As String = cls_http.instance.get_url(result.url)

        ' The whole HTML title is used as the film title, with no cleanup.
        Dim reg As New Regex("<title>([^<]*)</title>", RegexOptions.IgnoreCase)
        Dim match As Match = reg.Match(buffer)

        If match.Success = True Then
            result.title = match.Groups(1).Value
        End If

        ' Only the first genre link is used; group 3 is its visible text.
        reg = New Regex("<a href=""/film/alaffiche_genre_gen_genre=(\d*)&genretxt=([^.]*).html"" class=""link1"">([^<]*)</a>", RegexOptions.IgnoreCase)
        match = reg.Match(buffer)

        If match.Success = True Then
            result.category = match.Groups(3).Value
        End If


        ' Duration keeps the page's own wording without &nbsp;, unlike the Spanish scraper, which
        ' appends "min".
        reg = New Regex("<h4>Dur.e :([^<]*)</h4>", RegexOptions.IgnoreCase)
        match = reg.Match(buffer)
        If match.Success = True Then
            result.duration = match.Groups(1).Value.Replace("&nbsp;", "")
        End If

        reg = New Regex("<h4>Ann.e de production : (\d*)</h4>", RegexOptions.IgnoreCase)
        match = reg.Match(buffer)
        If match.Success = True Then
            ' An empty digit group makes CInt throw, and nothing in this method catches it.
            result.year = CInt(match.Groups(1).Value)
        End If

        'realisateur
        Dim current_position As Integer = buffer.IndexOf("<h4>Réalisé par") + Len("<h4>Réalisé par")
        Dim end_position As Integer = buffer.IndexOf("Avec", current_position)
        ' If the marker is missing, IndexOf gives -1 and current_position becomes 14, because the
        ' marker is 15 characters long; the > 200 test rejects that case. The < 500 test rejects
        ' an "Avec" that is far away. The text between them is tag-stripped and trimmed.
        If current_position < end_position And current_position > 200 And end_position - current_position < 500 Then
            result.realisator = cls_http.remove_html_tags(buffer.Substring(current_position, end_position - current_position)).Trim(" ")
        End If
        'Acteur
        reg = New Regex("<h4>Avec ([^&]*)&", RegexOptions.IgnoreCase)
        ' The actor list ends at the first "&", which is usually an entity such as &nbsp;.
        match = reg.Match(buffer)

        If match.Success = True Then
            result.actors = cls_http.remove_html_tags(match.Groups(1).Value)
        End If

        'Synopsis
        reg = New Regex("<td valign=""top"" style=""padding:10 0 0 0""><div align=""justify""><h4>([^<]*)", RegexOptions.IgnoreCase)
        ' The synopsis is the text up to the first tag after the justified h4, so a synopsis that
        ' contains markup is cut at that point.
        match = reg.Match(buffer)

        If match.Success = True Then
            result.synopsis = cls_http.remove_html_tags(match.Groups(1).Value)
        End If

        'Image
        reg = New Regex("<td valign=""top"" width=""120"">([^<]*)<img src=""([^""]*)"" border=""0"" alt="""" class=""affichette"" />", RegexOptions.IgnoreCase)

        ' Group 2 is the poster's full src and is used as-is; group 1 allows some text before the
        ' img tag.
        match = reg.Match(buffer)

        If match.Success = True Then
            Dim image_url As String = match.Groups(2).Value

            result.image = cls_http.instance.get_picture(image_url, False)
        End If

        Return result
    End Function
End Class


Public Class cls_film_search_manager
    Public current_source As cls_film_search_base
    Public Sub New(ByVal e_language As DomotixTools.cls_translation.enum_languages)
        ' Only espanol selects the Spanish scraper; every other language value falls back to the
        ' French one.
        Select Case e_language
            Case cls_translation.enum_languages.espanol
                current_source = New cls_film_search_es


            Case Else
                current_source = New cls_film_search_fr()

        End Select

    End Sub
End Class

''' <summary>
''' A typed list over CollectionBase's inner list. Indices follow insertion order, which the year
''' pairing in the French search relies on.
''' </summary>
Public Class cls_movie_list
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_movie_tags
        Get
            Return CType(InnerList.Item(e_index), cls_movie_tags)
        End Get
        Set(ByVal Value As cls_movie_tags)
            InnerList.Item(e_index) = Value
        End Set
    End Property


    Public Sub [add](ByVal e_value As cls_movie_tags)
        InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Returns titles only, in list order, so an index chosen in this list is the same index in
    ''' this collection.
    ''' </summary>
    Public Function return_movie_list_as_arraylist() As ArrayList
        Dim arr As New ArrayList
        Dim movie As cls_movie_tags
        For Each movie In List
            arr.Add(movie.title)
        Next
        Return arr
    End Function
End Class
