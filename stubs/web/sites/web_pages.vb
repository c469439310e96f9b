''' <summary>
''' The web as the browser control of the internet module sees it: the search engine
''' (www.google.fr/search?q=…) answers with a result page listing the pages of
''' web_data\web_pages\pages.xml whose title or text holds a word of the query, and each of those
''' pages (the module's default home page among them) is served at its address, with a text field
''' to write into, links to the others, and a script opening its popup window when it has one.
''' </summary>
Public Class web_pages
    Inherits cls_site

    Private Shared Function pages() As XmlDocument
        Dim l_doc As New XmlDocument
        l_doc.Load(Path.Combine(data_path("web_pages"), "pages.xml"))
        Return l_doc
    End Function

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Dim l_hosts As New List(Of String) From {"www.google.fr"}
            For Each l_page As XmlElement In pages().SelectNodes("/pages/page")
                l_hosts.Add(New Uri(l_page.GetAttribute("address")).Host)
            Next
            Return l_hosts.ToArray
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_pages As XmlDocument = pages()
        If e_request.host = "www.google.fr" AndAlso e_request.url.AbsolutePath = "/search" Then
            Dim l_query As String = e_request.query("q").Trim
            Dim l_html As New StringBuilder("<html><head><title>" & Web.HttpUtility.HtmlEncode(l_query) & " - Recherche</title></head><body>" & vbLf)
            l_html.Append("<form action=""/search""><input type=""text"" name=""q"" value=""" & Web.HttpUtility.HtmlAttributeEncode(l_query) & """></form>" & vbLf)
            Dim l_found As Integer = 0
            For Each l_page As XmlElement In l_pages.SelectNodes("/pages/page")
                Dim l_text As String = (l_page.GetAttribute("title") & " " & l_page.InnerText).ToLower
                If Array.Exists(l_query.ToLower.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries), Function(w) l_text.Contains(w)) Then
                    l_html.Append("<p><a href=""" & l_page.GetAttribute("address") & """>" & Web.HttpUtility.HtmlEncode(l_page.GetAttribute("title")) & "</a><br>" & Web.HttpUtility.HtmlEncode(l_page.InnerText) & "</p>" & vbLf)
                    l_found += 1
                End If
            Next
            If l_found = 0 Then l_html.Append("<p>Aucun résultat pour " & Web.HttpUtility.HtmlEncode(l_query) & "</p>" & vbLf)
            Return New cls_response(200, "text/html", l_html.Append("</body></html>").ToString)
        End If
        For Each l_page As XmlElement In l_pages.SelectNodes("/pages/page")
            If l_page.GetAttribute("address") = e_request.url.GetLeftPart(UriPartial.Path) Then Return New cls_response(200, "text/html", page_html(l_page))
        Next
        Return not_found(e_request)
    End Function

    Private Function page_html(ByVal e_page As XmlElement) As String
        Dim l_html As New StringBuilder("<html><head><title>" & Web.HttpUtility.HtmlEncode(e_page.GetAttribute("title")) & "</title>")
        If e_page.HasAttribute("popup") Then l_html.Append("<script>window.open('" & e_page.GetAttribute("popup") & "');</script>")
        l_html.Append("</head><body>" & vbLf & "<h1>" & Web.HttpUtility.HtmlEncode(e_page.GetAttribute("title")) & "</h1>" & vbLf)
        l_html.Append("<p>" & Web.HttpUtility.HtmlEncode(e_page.InnerText) & "</p>" & vbLf & "<form><input type=""text"" name=""message""></form>" & vbLf)
        For Each l_other As XmlElement In e_page.ParentNode.SelectNodes("page")
            If Not l_other Is e_page Then l_html.Append("<a href=""" & l_other.GetAttribute("address") & """>" & Web.HttpUtility.HtmlEncode(l_other.GetAttribute("title")) & "</a><br>" & vbLf)
        Next
        Return l_html.Append("</body></html>").ToString
    End Function
End Class
