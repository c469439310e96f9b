' Scrapes a French film website over HTTP to search films by title, fill in one film's details and
' list a week's new releases. Both list methods pull numeric film ids out of links to the film's
' detail page. The weekly listing passes each id to set_informations, so it makes one page request
' per film plus a poster download. All requests go through cls_http, and results come back as
' cls_movie_tags collected in a cls_movie_list; the methods are Shared and keep no state between
' calls.
Imports DomotixTools


Public Class cls_film_search


    ''' <summary>
    ''' Chooses which Wednesday get_new_film_for_week uses to pick the weekly release page.
    ''' </summary>
    Public Enum enum_cinema_week
        current
        [next]
    End Enum

    Public Shared Function get_propositions(ByVal e_title As String) As cls_movie_list

        ' Drops the text after the last dot, then turns underscores and remaining dots into
        ' spaces, so "Le_Film.2005.avi" becomes "Le Film 2005".
        If e_title.LastIndexOf(".") > -1 Then e_title = e_title.Substring(0, e_title.LastIndexOf("."))

        e_title = e_title.Replace("_", " ").Replace(".", " ")
        Dim url As String = "http://www.allocine.fr/recherche/?motcle=" & Web.HttpUtility.UrlEncode(e_title) & "&f=3&rub=1"
        Dim html As String = cls_http.get_url(url)
        Dim ret As cls_movie_list = New cls_movie_list

        ' Group 1 is the film id and group 2 the link text, which may hold inner markup and is
        ' therefore stripped of tags; with no match the returned list is empty.
        Dim reg As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("<a href=""/film/fichefilm_gen_cfilm=(\d*).html"" class=""link1"">(.*?)</a>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If reg.IsMatch(html) Then
            Dim match As Text.RegularExpressions.Match
            For Each match In reg.Matches(html)
                Dim info As cls_movie_tags = New cls_movie_tags
                info.num = CInt(match.Groups(1).Value)
                info.title = cls_http.remove_html_tags(match.Groups(2).Value)
                ret.add(info)
            Next
        End If

        Return (ret)

    End Function

    ''' <summary>
    ''' Each field is matched on its own, and only its first occurrence is used; a pattern that
    ''' finds nothing leaves that field unset instead of stopping the method.
    ''' </summary>
    Public Shared Function set_informations(ByVal e_film_num As Integer) As cls_movie_tags

        Dim ret As New cls_movie_tags
        Dim url_html, url_picture As String
        Dim myReg As Text.RegularExpressions.Regex
        Dim myMatch As Text.RegularExpressions.Match

        'Téléchargement de la page html contenant les informations
        ret.url = "http://www.allocine.fr/film/fichefilm_gen_cfilm=" & CStr(e_film_num) & ".html"
        url_html = cls_http.get_url(ret.url)


        myReg = New Text.RegularExpressions.Regex("<title>([^<]*)</title>", Text.RegularExpressions.RegexOptions.IgnoreCase)
        myMatch = myReg.Match(url_html)
        If myMatch.Success Then
            ret.title = myMatch.Groups(1).Value
        End If

        ' Only group 3, the shown genre name, is kept, taken from the first genre link on the
        ' page.
        myReg = New Text.RegularExpressions.Regex("<a href=""/film/alaffiche_genre_gen_genre=(\d*)&genretxt=([^.]*).html"" class=""link1"">([^<]*)</a>", Text.RegularExpressions.RegexOptions.IgnoreCase)
        myMatch = myReg.Match(url_html)
        If myMatch.Success Then
            ret.category = myMatch.Groups(3).Value
        End If

        ' The "." in these patterns matches any single character, so the accented letters match
        ' whatever encoding the page was decoded with.
        myReg = New Text.RegularExpressions.Regex("<h4>Dur.e :([^<]*)</h4>", Text.RegularExpressions.RegexOptions.IgnoreCase)
        myMatch = myReg.Match(url_html)
        If myMatch.Success Then
            ret.duration = myMatch.Groups(1).Value.Replace("&nbsp;", "")
        End If

        myReg = New Text.RegularExpressions.Regex("<h4>Ann.e de production : (\d*)</h4>", Text.RegularExpressions.RegexOptions.IgnoreCase)
        myMatch = myReg.Match(url_html)
        If myMatch.Success Then
            ret.year = CInt(myMatch.Groups(1).Value)
        End If

        ' The capture stops at the first "&", such as the "&nbsp;" that follows the name.
        myReg = New Text.RegularExpressions.Regex("<h4>R.alis. par ([^&]*)&", Text.RegularExpressions.RegexOptions.IgnoreCase)
        myMatch = myReg.Match(url_html)
        If myMatch.Success Then
            ret.realisator = cls_http.remove_html_tags(myMatch.Groups(1).Value)
        End If

        myReg = New Text.RegularExpressions.Regex("<h4>Avec ([^&]*)&", Text.RegularExpressions.RegexOptions.IgnoreCase)
        myMatch = myReg.Match(url_html)
        If myMatch.Success Then
            ret.actors = cls_http.remove_html_tags(myMatch.Groups(1).Value)
        End If

        ' The synopsis capture ends at the first tag, so only the text before any markup is kept.
        myReg = New Text.RegularExpressions.Regex("<td valign=""top"" style=""padding:10 0 0 0""><div align=""justify""><h4>([^<]*)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        myMatch = myReg.Match(url_html)
        If myMatch.Success Then
            ret.synopsis = cls_http.remove_html_tags(myMatch.Groups(1).Value)
        End If

        ' Group 2 is the poster's source address; the image is downloaded only when this pattern
        ' matches, otherwise image stays unset.
        myReg = New Text.RegularExpressions.Regex("<td valign=""top"" width=""120"">([^<]*)<img src=""([^""]*)"" border=""0"" alt="""" class=""affichette"" />", Text.RegularExpressions.RegexOptions.IgnoreCase)
        myMatch = myReg.Match(url_html)
        If myMatch.Success Then
            url_picture = myMatch.Groups(2).Value

            ' Téléchargement de la photo du film
            ret.image = cls_http.get_picture(url_picture)
        End If

        Return (ret)

    End Function

    ''' <summary>
    ''' Finds the release Wednesday: for current, one day is added and then days are removed until
    ''' Wednesday, so a Wednesday gives that same day and a Tuesday gives the Wednesday six days
    ''' earlier; for next, it always moves at least one day forward, so a Wednesday gives the one
    ''' seven days later and a Tuesday gives the next day.
    ''' </summary>
    Public Shared Function get_new_film_for_week(ByVal e_week As enum_cinema_week) As cls_movie_list

        Dim dte As Date = Now

        Select Case e_week
            Case enum_cinema_week.current
                dte = dte.AddDays(1)
                Do
                    dte = dte.AddDays(-1)
                Loop While dte.DayOfWeek <> DayOfWeek.Wednesday
            Case enum_cinema_week.next
                Do
                    dte = dte.AddDays(1)
                Loop While dte.DayOfWeek <> DayOfWeek.Wednesday
        End Select

        ' The site's dates are day first (dd/MM/yyyy), whatever the machine's culture.
        Dim url As String = "http://www.allocine.fr/film/agenda_gen_date=" & dte.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & ".html"
        Dim html As String = cls_http.get_url(url)
        Dim ret As cls_movie_list = New cls_movie_list

        ' Here the class attribute comes before href, the reverse of the search page pattern; each
        ' match costs a full set_informations call.
        Dim reg As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("<a class=""link1"" href=""/film/fichefilm_gen_cfilm=(\d*).html"">([^<]*)</a>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If reg.IsMatch(html) Then
            Dim match As Text.RegularExpressions.Match
            For Each match In reg.Matches(html)
                Dim info As cls_movie_tags = cls_film_search.set_informations(CInt(match.Groups(1).Value))
                ret.add(info)
            Next
        End If

        Return (ret)

    End Function

End Class
