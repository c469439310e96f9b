Imports System.Drawing

''' <summary>
''' The Spanish film site the video module reads when the language is Spanish: alpacine.com (search
''' and film pages, its posters on img.alpacine.com), built from web_data\films\films.xml; each
''' poster is drawn from the film's title. (The French one is the allocine site.)
''' </summary>
Public Class film_sites
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.alpacine.com", "img.alpacine.com"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_path As String = e_request.url.AbsolutePath
        Dim l_match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(l_path.TrimEnd("/"c).Substring(l_path.TrimEnd("/"c).LastIndexOf("/"c) + 1), "\d+")
        Dim l_film As XmlElement = Nothing
        If l_match.Success Then l_film = find_film(l_match.Value)

        If l_path.StartsWith("/buscar/") Then Return search_page(e_request.query("buscar"), "<a href=""http://www.alpacine.com/pelicula/{0}/"">{1}</a> ({2})<br/>")
        If IsNothing(l_film) Then Return not_found(e_request)
        If l_path.StartsWith("/carteles/") Then Return poster(l_film)
        If l_path.StartsWith("/pelicula/") Then Return page_es(l_film)
        Return not_found(e_request)
    End Function

    Private Shared Function films() As XmlNodeList
        Dim l_doc As New XmlDocument
        l_doc.Load(Path.Combine(data_path("films"), "films.xml"))
        Return l_doc.DocumentElement.SelectNodes("film")
    End Function

    Private Shared Function find_film(ByVal e_id As String) As XmlElement
        For Each l_film As XmlElement In films()
            If l_film.GetAttribute("id") = e_id Then Return l_film
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The films whose title holds every word searched, the exact title first; each is written
    ''' with e_format ({0} id, {1} title, {2} year).
    ''' </summary>
    Private Shared Function search_page(ByVal e_text As String, ByVal e_format As String) As cls_response
        Dim l_words As String() = e_text.ToLower.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim l_found As New List(Of XmlElement)
        For Each l_film As XmlElement In films()
            Dim l_title As String = l_film.GetAttribute("title").ToLower
            If l_words.Length > 0 AndAlso Array.TrueForAll(l_words, Function(w) l_title.Contains(w)) Then
                If l_title = e_text.Trim.ToLower Then l_found.Insert(0, l_film) Else l_found.Add(l_film)
            End If
        Next
        Dim l_html As New StringBuilder("<html><head><title>Recherche</title></head><body>")
        For Each l_film As XmlElement In l_found
            l_html.AppendFormat(e_format, l_film.GetAttribute("id"), l_film.GetAttribute("title"), l_film.GetAttribute("year"))
        Next
        Return New cls_response(200, "text/html", l_html.Append("</body></html>").ToString)
    End Function

    Private Shared Function page_es(ByVal e_film As XmlElement) As cls_response
        Dim l_actors As String = String.Join("", Array.ConvertAll(e_film.GetAttribute("actors").Split(","c), Function(a) "<div>" & a.Trim & "</div>"))
        Dim l_html As String = "<html><head><title>" & e_film.GetAttribute("title") & " (" & e_film.GetAttribute("year") & ")</title></head><body>" & _
            "<div><span class=""titulo"">Título original:</span>" & e_film.GetAttribute("title") & "</div>" & _
            "<div><span class=""titulo"">Duración:</span> " & e_film.GetAttribute("minutes") & " minutos</div>" & _
            "<div><span class=""titulo"">Género:</span> <a href=""http://www.alpacine.com/peliculas/generos/1/"">" & e_film.GetAttribute("genre") & "</a></div>" & _
            "<div class=""titulo"">Dirección:</div><div class=""cuerpo""><a href=""http://www.alpacine.com/celebridad/1/"">" & e_film.GetAttribute("director") & "</a></div>" & _
            "<div class=""titulo"">Interpretación:" & l_actors.Substring(5) & "<div class=""clear""></div>" & _
            "<div class=""titulo"">Sinopsis:</div><div class=""cuerpo"">" & e_film.GetAttribute("synopsis") & "</div>" & _
            "<img src=""http://img.alpacine.com/carteles/" & e_film.GetAttribute("id") & "-150.jpg"" /></body></html>"
        Return New cls_response(200, "text/html", l_html)
    End Function

    ''' <summary>
    ''' A 120 x 160 poster with the film's title written on it.
    ''' </summary>
    Private Shared Function poster(ByVal e_film As XmlElement) As cls_response
        Using l_bitmap As New Bitmap(120, 160)
            Using l_graphics As Graphics = Graphics.FromImage(l_bitmap)
                l_graphics.Clear(Color.FromArgb(CInt(e_film.GetAttribute("id")) * 40 Mod 200, 60, 120))
                l_graphics.DrawString(e_film.GetAttribute("title"), SystemFonts.DefaultFont, Brushes.White, New RectangleF(5, 60, 110, 40))
            End Using
            Using l_stream As New MemoryStream
                l_bitmap.Save(l_stream, Imaging.ImageFormat.Png)
                Return New cls_response(200, "image/png", l_stream.ToArray)
            End Using
        End Using
    End Function
End Class
