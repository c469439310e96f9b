''' <summary>
''' The RSS feeds the rss module reads (its default feed and those the feed directory lists): each
''' file web_data\rss_feeds\*.xml holds one feed, &lt;feed url title&gt; with its
''' &lt;item title author date link&gt;description&lt;/item&gt;, read again at each request and
''' served as RSS 2.0 at its url.
''' </summary>
Public Class rss_feeds
    Inherits cls_site

    Private Shared Function feeds() As List(Of XmlElement)
        Dim l_feeds As New List(Of XmlElement)
        If Not Directory.Exists(data_path("rss_feeds")) Then Return l_feeds
        For Each l_file As String In Directory.GetFiles(data_path("rss_feeds"), "*.xml")
            Dim l_doc As New XmlDocument
            Try
                l_doc.Load(l_file)
                l_feeds.Add(l_doc.DocumentElement)
            Catch ex As IOException
            Catch ex As XmlException
            End Try
        Next
        Return l_feeds
    End Function

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return feeds.ConvertAll(Function(f) New Uri(f.GetAttribute("url")).Host.ToLower).ToArray
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_feed As XmlElement = feeds.Find(Function(f) New Uri(f.GetAttribute("url")).PathAndQuery = e_request.url.PathAndQuery AndAlso New Uri(f.GetAttribute("url")).Host.ToLower = e_request.host)
        If l_feed Is Nothing Then Return not_found(e_request)
        Dim l_text As New StringWriter
        Using l_writer As New XmlTextWriter(l_text)
            l_writer.WriteStartElement("rss")
            l_writer.WriteAttributeString("version", "2.0")
            l_writer.WriteStartElement("channel")
            l_writer.WriteElementString("title", l_feed.GetAttribute("title"))
            l_writer.WriteElementString("link", l_feed.GetAttribute("url"))
            l_writer.WriteElementString("description", l_feed.GetAttribute("title"))
            For Each l_item As XmlElement In l_feed.SelectNodes("item")
                l_writer.WriteStartElement("item")
                l_writer.WriteElementString("title", l_item.GetAttribute("title"))
                l_writer.WriteElementString("link", l_item.GetAttribute("link"))
                l_writer.WriteElementString("description", l_item.InnerText.Trim)
                l_writer.WriteElementString("author", l_item.GetAttribute("author"))
                l_writer.WriteElementString("pubDate", Date.Parse(l_item.GetAttribute("date"), Globalization.CultureInfo.InvariantCulture).ToString("r"))
                l_writer.WriteEndElement()
            Next
            l_writer.WriteEndElement()
            l_writer.WriteEndElement()
        End Using
        Return New cls_response(200, "application/rss+xml", "<?xml version=""1.0"" encoding=""utf-8""?>" & l_text.ToString)
    End Function
End Class
