' Scrapes a French cinema listings website with regular expressions to search films by title, fill
' a film record from its page, list a week's new releases and get the showtimes of a chosen
' cinema. Every page comes from cls_http.get_url and is parsed as plain text, so each pattern
' depends on the exact markup of the page. set_informations does the per-film work: the weekly
' list and the cinema list both call it once for each film id found, which costs one page download
' per film plus a picture and a trailer lookup. choose_cinema runs dialogs over the department and
' cinema lists, and its result supplies the code and name that get_cinema_films takes. Weekly and
' cinema results share one static cache.
Imports System.Text.RegularExpressions
Imports DomotixTools
Imports ZalviVo

Public Class cls_film_search

    ''' <summary>
    ''' Selects which Wednesday get_new_film_for_week uses: current gives the latest Wednesday up to
    ''' and including today, and next gives the first Wednesday after today.
    ''' </summary>
    Public Enum enum_cinema_week
        current = 0
        [next]
    End Enum

    ''' <summary>
    ''' Shared by get_new_film_for_week, keyed by enum_cinema_week values, and by get_cinema_films,
    ''' keyed by cinema code strings. Only non-empty lists are stored, so an empty result is fetched
    ''' again on the next call. Stored entries are kept for the life of the process.
    ''' </summary>
    Private Shared h_film_cache As New Hashtable

    ''' <summary>
    ''' Returns candidate films for a free-text title, with only num and title set on each. The
    ''' title is URL-encoded into the search query, and an empty list comes back when no result link
    ''' matches.
    ''' </summary>
    Public Shared Function get_propositions(ByVal e_title As String) As cls_movie_list

        Dim url As String
        Dim r_test As Regex
        Dim data As String
        Dim movies As cls_movie_list
        Dim m As Match
        Dim movie As cls_movie_tags

        '------------------------------------------------------------------------
        'get list of possible films
        '------------------------------------------------------------------------
        url = "http://www.allocine.fr/recherche/?motcle=" & _
              System.Web.HttpUtility.UrlEncode(e_title) & _
              "&f=3&rub=1"
        data = cls_http.get_url(url)
        movies = New cls_movie_list

        ' Group 1 is the numeric film id that set_informations expects. Group 2 is the link text,
        ' which may contain markup and is stripped.
        r_test = New Regex("<a href=""/film/fichefilm_gen_cfilm=(\d*).html"" class=""link1"">(.*?)</a>", RegexOptions.Singleline)
        If r_test.IsMatch(data) Then
            For Each m In r_test.Matches(data)
            	movie = new cls_movie_tags
            	movie.num = CInt(m.Groups(1).Value)
            	movie.title = cls_http.remove_html_tags(m.Groups(2).Value)
            	movies.add(movie)
            Next
        End If

        '------------------------------------------------------------------------
        'return list of possible films
        '------------------------------------------------------------------------
        Return movies

    End Function
    ''' <summary>
    ''' Builds a film record from the film page for the given id. Each field is set only when its
    ''' pattern matches, so a missing section leaves that field at its default instead of failing.
    ''' The title found here also drives the trailer lookup at the end.
    ''' </summary>
    Public Shared Function set_informations(ByVal e_film_num As Integer) As cls_movie_tags

        Dim f1 As New cls_movie_tags
        Dim data As String
        Dim r_test As Regex
        Dim m As Match

        '------------------------------------------------------------------------
        'get movie informations
        '------------------------------------------------------------------------
        f1.url = "http://www.allocine.fr/film/fichefilm_gen_cfilm=" & e_film_num & ".html"
        data = cls_http.get_url(f1.url)

    '<title>Le Monde de Narnia : Chapitre 1 - Le lion, la sorci&egrave;re blanche et l'armoire magique (2005)</title>
        r_test = New Regex("<title>([^<]*)</title>", RegexOptions.Singleline)
        m = r_test.Match(data)
        ' The title is kept as raw page text, entities included. Callers treat an unset or empty
        ' title as a failed lookup.
        If m.Success Then f1.title = m.Groups(1).Value

    '<a href="/film/alaffiche_genre_gen_genre=7&genretxt=fantastique.html" class="link1">Fantastique</a>
        r_test = New Regex("<a href=""/film/alaffiche_genre_gen_genre=(\d*)&genretxt=([^.]*).html"" class=""link1"">([^<]*)</a>", RegexOptions.Singleline)
        m = r_test.Match(data)
        ' Only the first genre link is used, and its visible text (group 3) is kept rather than
        ' the genre number.
        If m.Success Then f1.category = m.Groups(3).Value

    '<h4>Durée : 2h20min</h4>
        r_test = New Regex("<h4>Dur.e :([^<]*)</h4>", RegexOptions.Singleline)
        ' The dot in Dur.e stands for the accented letter in the sample and matches any single
        ' character there; the Ann.e and R.alis. patterns below work the same way. Non-breaking
        ' space entities are removed from the captured duration.
        m = r_test.Match(data)
        If m.Success Then f1.duration = m.Groups(1).Value.Replace("&nbsp;", "")

    '<h4>Année de production : 2005</h4>
        r_test = New Regex("<h4>Ann.e de production : (\d*)</h4>", RegexOptions.Singleline)
        m = r_test.Match(data)
        ' Only digits are captured, so the year converts straight to an integer.
        If m.Success Then f1.year = CInt(m.Groups(1).Value)

    '<h4>Réalisé par Andrew ADAMSON&nbsp;</h4>
        r_test = New Regex("<h4>R.alis. par ([^&]*)&", RegexOptions.Singleline)
        ' Director and actors are captured up to the first ampersand, which in the sample is the
        ' trailing non-breaking space entity. A name that contains an entity is therefore cut
        ' short at it.
        m = r_test.Match(data)
        If m.Success Then f1.realisator = cls_http.remove_html_tags(m.Groups(1).Value)

    '<h4>Avec Skandar KEYNES, Anna POPPLEWELL&nbsp; </h4>
        r_test = New Regex("<h4>Avec ([^&]*)&", RegexOptions.Singleline)
        m = r_test.Match(data)
        If m.Success Then f1.actors = cls_http.remove_html_tags(m.Groups(1).Value)

    '<div align="justify"><h4>Verrouillé, mais le malheur sonne déjà à la porte de l'enfant du déménagement. Boîte à outils à la main, il se forge une armure en cours de route et tombe nez à nez avec l'ennemi...</h4>
        r_test = New Regex("<td valign=""top"" style=""padding:10 0 0 0""><div align=""justify""><h4>([^<]*)", RegexOptions.Singleline)
        ' The synopsis is read from the justified block in the padded cell and ends at the first
        ' tag, so only the text before any inner markup is kept.
        m = r_test.Match(data)
        If m.Success Then f1.synopsis = cls_http.remove_html_tags(m.Groups(1).Value)

        '<td valign="top" width="120"><img src="http://images.allocine.fr/medias/dvd/10089136/10089136_144x144.jpg" border="0" alt="" class="affichette" />
        'comme Spiderman 2 : http://www.allocine.fr/film/fichefilm_gen_cfilm=28563.html
        'comme Boogaloo & Graham : http://www.allocine.fr/film/fichefilm_gen_cfilm=28827.html
        r_test = New Regex("<td valign=""top"" width=""120"">([^<]*)<img src=""([^""]*)"" border=""0"" alt="""" class=""affichette"" />", RegexOptions.Singleline)
        ' Group 1 allows text between the cell and the image. Group 2 is the image address, which
        ' is downloaded and stored as the picture.
        m = r_test.Match(data)
        If m.Success Then
            Dim url As String = m.Groups(2).Value
            f1.image = cls_http.get_picture(url)
        End If

        '------------------------------------------------------------------------
        'get trailer informations
        '------------------------------------------------------------------------
        f1.trailer_url = cls_trailer.get_trailer_url(f1.title)

        '------------------------------------------------------------------------
        'return movie informations
        '------------------------------------------------------------------------
        Return f1

    End Function
    ''' <summary>
    ''' Returns the films released on the Wednesday of the chosen week, served from the shared cache
    ''' when present. Each listed film costs a full set_informations call, and films whose title
    ''' could not be read are dropped.
    ''' </summary>
    Public Shared Function get_new_film_for_week(ByVal e_week As enum_cinema_week) As cls_movie_list

        Dim r_test As Regex
        Dim date_to_search As Date
        Dim data, url As String
        Dim movies As cls_movie_list

        If h_film_cache.ContainsKey(e_week) Then
            Return h_film_cache(e_week)
        Else
            'get date of the week's wednesday
            date_to_search = Now
            ' For current, the date steps forward one day and then back until it reaches a
            ' Wednesday, so a Wednesday gives today, a Thursday gives yesterday and a Tuesday
            ' gives the Wednesday six days earlier. For next, the date steps forward until
            ' Wednesday, so a Monday gives two days ahead and a Wednesday gives the one seven days
            ' ahead.
            Select Case e_week
                Case enum_cinema_week.current
                    date_to_search = date_to_search.AddDays(1)
                    Do
                        date_to_search = date_to_search.AddDays(-1)
                    Loop While date_to_search.DayOfWeek <> DayOfWeek.Wednesday
                Case enum_cinema_week.[next]
                    Do
                        date_to_search = date_to_search.AddDays(1)
                    Loop While date_to_search.DayOfWeek <> DayOfWeek.Wednesday
            End Select

            'get list of new films
            url = "http://www.allocine.fr/film/agenda_gen_date=" & date_to_search.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & ".html"
            ' The date is formatted with the invariant culture so the slashes and digits in the
            ' agenda address do not change with the machine's regional settings.
            data = cls_http.get_url(url)
            movies = New cls_movie_list

            ' Group 1 is the film id passed to set_informations. The link text in group 2 is not
            ' used, because the title comes from the film page.
            r_test = New Regex("<a class=""link1"" href=""/film/fichefilm_gen_cfilm=(\d*).html"">([^<]*)</a>", RegexOptions.Singleline)
            If r_test.IsMatch(data) Then
                For Each m As Match In r_test.Matches(data)
                    Dim film_num As Integer = CInt(m.Groups(1).Value)
                    Dim f1 As cls_movie_tags = set_informations(film_num)
                    If Not IsNothing(f1.title) AndAlso f1.title.Length > 0 Then
                        movies.add(f1)
                    End If
                Next
            End If

            '------------------------------------------------------------------------
            If movies.Count > 0 Then h_film_cache.Add(e_week, movies)
            Return movies

        End If

    End Function
    ''' <summary>
    ''' Asks the user for a department and then a cinema, showing a wait message during each
    ''' download. Returns Nothing when no department is chosen, when no cinema exists for it, or
    ''' when the cinema choice is cancelled. Otherwise it returns the chosen cls_cinema, whose code
    ''' and name feed get_cinema_films.
    ''' </summary>
    Public Shared Function choose_cinema() As cls_cinema

        Dim dept_list As ArrayList
        Dim cinema_list As ArrayList
        Dim idx As Short

        '------------------------------------------------------------------------
        'get dept list
        '------------------------------------------------------------------------
        cls_binder.dialog_manager.show_wait("Téléchargement de la liste des départements")
        dept_list = get_dept_list()
        cls_binder.dialog_manager.close_wait()

        '------------------------------------------------------------------------
        'choose des dept
        '------------------------------------------------------------------------
        idx = cls_binder.dialog_manager.show_choice("Sélectionnez le département", dept_list)
        ' show_choice returns -1 when nothing is chosen.
        If idx = -1 Then
            cls_binder.dialog_manager.show_info("Erreur: La sélection d'un département est obligatoire")
            Return Nothing
        End If

        '------------------------------------------------------------------------
        'get dept cinema list
        '------------------------------------------------------------------------
        cls_binder.dialog_manager.show_wait("Téléchargement de la liste des salles")
        ' The list holds the option labels, not their values, so the department code is taken as
        ' the first two characters of the label. This needs every label to begin with the
        ' two-digit number.
        cinema_list = get_cinema_list(dept_list(idx).ToString.Substring(0, 2))
        cls_binder.dialog_manager.close_wait()
        ' An empty list, for instance after a failed download, ends the choice with a message
        ' instead of opening an empty dialog.
        If cinema_list.Count = 0 Then
            cls_binder.dialog_manager.show_info("Erreur: Aucune salle trouvée pour ce département")
            Return Nothing
        End If

        '------------------------------------------------------------------------
        'choose cinema
        '------------------------------------------------------------------------
        idx = cls_binder.dialog_manager.show_choice("Sélectionnez le cinéma", cinema_list)
        If idx = -1 Then Return Nothing
        Return CType(cinema_list(idx), cls_cinema)

    End Function
    ''' <summary>
    ''' Returns the department labels taken from the option elements of the postal-code selector.
    ''' </summary>
    Private Shared Function get_dept_list() As ArrayList

        Dim url, data As String
        Dim p1, p2 As Integer
        Dim dept_list As ArrayList
        Dim r_test As Regex

        url = "http://www.allocine.fr/salle/"
        data = cls_http.get_url(url)

        ' The search is limited to the codepostal select so that options from other selects on the
        ' page are not picked up; a page without it (empty after a failed download) gives no
        ' department.
        p1 = data.IndexOf("<select name=""codepostal"">")
        If p1 < 0 Then Return New ArrayList
        p2 = data.IndexOf("</select>", p1)
        data = data.Substring(p1, p2 - p1)

        dept_list = New ArrayList
        ' The value must be exactly two digits. Group 2 is the text after the option tag, kept as
        ' the label that choose_cinema later cuts the code from.
        r_test = New Regex("<option value=""(\d\d)"" />([^<]*)", RegexOptions.Singleline)
        If r_test.IsMatch(data) Then
            For Each m As Match In r_test.Matches(data)
                dept_list.Add(m.Groups(2).Value)
            Next
        End If

        Return dept_list

    End Function
    ''' <summary>
    ''' Returns the cinemas listed for a two-digit department code. Each entry holds its four-digit
    ''' code without the P prefix, plus its name; get_cinema_films adds the P back when it builds
    ''' the page address.
    ''' </summary>
    Private Shared Function get_cinema_list(ByVal e_dept As String) As ArrayList

        Dim url, data As String
        Dim cinema_list As ArrayList
        Dim r_test As Regex
        Dim cinema As cls_cinema

        url = "http://www.allocine.fr/salle/salleparcodepostal.html?codepostal=" & e_dept
        data = cls_http.get_url(url)

        cinema_list = New ArrayList
        r_test = New Regex("<a href=""/seance/salle_gen_csalle=P(\d\d\d\d).html"" class=""link1""><b>([^<]*)</b></a>", RegexOptions.Singleline)
        If r_test.IsMatch(data) Then
            For Each m As Match In r_test.Matches(data)
                cinema = New cls_cinema
                cinema.code = m.Groups(1).Value
                cinema.name = m.Groups(2).Value
                cinema_list.Add(cinema)
            Next
        End If

        Return cinema_list

    End Function

    ''' <summary>
    ''' Returns the titled films showing at a cinema, each with its showtime text and the given
    ''' cinema name, using the shared cache keyed by cinema code. An empty download returns an empty
    ''' list, which is not cached.
    ''' </summary>
    Public Shared Function get_cinema_films(ByVal e_cinema_code As String, ByVal e_cinema_name As String) As cls_movie_list

        Dim url, data As String
        Dim r_test As Regex
        Dim p1, p2 As Integer
        Dim i As Integer
        Dim m As Match
        Dim movies As cls_movie_list
        Dim page_films As New cls_movie_list
        Dim f1 As cls_movie_tags
        Dim s As String

        '------------------------------------------------------------------------
        'search in cache
        '------------------------------------------------------------------------
        movies = New cls_movie_list
        If h_film_cache.ContainsKey(e_cinema_code) Then
            Return h_film_cache(e_cinema_code)
        Else
            '------------------------------------------------------------------------
            'get cinema page and check if some informations
            '------------------------------------------------------------------------
            url = "http://www.allocine.fr/seance/salle_gen_csalle=P" & e_cinema_code & ".html"
            data = cls_http.get_url(url)
            If data = "" Then Return movies

            '--------------------------------------------------------------------
            'get list of movies
            '--------------------------------------------------------------------
            r_test = New Regex("<h2><a class=""link1"" href=""/film/fichefilm_gen_cfilm=(\d*).html"">([^<]*)</a>", RegexOptions.Singleline)
            ' page_films keeps every film found, in page order and including those without a
            ' title, so its positions line up with the showtime blocks that follow. movies keeps
            ' only the titled films for the result.
            If r_test.IsMatch(data) Then
                For Each m In r_test.Matches(data)
                    f1 = set_informations(CInt(m.Groups(1).Value))
                    page_films.add(f1)
                    If Not IsNothing(f1.title) AndAlso f1.title.Length > 0 Then
                        movies.add(f1)
                    End If
                Next
            End If

            '--------------------------------------------------------------------
            'get hours for each movies
            'get only 1st occurence : for the moment
            '--------------------------------------------------------------------
            p1 = 1 : p2 = 1 : i = 0
            ' p1 starts at 1, and each block search resumes at the end marker of the previous
            ' block. For example, with three films and only two blocks, the first two films get
            ' hours and the third gets none.
            Do While p1 > 0 And i < page_films.Count
                ' Showtime blocks are handed out in page order to the films listed on the page, one
                ' block per film, so a film left out of movies for want of a title still takes its block.
                ' The search stops once every film has one or no further block is found.
                p1 = data.IndexOf("<tr><td style=""padding: 0 5 5 5"" colspan=""2"" bgcolor=""#F4F4F4"">", p1)
                If p1 >= 0 Then
                    p2 = data.IndexOf("<td style=""padding: 10 10 10 0;", p1)
                    If p1 > 0 And p2 > p1 Then
                        ' A block runs from its start row to the next padded cell. Pipes become
                        ' dashes, then entities are decoded before tags are stripped, which leaves
                        ' plain text.
                        s = data.Substring(p1, p2 - p1).Replace("|", " - ")
                        s = cls_http.replace_html_entities(s)
                        s = cls_http.remove_html_tags(s)
                        page_films(i).cinema_hours = s
                        page_films(i).cinema = e_cinema_name
                        i += 1
                    End If
                    ' The next search starts at this block's end marker.
                    p1 = p2
                    If i >= page_films.Count Then Exit Do
                End If
            Loop

            '------------------------------------------------------------------------
            If movies.Count > 0 Then h_film_cache.Add(e_cinema_code, movies)
            Return movies

        End If

    End Function

End Class
