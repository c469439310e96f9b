' Scrapes a Spanish film listings site by downloading pages through cls_http and reading fields
' out with regular expressions. set_informations turns one film number into a cls_movie_tags, and
' get_cinema_films and get_new_film_for_week call it once per film found on a listing page, so
' each film costs at least one more download. get_localization_list gathers localizations for a
' chosen letter; each tag feeds get_cinema_list, whose cinema codes feed get_cinema_films.
Imports System.Text.RegularExpressions
Imports DomotixTools
Imports ZalviVo

Public Class cls_film_search_es
  Inherits cls_film_search_base

#Region "DECLARATIONS"

#End Region

#Region "CONSTRUCTEUR/DESTRUCTEUR"
  Public Sub New(ByVal e_directory As String)
    MyBase.New(e_directory)
  End Sub
#End Region

#Region "METHODES PUBLIQUES"
  ''' <summary>
  ''' Downloads the film page once and fills each field only when its pattern matches, so a missing
  ''' section leaves that field at its default and the other fields are still filled.
  ''' </summary>
  Public Function set_informations(ByVal e_film_num As Integer) As cls_movie_tags

    Dim l_tags As New cls_movie_tags
    l_tags.url = "http://es.movies.yahoo.com/x/xxxx/index-" & e_film_num & ".html"
    Dim l_html As String = cls_http.instance.get_url(l_tags.url)
    ' The title is the text up to the first hyphen, so a title that holds a hyphen itself is cut
    ' there.
    Dim l_reg As New Regex("<title>([^-]*)-", RegexOptions.IgnoreCase)

    'titre
    Dim l_match As Match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.title = l_match.Groups(1).Value
    End If

    'catégorie
    l_reg = New Regex("<dt>G.nero</dt><dd>([^<]*)</dd>", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.category = l_match.Groups(1).Value
    End If


    'durée
    l_reg = New Regex("<dt>Duraci.oacute;n</dt><dd>([^<]*)</dd>", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.duration = l_match.Groups(1).Value
    End If

    'année
    l_reg = New Regex("<dt>Estreno</dt><dd>([^ ]*) ([^ ]*) ([^ ]*) (\d*)</dd>", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.year = CInt(l_match.Groups(4).Value)
    End If

    'metteur en scène
    l_reg = New Regex("<dt>Director</dt><dd><a href='/artists/./([^/]*)/index-(\d*).html'>([^<]*)</a>", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      l_tags.realisator = cls_http.remove_html_tags(l_match.Groups(3).Value)
    End If

    'acteurs
    Dim l_pos As Integer = l_html.IndexOf("<dt>Reparto</dt>")
    If l_pos > -1 Then
      ' 16 is the length of "<dt>Reparto</dt>", so the cast text starts right after the heading
      ' and runs to the next "</dd>".
      l_pos += 16
      Dim l_end_pos As Integer = l_html.IndexOf("</dd>", l_pos)
      If l_end_pos > -1 Then
        l_tags.actors = l_html.Substring(l_pos, l_end_pos - l_pos)
        l_tags.actors = cls_http.replace_html_entities(l_tags.actors)
        l_tags.actors = cls_http.remove_html_tags(l_tags.actors)
      End If
    End If

    'synopsis
    l_pos = l_html.IndexOf("SINOPSIS</h3>")
    If l_pos > -1 Then
      ' The synopsis runs from 14 characters past the heading up to the first paragraph end
      ' followed by a new heading.
      l_pos += 14
      Dim l_end_pos As Integer = l_html.IndexOf("</p><h3>", l_pos)
      If l_end_pos > -1 Then
        l_tags.synopsis = l_html.Substring(l_pos, l_end_pos - l_pos)
        l_tags.synopsis = cls_http.replace_html_entities(l_tags.synopsis)
        l_tags.synopsis = cls_http.remove_html_tags(l_tags.synopsis)
      End If
    End If


    'image
    l_reg = New Regex("/./([^/]*)/photos-(\d*)-(\d*).html", RegexOptions.IgnoreCase)
    l_match = l_reg.Match(l_html)
    If l_match.Success Then
      'on doit aller chercher l'image
      Dim l_url_img As String = "http://es.movies.yahoo.com" & l_match.Groups(0).Value
      Dim l_html_img As String = cls_http.instance.get_url(l_url_img)
      l_reg = New Regex("http://eur.i1.yimg.com/eur.yimg.com/ng/mo/uno/(\d*)/(\d*)/(\d*).jpg", RegexOptions.IgnoreCase)
      l_match = l_reg.Match(l_html_img)
      If l_match.Success Then
        Dim l_url_pict As String = l_match.Groups(0).Value
        l_tags.image = cls_http.instance.get_picture(l_url_pict, False)
      End If
    End If

    Return l_tags

  End Function

  Public Overrides Function get_cinema_films(ByVal e_cine As cls_cinema) As cls_movie_list

    Dim l_ret As New cls_movie_list
    Dim l_url As String = "http://es.movies.yahoo.com/cartelera/z/zzz/zzzzzz/listings-" & e_cine.code & ".html"
    Dim l_html As String = cls_http.instance.get_url(l_url)
    ' Group 2 of each film link is the film number passed to set_informations, and films are added
    ' in page order.
    Dim l_reg As New Regex("<h4><a href=""/./([^/]*)/index-(\d*).html"">([^/]*)</a></h4>", RegexOptions.IgnoreCase)

    If l_reg.IsMatch(l_html) Then

      For Each l_match As Match In l_reg.Matches(l_html)
        Dim l_tags As cls_movie_tags = set_informations(CInt(l_match.Groups(2).Value))
        l_ret.add(l_tags)
      Next

    End If

    Return l_ret

  End Function


  ''' <summary>
  ''' Reads the same page twice: one cls_cinema per "&lt;h2&gt;" heading for the names, then the
  ''' codes from the full-listing links.
  ''' </summary>
  Public Overrides Function get_cinema_list(ByVal e_localization As cls_localization) As System.Collections.ArrayList

    Dim l_list As New ArrayList

    Dim l_url As String = "http://es.movies.yahoo.com/cartelera/z/" & e_localization.tag & "/all-movies.html"
    Dim l_html As String = cls_http.instance.get_url(l_url)
    Dim l_reg As New Regex("<h2>([^<]*)</h2>", RegexOptions.IgnoreCase)

    If l_reg.IsMatch(l_html) Then

      For Each l_match As Match In l_reg.Matches(l_html)
        Dim l_cinema As New cls_cinema
        l_cinema.name = l_match.Groups(1).Value
        l_list.Add(l_cinema)
      Next
    End If
    'code
    Dim l_index As Integer = 0
    l_reg = New Regex("<a href=""/cartelera/./([^/]*)/([^/]*)/listings-(\d*).html"">Ver la cartelera completa</a>", RegexOptions.IgnoreCase)
    If l_reg.IsMatch(l_html) Then

      For Each l_match As Match In l_reg.Matches(l_html)
        ' The n-th code goes to the n-th cinema, so names and full-listing links must appear in
        ' the same order and number.
        Dim l_cinema As cls_cinema = CType(l_list.Item(l_index), cls_cinema)
        l_cinema.code = l_match.Groups(3).Value
        l_index += 1
      Next
    End If

    Return l_list

  End Function

  ''' <summary>
  ''' Returns an empty list when the letter choice is cancelled; otherwise the wait dialog stays
  ''' open for all downloads and is closed before returning.
  ''' </summary>
  Public Overrides Function get_localization_list() As System.Collections.ArrayList

    Dim l_list As New ArrayList
    'generate alphabet
    Dim l_alphabet As New ArrayList
    ' Asc("A") to Asc("Z") gives the 26 capital letters, and the index the dialog returns points
    ' back into this list.
    For l_num As Integer = Asc("A") To Asc("Z")
      l_alphabet.Add(Chr(l_num))
    Next
    'choice of letter
    Dim l_letter_choice As Integer = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("cinema", "select_letter"), l_alphabet)
    If l_letter_choice = -1 Then
      'cancelled
      Return l_list
    End If

    cls_binder.dialog_manager.show_wait(cls_translation.get_translation("cinema", "downloading_city_list"))


    'loading list of regions
    Dim l_url As String = "http://es.movies.yahoo.com/salas-cine/" & l_alphabet(l_letter_choice).ToString & "/index.html"
    Dim l_html As String = cls_http.instance.get_url(l_url)
    ' The letter's first index page is read first, then each numbered page linked from it, all
    ' appending into the same list.
    get_town_list(l_list, l_url)
    Dim l_reg As New Regex("<a href='/salas-cine/" & l_alphabet(l_letter_choice).ToString & "/index-(\d*).html'>(\d*)</a>", RegexOptions.IgnoreCase)

    'loading list of cities for each region
    If l_reg.IsMatch(l_html) Then
      For Each l_match As Match In l_reg.Matches(l_html)
        Me.get_town_list(l_list, "http://es.movies.yahoo.com/salas-cine/" & l_alphabet(l_letter_choice).ToString & "/index-" & l_match.Groups(1).Value & ".html")
      Next
    End If

    cls_binder.dialog_manager.close_wait()

    Return l_list

  End Function
#End Region

#Region "METHODES PRIVEES"
  ''' <summary>
  ''' Group 1, the path segment, becomes the tag that get_cinema_list puts into its address; group 2
  ''' is the display name.
  ''' </summary>
  Private Sub get_town_list(ByRef e_list As ArrayList, ByVal e_url As String)

    Dim l_html As String = cls_http.instance.get_url(e_url)
    Dim l_reg As New Regex("<a href='/cartelera/./([^/]*)/all-movies.html'>([^<]*)</a>", RegexOptions.IgnoreCase)
    If l_reg.IsMatch(l_html) Then

      For Each l_match As Match In l_reg.Matches(l_html)
        Dim l_dept As New cls_localization
        l_dept.name = l_match.Groups(2).Value
        l_dept.tag = l_match.Groups(1).Value
        e_list.Add(l_dept)
      Next

    End If
  End Sub

  ''' <summary>
  ''' The current week reads the releases page and the next week the pre-releases page; each film
  ''' number found is expanded through set_informations.
  ''' </summary>
  Public Overrides Function get_new_film_for_week(ByVal e_week As enum_cinema_week) As cls_movie_list

    Dim l_ret As New cls_movie_list
    Dim l_url As String = Nothing
    Select Case e_week
      Case enum_cinema_week.current
        l_url = "http://es.movies.yahoo.com/estrenos-cine.html"
      Case enum_cinema_week.next
        l_url = "http://es.movies.yahoo.com/preestrenos-cine/"
    End Select


    Dim l_html As String = cls_http.instance.get_url(l_url)
    Dim l_reg As New Regex("<dt><a href='/./([^/]*)/index-(\d*).html'>([^<]*)</a> </dt>", RegexOptions.IgnoreCase)

    If l_reg.IsMatch(l_html) Then

      For Each l_match As Match In l_reg.Matches(l_html)
        Dim l_tags As cls_movie_tags = set_informations(CInt(l_match.Groups(2).Value))
        l_ret.add(l_tags)
      Next

    End If

    Return l_ret
  End Function
#End Region

End Class
