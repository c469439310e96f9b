' Stand-in for the RssReader library, which no registry serves: reads an RSS 2.0 feed (a URL
' through the default proxy, or a file) into the members that DomotixTools.cls_rss calls.
Imports System.Xml

Public Class RssReader

    Public Function Retrieve(ByVal url As String) As RssFeed
        Dim l_doc As New XmlDocument
        l_doc.Load(url)
        Dim l_feed As New RssFeed
        For Each l_node As XmlNode In l_doc.SelectNodes("/rss/channel/item")
            Dim l_item As New RssItem
            l_item.Title = read(l_node, "title")
            l_item.Description = read(l_node, "description")
            l_item.Author = read(l_node, "author")
            l_item.Comments = read(l_node, "comments")
            l_item.Pubdate = read(l_node, "pubDate")
            l_item.Link = read(l_node, "link")
            l_feed.Items.Add(l_item)
        Next
        Return l_feed
    End Function

    Private Shared Function read(ByVal e_node As XmlNode, ByVal e_name As String) As String
        Dim l_child As XmlNode = e_node.SelectSingleNode(e_name)
        If l_child Is Nothing Then Return ""
        Return l_child.InnerText
    End Function

End Class

Public Class RssFeed
    Public Items As New List(Of RssItem)
End Class

Public Class RssItem
    Public Title As String
    Public Description As String
    Public Author As String
    Public Comments As String
    Public Pubdate As String
    Public Link As String
End Class
