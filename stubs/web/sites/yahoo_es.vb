Imports System.Drawing

''' <summary>
''' The Spanish cinema site (es.movies.yahoo.com, its posters on eur.i1.yimg.com), from the files of
''' data\yahoo_es: films.txt (each film's page, its photo page, this week's and next week's
''' releases), towns.txt (the towns by first letter, over the letter's numbered index pages) and
''' cinemas.txt (a town's cinemas and each cinema's films).
''' </summary>
Public Class yahoo_es
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"es.movies.yahoo.com", "eur.i1.yimg.com"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_parts As String() = Uri.UnescapeDataString(e_request.url.AbsolutePath).Trim("/"c).Split("/"c)
        Dim l_last As String = l_parts(l_parts.Length - 1)
        Dim l_films As List(Of String()) = load("films.txt")
        Dim l_html As New StringBuilder("<html><head>")
        If e_request.host = "eur.i1.yimg.com" Then
            Dim l_film As String() = l_films.Find(Function(f) f(0) & ".jpg" = l_last)
            If IsNothing(l_film) Then Return not_found(e_request)
            Return New cls_response(200, "image/jpeg", allocine.poster(l_film(3)))
        ElseIf l_parts(0) = "estrenos-cine.html" Or l_parts(0) = "preestrenos-cine" Then
            l_html.Append("<title>Estrenos - Yahoo! Cine</title></head><body><dl>")
            For Each l_film As String() In l_films.FindAll(Function(f) f(1) = If(l_parts(0) = "preestrenos-cine", "1", "0"))
                l_html.Append("<dt><a href='/" & l_film(2)(0) & "/" & l_film(2) & "/index-" & l_film(0) & ".html'>" & l_film(3) & "</a> </dt><dd>" & l_film(4) & "</dd>" & vbLf)
            Next
            l_html.Append("</dl>")
        ElseIf l_parts(0) = "salas-cine" And l_parts.Length = 3 Then
            Dim l_page As String = If(l_last = "index.html", "1", l_last.Replace("index-", "").Replace(".html", ""))
            Dim l_towns As List(Of String()) = load("towns.txt").FindAll(Function(t) t(0).StartsWith(l_parts(1).ToLower))
            l_html.Append("<title>Salas de cine - Yahoo! Cine</title></head><body><ul>")
            For Each l_town As String() In l_towns.FindAll(Function(t) If(t.Length > 2, t(2), "1") = l_page)
                l_html.Append("<li><a href='/cartelera/" & l_town(0)(0) & "/" & l_town(0) & "/all-movies.html'>" & l_town(1) & "</a></li>" & vbLf)
            Next
            l_html.Append("</ul>")
            For Each l_other As String In l_towns.Where(Function(t) t.Length > 2).Select(Function(t) t(2)).Distinct
                l_html.Append("<a href='/salas-cine/" & l_parts(1).ToLower & "/index-" & l_other & ".html'>" & l_other & "</a> ")
            Next
        ElseIf l_parts(0) = "cartelera" And l_last = "all-movies.html" Then
            l_html.Append("<title>Cartelera - Yahoo! Cine</title></head><body>")
            For Each l_cinema As String() In load("cinemas.txt").FindAll(Function(c) c(1) = l_parts(2))
                l_html.Append("<h2>" & l_cinema(3) & "</h2>" & vbLf & "<p><a href=""/cartelera/" & l_cinema(1)(0) & "/" & l_cinema(1) & "/" & l_cinema(2) & "/listings-" & l_cinema(0) & ".html"">Ver la cartelera completa</a></p>" & vbLf)
            Next
        ElseIf l_parts(0) = "cartelera" And l_last.StartsWith("listings-") Then
            Dim l_cinema As String() = load("cinemas.txt").Find(Function(c) "listings-" & c(0) & ".html" = l_last)
            If IsNothing(l_cinema) Then Return not_found(e_request)
            l_html.Append("<title>" & l_cinema(3) & " - Yahoo! Cine</title></head><body>")
            For Each l_num As String In l_cinema(4).Split(" "c)
                Dim l_film As String() = l_films.Find(Function(f) f(0) = l_num)
                l_html.Append("<h4><a href=""/" & l_film(2)(0) & "/" & l_film(2) & "/index-" & l_film(0) & ".html"">" & l_film(3) & "</a></h4>" & vbLf)
            Next
        ElseIf l_last.StartsWith("index-") Or l_last.StartsWith("photos-") Then
            Dim l_film As String() = l_films.Find(Function(f) l_last.StartsWith("index-" & f(0) & ".") Or l_last.StartsWith("photos-" & f(0) & "-"))
            If IsNothing(l_film) Then Return not_found(e_request)
            l_html.Append("<title>" & l_film(3) & " - Yahoo! Cine</title></head><body>")
            If l_last.StartsWith("photos-") Then
                l_html.Append("<img src=""http://eur.i1.yimg.com/eur.yimg.com/ng/mo/uno/" & l_film(0)(0) & "/" & l_film(0).Substring(1) & "/" & l_film(0) & ".jpg"" />")
            Else
                l_html.Append("<dl><dt>Género</dt><dd>" & l_film(4) & "</dd><dt>Duraci&oacute;n</dt><dd>" & l_film(5) & "</dd><dt>Estreno</dt><dd>" & l_film(6) & "</dd>" & _
                    "<dt>Director</dt><dd><a href='/artists/" & l_film(7).ToLower.Substring(0, 1) & "/" & l_film(7).ToLower.Replace(" ", "-") & "/index-1.html'>" & l_film(7) & "</a></dd>" & _
                    "<dt>Reparto</dt><dd>" & l_film(8) & "</dd></dl>" & vbLf & _
                    "<a href=""/" & l_film(2)(0) & "/" & l_film(2) & "/photos-" & l_film(0) & "-1.html"">Fotos</a>" & vbLf & _
                    "<h3>SINOPSIS</h3>" & vbLf & "<p>" & l_film(9) & "</p><h3>Más</h3>")
            End If
        Else
            Return not_found(e_request)
        End If
        l_html.Append("</body></html>")
        Return New cls_response(200, "text/html", l_html.ToString)
    End Function

    Private Shared Function load(ByVal e_file As String) As List(Of String())
        Dim l_rows As New List(Of String())
        For Each l_line As String In File.ReadAllLines(Path.Combine(data_path("yahoo_es"), e_file))
            If l_line.Trim <> "" And Not l_line.StartsWith("#") Then l_rows.Add(l_line.Split("|"c))
        Next
        Return l_rows
    End Function
End Class
