''' <summary>
''' The feed directory the rss module searches: its search page lists, in the form
''' cls_rss_searcher reads, each feed of web_data\rss_directory\directory.xml whose name, key words
''' or description hold every word of mMotsCles.
''' </summary>
Public Class rss_directory
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.lamoooche.com"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        If e_request.url.AbsolutePath <> "/rechercher_fil_information.php" Then Return not_found(e_request)
        Dim l_words As String() = e_request.query("mMotsCles").ToLower.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim l_doc As New XmlDocument
        l_doc.Load(Path.Combine(data_path("rss_directory"), "directory.xml"))
        Dim l_html As New StringBuilder("<html><body><h1>Recherche de flux</h1>" & vbLf)
        For Each l_feed As XmlElement In l_doc.SelectNodes("/directory/feed")
            Dim l_text As String = (l_feed.GetAttribute("name") & " " & l_feed.GetAttribute("keywords") & " " & l_feed.InnerText).ToLower
            If l_words.Length = 0 OrElse Not Array.TrueForAll(l_words, Function(w) l_text.Contains(w)) Then Continue For
            Dim l_name As String = l_feed.GetAttribute("name")
            Dim l_slug As String = Text.RegularExpressions.Regex.Replace(l_feed.GetAttribute("name").ToLower, "[^a-z0-9]+", "-")
            l_html.Append("<div class=""fiche-flux-rss"">" & vbLf)
            l_html.Append("<h2><a href=""./" & l_feed.GetAttribute("num") & ",flux-rss-" & l_slug & """ title=""D&eacute;tail du flux " & l_name & """>" & l_name & "</a></h2>" & vbLf)
            l_html.Append("<div class=""fiche-flux-rss-desc"" ><em>" & l_feed.InnerText.Trim & "</em></div>" & vbLf)
            l_html.Append("<input name=""urlrss"" class=""formulaire_field"" type=""text"" value=""" & l_feed.GetAttribute("url") & """ size=""55"" maxlength=""255"" />" & vbLf)
            l_html.Append("</div>" & vbLf)
        Next
        l_html.Append("</body></html>")
        Return New cls_response(200, "text/html", l_html.ToString)
    End Function
End Class
