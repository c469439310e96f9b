Imports System.Drawing
Imports System.Globalization

''' <summary>
''' The French cinema site (www.allocine.fr, its posters on images.allocine.fr), from the files of
''' data\allocine: films.txt (each film's page, and the films out on a Wednesday, weeks counted from
''' this week), cinemas.txt (the cinemas whose postcode starts with the one asked) and seances.txt
''' (a cinema's films with their times for each day); its search gives the films whose title holds
''' every word searched, the exact title first.
''' </summary>
Public Class allocine
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.allocine.fr", "images.allocine.fr"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_path As String = Uri.UnescapeDataString(e_request.url.AbsolutePath)
        Dim l_films As List(Of String()) = load("films.txt")
        Dim l_html As New StringBuilder("<html><head>")
        If l_path.StartsWith("/medias/affiches/") Then
            Dim l_film As String() = l_films.Find(Function(f) "/medias/affiches/" & f(0) & ".jpg" = l_path)
            If IsNothing(l_film) Then Return not_found(e_request)
            Return New cls_response(200, "image/jpeg", poster(l_film(2)))
        ElseIf l_path.StartsWith("/film/fichefilm_gen_cfilm=") Then
            Dim l_film As String() = l_films.Find(Function(f) "/film/fichefilm_gen_cfilm=" & f(0) & ".html" = l_path)
            If IsNothing(l_film) Then Return not_found(e_request)
            l_html.Append("<title>" & l_film(2) & "</title></head><body><table><tr>")
            If l_film(9) = "1" Then l_html.Append("<td valign=""top"" width=""120""> <img src=""http://images.allocine.fr/medias/affiches/" & l_film(0) & ".jpg"" border=""0"" alt="""" class=""affichette"" /></td>")
            l_html.Append("<td><h4>Genre : <a href=""/film/alaffiche_genre_gen_genre=" & l_film(0) & "&genretxt=" & l_film(3).ToLower.Replace(" ", "") & ".html"" class=""link1"">" & l_film(3) & "</a></h4>" & _
                "<h4>Durée : " & l_film(4) & "</h4>" & vbLf & "<h4>Année de production : " & l_film(5) & "</h4>" & vbLf & _
                If(l_film(6) = "", "", "<h4>Réalisé par <a href=""/personne/fichepersonne_gen_cpersonne=1.html"" class=""link1"">" & l_film(6) & "</a></h4>") & _
                "<h4>Avec " & l_film(7) & "&nbsp;&nbsp;<a href=""/film/casting_gen_cfilm=" & l_film(0) & ".html"">plus...</a></h4></td></tr>" & vbLf & _
                "<tr><td valign=""top"" style=""padding:10 0 0 0""><div align=""justify""><h4>" & l_film(8) & "</h4></div></td></tr></table>")
        ElseIf l_path.StartsWith("/recherche/") Then
            Dim l_text As String = e_request.query("motcle").Trim.ToLower
            Dim l_words As String() = l_text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim l_found As List(Of String()) = l_films.FindAll(Function(f) l_words.Length > 0 AndAlso Array.TrueForAll(l_words, Function(w) f(2).ToLower.Contains(w)))
            l_found.Sort(Function(a, b) -(a(2).ToLower = l_text).CompareTo(b(2).ToLower = l_text))
            l_html.Append("<title>Recherche</title></head><body>")
            For Each l_film As String() In l_found
                l_html.Append("<a href=""/film/fichefilm_gen_cfilm=" & l_film(0) & ".html"" class=""link1""><b>" & l_film(2) & "</b></a><h4 style=""color: #808080"">" & l_film(5) & "</h4>" & vbLf)
            Next
        ElseIf l_path.StartsWith("/film/agenda_gen_date=") Then
            Dim l_week As Integer = week_of(l_path.Substring(22).Replace(".html", ""))
            l_html.Append("<title>Agenda des sorties</title></head><body>")
            For Each l_film As String() In l_films.FindAll(Function(f) CInt(f(1)) = l_week)
                l_html.Append("<p><a class=""link1"" href=""/film/fichefilm_gen_cfilm=" & l_film(0) & ".html"">" & l_film(2) & "</a></p>" & vbLf)
            Next
        ElseIf l_path.StartsWith("/salle/salleparcodepostal_gen_codepostal=") Then
            Dim l_zip As String = l_path.Substring(41).Replace(".html", "")
            If l_zip = "" Or Not IsNumeric(l_zip) Then Return not_found(e_request)
            l_html.Append("<title>Salles de cinéma</title></head><body>")
            For Each l_cinema As String() In load("cinemas.txt").FindAll(Function(c) c(1).StartsWith(l_zip))
                l_html.Append("<a href=""/seance/salle_gen_csalle=P" & l_cinema(0) & ".html"" class=""link1""><h3><b>" & l_cinema(2) & "</b></h3></a> " & l_cinema(1) & "<br />" & vbLf)
            Next
        ElseIf l_path.StartsWith("/seance/salle_gen_csalle=P") Then
            Dim l_code As String = l_path.Substring(26).Replace(".html", "")
            If IsNothing(load("cinemas.txt").Find(Function(c) c(0) = l_code)) Then Return not_found(e_request)
            l_html.Append("<title>Séances</title></head><body>")
            Dim l_seances As List(Of String()) = load("seances.txt").FindAll(Function(s) s(0) = l_code)
            For l_index As Integer = 0 To l_seances.Count - 1
                Dim l_film_num As String = l_seances(l_index)(1)
                l_html.Append("<h2><a class=""link1"" href=""/film/fichefilm_gen_cfilm=" & l_film_num & ".html"">" & l_films.Find(Function(f) f(0) = l_film_num)(2) & "</a></h2>" & vbLf)
                For Each l_day As Char In l_seances(l_index)(2)
                    l_html.Append("<div id=""div_seance" & l_index & "_jour" & l_day & """>")
                    For Each l_time As String In l_seances(l_index)(3).Split(" "c)
                        l_html.Append("<b>" & l_time & "</b> ")
                    Next
                    l_html.Append("</div><form name=""reserver"" action=""/reserver""></form>" & vbLf)
                Next
            Next
        Else
            Return not_found(e_request)
        End If
        l_html.Append("</body></html>")
        Return New cls_response(200, "text/html", l_html.ToString)
    End Function

    Private Shared Function load(ByVal e_file As String) As List(Of String())
        Dim l_rows As New List(Of String())
        For Each l_line As String In File.ReadAllLines(Path.Combine(data_path("allocine"), e_file))
            If l_line.Trim <> "" And Not l_line.StartsWith("#") Then l_rows.Add(l_line.Split("|"c))
        Next
        Return l_rows
    End Function

    ''' <summary>
    ''' Weeks from this week to the Wednesday e_date names, written as the site writes its dates
    ''' (dd/MM/yyyy); 99 for a date that names no Wednesday.
    ''' </summary>
    Private Shared Function week_of(ByVal e_date As String) As Integer
        Dim l_this_wednesday As Date = Today.AddDays(-((Today.DayOfWeek - DayOfWeek.Wednesday + 7) Mod 7))
        For Each l_format As String In New String() {"dd/MM/yyyy"}
            Dim l_date As Date
            If Date.TryParseExact(e_date, l_format, CultureInfo.InvariantCulture, DateTimeStyles.None, l_date) AndAlso l_date.DayOfWeek = DayOfWeek.Wednesday Then
                Return CInt(Math.Round((l_date - l_this_wednesday).TotalDays / 7))
            End If
        Next
        Return 99
    End Function

    ''' <summary>
    ''' A 120x160 JPEG poster: a colour taken from the title, with the title written on it.
    ''' </summary>
    Friend Shared Function poster(ByVal e_title As String) As Byte()
        Using l_bitmap As New Bitmap(120, 160), l_graphics As Graphics = Graphics.FromImage(l_bitmap), l_stream As New MemoryStream
            Dim l_hash As Integer = e_title.GetHashCode And &HFFFFFF
            l_graphics.Clear(Color.FromArgb(32 + (l_hash And &H7F), 32 + ((l_hash >> 8) And &H7F), 32 + ((l_hash >> 16) And &H7F)))
            l_graphics.DrawString(e_title, New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold), Brushes.White, New RectangleF(6, 50, 108, 100))
            l_bitmap.Save(l_stream, Imaging.ImageFormat.Jpeg)
            Return l_stream.ToArray
        End Using
    End Function
End Class
