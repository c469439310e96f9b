' Scrapes a French film site. set_informations parses one film page into a cls_movie_tags, and
' get_new_film_for_week and get_cinema_films call it for each film number found on an agenda or
' cinema page. Whole lists are kept in h_film_cache, so a repeated call for the same week or
' cinema downloads nothing. get_cinema_list asks for a postal code, and the cinema codes it
' returns are turned back into cinema page addresses by get_cinema_films.
Imports System.Text.RegularExpressions
Imports DomotixTools
Imports ZalviVo

Partial Public Class cls_film_search_fr
  Inherits cls_film_search_base


#Region "DECLARATIONS"

  ''' <summary>
  ''' Keeps finished movie lists for the object's lifetime, keyed either by an enum_cinema_week
  ''' value or by a cinema code string; only non-empty lists are stored, so an empty result is
  ''' fetched again on the next call.
  ''' </summary>
  Private h_film_cache As New Hashtable
#End Region

#Region "CONSTRUCTEUR/DESTRUCTEUR"
  Public Sub New(ByVal e_directory As String)
    MyBase.New(e_directory)
  End Sub
#End Region

#Region "METHODES PUBLIQUES"

  Public Function set_informations(ByVal e_film_num As Integer) As cls_movie_tags

    ' A film found by get_from_cache is returned before any download happens.
    Dim l_tags As cls_movie_tags = get_from_cache(e_film_num)
    Dim l_match As Match
    Dim l_html As String
    If Not IsNothing(l_tags) Then
      Return l_tags
    End If
    l_tags = New cls_movie_tags
    l_tags.num = e_film_num
    l_tags.url = "http://www.allocine.fr/film/fichefilm_gen_cfilm=" & e_film_num & ".html"
    l_html = cls_http.instance.get_url(l_tags.url)

    'title
    Dim l_reg As New Regex("<title>([^<]*)</title>", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.title = l_match.Groups(1).Value
    End If

    'category
    l_reg = New Regex("<a href=""/film/alaffiche_genre_gen_genre=(\d*)&genretxt=([^.]*).html"" class=""link1"">([^<]*)</a>", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.category = l_match.Groups(3).Value
    End If

    'duration
    l_reg = New Regex("<h4>Dur.e :([^<]*)</h4>", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      ' Removes "&nbsp;" and trims spaces around the duration.
      l_tags.duration = l_match.Groups(1).Value.Replace("&nbsp;", "").Trim(" ")
    End If

    'year
    l_reg = New Regex("<h4>Ann.e de production : (\d*)</h4>", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.year = CInt(l_match.Groups(1).Value)
    End If

    'director
    Dim l_start As Integer = l_html.IndexOf("<h4>Réalisé par") + Len("<h4>Réalisé par")
    Dim l_end As Integer = l_html.IndexOf("</h4>", l_start)
    ' When the marker is missing, IndexOf gives -1 and l_start becomes 14 (the marker length, 15,
    ' minus 1), which fails the test against 15, so no director is set.
    If l_start >= Len("<h4>Réalisé par") And l_start < l_end Then
      l_tags.realisator = cls_http.remove_html_tags(l_html.Substring(l_start, l_end - l_start)).Trim(" ")
    End If

    'actors
    l_reg = New Regex("<h4>Avec ([^&]*)&", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.actors = cls_http.remove_html_tags(l_match.Groups(1).Value).Trim(" ")
    End If

    'synopsis
    l_reg = New Regex("<td valign=""top"" style=""padding:10 0 0 0""><div align=""justify""><h4>([^<]*)", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.synopsis = cls_http.remove_html_tags(l_match.Groups(1).Value)
    End If

    'picture URL
    l_reg = New Regex("<td valign=""top"" width=""120"">([^<]*)<img src=""([^""]*)"" border=""0"" alt="""" class=""affichette"" />", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      ' Group 2 is the source address of the img tag with the "affichette" class.
      Dim l_url_image As String = l_match.Groups(2).Value
      l_tags.image = cls_http.instance.get_picture(l_url_image, False)
    End If

    add_to_cache(l_tags)

    Return l_tags

  End Function

  ''' <summary>
  ''' télécharge la liste des nouveaux films de la semaine
  ''' </summary>
  Public Overrides Function get_new_film_for_week(ByVal e_week As enum_cinema_week) As cls_movie_list

    If Me.h_film_cache.ContainsKey(e_week) Then
      Return CType(Me.h_film_cache.Item(e_week), cls_movie_list)
    End If

    'find the wednesday the week starts on
    Dim l_date As DateTime = Now
    ' For the current week, one day is added first so that the first step back lands on today:
    ' Wednesday gives today, Thursday gives yesterday, Tuesday gives six days back. For the next
    ' week, stepping starts at tomorrow: Tuesday gives tomorrow, Wednesday gives seven days ahead.
    Select Case e_week
      Case enum_cinema_week.current
        l_date = l_date.AddDays(1)
        Do
          l_date = l_date.AddDays(-1)
        Loop Until l_date.DayOfWeek = DayOfWeek.Wednesday
      Case enum_cinema_week.next
        Do
          l_date = l_date.AddDays(1)
        Loop Until l_date.DayOfWeek = DayOfWeek.Wednesday
    End Select

    ' The site's dates are day first (dd/MM/yyyy), whatever the machine's culture.
    Dim l_url As String = "http://www.allocine.fr/film/agenda_gen_date=" & l_date.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & ".html"

    'download movies for this page
    Dim l_html As String = cls_http.instance.get_url(l_url)

    'analyse the HTML code for each movie
    Dim l_list As New cls_movie_list
    Dim l_reg As New Regex("<a class=""link1"" href=""/film/fichefilm_gen_cfilm=(\d*).html"">([^<]*)</a>", RegexOptions.IgnoreCase)


    If l_reg.IsMatch(l_html) Then
      For Each l_match As Match In l_reg.Matches(l_html)
        Dim l_movie_tags As cls_movie_tags = set_informations(CInt(l_match.Groups(1).Value))
        ' Films whose page gave no title are left out.
        If Not IsNothing(l_movie_tags.title) AndAlso l_movie_tags.title.Length > 0 Then
          l_list.add(l_movie_tags)
        End If
      Next
    End If

    If l_list.Count > 0 Then
      Me.h_film_cache.Add(e_week, l_list)
    End If

    Return l_list

  End Function


  Public Overrides Function get_cinema_films(ByVal e_cine As cls_cinema) As cls_movie_list

    Dim l_list As New cls_movie_list
    ' l_page_films keeps every parsed film in page order so the showtime blocks below can index it
    ' by position. l_list keeps only titled films and is the list returned and cached. Both lists
    ' hold the same tag objects, so hours set through l_page_films show up in the returned films.
    Dim l_page_films As New cls_movie_list

    If Me.h_film_cache.ContainsKey(e_cine.code) Then
      Return CType(Me.h_film_cache.Item(e_cine.code), cls_movie_list)
    End If

    'download movies for this page
    Dim l_url As String = "http://www.allocine.fr/seance/salle_gen_csalle=P" & e_cine.code & ".html"
    Dim l_html As String = cls_http.instance.get_url(l_url)
    ' An empty download returns an empty list without caching it.
    If l_html = "" Then
      Return l_list
    End If

    'analyse the HTML code for each movie
    Dim l_reg As New Regex("<h2><a class=""link1"" href=""/film/fichefilm_gen_cfilm=(\d*).html"">([^<]*)</a>", RegexOptions.IgnoreCase)


    If l_reg.IsMatch(l_html) Then


      For Each l_match As Match In l_reg.Matches(l_html)

        Dim l_movie_tags As cls_movie_tags = set_informations(CInt(l_match.Groups(1).Value))
        l_page_films.add(l_movie_tags)
        If Not IsNothing(l_movie_tags.title) AndAlso l_movie_tags.title.Length > 0 Then
          l_list.add(l_movie_tags)
        End If
      Next

    End If

    'load cinema informations

    Dim l_pos_start As Integer = 1
    ' l_pos_start starts at 1 so the While test passes the first time. The loop ends when no
    ' further block is found, or when a block has no booking form after it, because l_pos_start
    ' then takes the -1 of l_pos_end.
    Dim l_pos_end As Integer = 1
    Do While l_pos_start > 0
      l_pos_start = l_html.IndexOf("<div id=""div_seance", l_pos_start)

      If l_pos_start >= 0 Then

        l_pos_end = l_html.IndexOf("<form name=""reserver""", l_pos_start)

        If l_pos_start > 0 And l_pos_end > l_pos_start Then
          Dim l_chunk As String = l_html.Substring(l_pos_start, l_pos_end - l_pos_start)
          ' The block id gives the film's position (group 1) and the day number (group 2).
          Dim l_reg_seance As New Regex("div_seance(\d*)_jour(\d*)")
          Dim l_match_seance As Match
          Dim l_day As Integer
          Dim l_film As Integer
          If l_reg_seance.IsMatch(l_chunk) Then
            l_match_seance = l_reg_seance.Match(l_chunk)
            l_day = CInt(l_match_seance.Groups(2).Value)
            l_film = CInt(l_match_seance.Groups(1).Value)
          End If

          Dim l_hours As String = ""
          Dim l_reg_hour As New Regex("<b>(\d\d:\d\d)</b>")
          Dim l_match_hour As Match = Nothing
          For Each l_match_hour In l_reg_hour.Matches(l_chunk)
            ' Bold hh:mm times are joined with ", ", so "14:00" and "20:30" give "14:00, 20:30, ".
            l_hours &= l_match_hour.Groups(1).Value & ", "
          Next

          'assign information
          If l_day >= Weekday(System.DateTime.Now, FirstDayOfWeek.Sunday) Then
            ' The film number from the id is the film's place on the page, so it indexes every
            ' film listed, those left out for want of a title too. Indexes past the end are skipped.
            If l_film < l_page_films.Count Then
              l_page_films.item(l_film).cinema = e_cine.name
              ' Weekday with Sunday first numbers the days 1 to 7, so blocks for days earlier in
              ' the week than today were skipped above; on a Tuesday (3), day 2 is dropped and day
              ' 5 is kept. Each kept day appends one line with its abbreviated day name.
              l_page_films.item(l_film).cinema_hours &= WeekdayName(l_day, True, FirstDayOfWeek.Sunday) & ": " & l_hours & vbCrLf
            End If
          End If
        End If
        ' The next search starts at this block's form, so the following block is found after it.
        l_pos_start = l_pos_end
      End If

    Loop

    If l_list.Count > 0 Then
      Me.h_film_cache.Add(e_cine.code, l_list)
    End If

    Return l_list

  End Function

  Public Overrides Function get_localization_list() As System.Collections.ArrayList
    ' This source has no localization list; cinemas are found by postal code in get_cinema_list
    ' instead.
    Return Nothing
  End Function

  Public Overrides Function get_cinema_list(ByVal e_dept As cls_localization) As ArrayList

    Dim l_list As New ArrayList

    Dim l_zip As String = cls_binder.dialog_manager.show_keyboard("Code postal du cinéma", "")
    ' An empty entry counts as a cancel and returns an empty list before anything is downloaded.
    If l_zip = "" Then
      Return l_list
    End If

    cls_binder.dialog_manager.show_wait(cls_translation.get_translation("cinema", "downloading_cinema_list"))

    Dim l_url As String = "http://www.allocine.fr/salle/salleparcodepostal_gen_codepostal=" & l_zip & ".html"
    Dim l_html As String = cls_http.instance.get_url(l_url)
    ' The dot skips the one-character prefix before the four-digit code, so only the digits are
    ' kept; get_cinema_films puts "P" back when it builds the address.
    Dim l_reg As New Regex("<a href=""/seance/salle_gen_csalle=.(\d\d\d\d).html"" class=""link1""><h3><b>([^<]*)</b>", RegexOptions.IgnoreCase)

    If l_reg.IsMatch(l_html) Then

      For Each l_match As Match In l_reg.Matches(l_html)
        Dim l_cinema As New cls_cinema
        l_cinema.code = l_match.Groups(1).Value
        l_cinema.name = l_match.Groups(2).Value
        l_list.Add(l_cinema)
      Next

    End If

    ' ArrayList.Sort uses each cls_cinema's default comparison, so the order depends on how that
    ' type compares.
    l_list.Sort()

    Return l_list

  End Function

  Public Overrides Function source_manage_dept() As Boolean
    Return False
  End Function

#End Region

End Class
