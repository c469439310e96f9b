''' <summary>
''' The horoscope site: horoscopes/horoscope_&lt;sign&gt;.html gives the sections of that sign in
''' web_data\horoscope\signs.xml, each a heading followed by its text, in the form the horoscope
''' module's grabber reads.
''' </summary>
Public Class horoscope_pages
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.horoscope.fr"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_page As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(e_request.url.AbsolutePath, "^/horoscopes/horoscope_([a-z]+)\.html$")
        If Not l_page.Success Then Return not_found(e_request)
        Dim l_doc As New XmlDocument
        l_doc.Load(Path.Combine(data_path("horoscope"), "signs.xml"))
        Dim l_sign As XmlElement = Nothing
        For Each l_element As XmlElement In l_doc.SelectNodes("/horoscope/sign")
            If l_element.GetAttribute("name") = l_page.Groups(1).Value Then l_sign = l_element
        Next
        If l_sign Is Nothing Then Return not_found(e_request)
        Dim l_html As New StringBuilder("<html><body><table>" & vbLf)
        For Each l_section As XmlElement In l_sign.SelectNodes("section")
            l_html.Append("<tr><td><span class=""hororub""><font color=""#000000""><img src=""/images/rubrique.gif""  alt="""">" & Web.HttpUtility.HtmlEncode(l_section.GetAttribute("title")) & "</font></span></td></tr>" & vbLf)
            l_html.Append("<tr><td><span class=""horo4""><font color=""#000000"">" & Web.HttpUtility.HtmlEncode(l_section.InnerText.Trim) & "</font></span></td></tr>" & vbLf)
        Next
        l_html.Append("</table></body></html>")
        Return New cls_response(200, "text/html", l_html.ToString)
    End Function
End Class
