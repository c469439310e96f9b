Imports System.Drawing
Imports System.Globalization

''' <summary>
''' The video site (www.dailymotion.com): its RSS feeds, three videos a page, built from
''' data\dailymotion\videos.txt: the search (/rss/relevance/search/"words"[/page], the videos whose
''' title holds the words, case and accents ignored) and the categories (/rss/cluster/code/page);
''' and each video's thumbnail (/thumbnail/id.jpg), drawn with its title.
''' </summary>
Public Class dailymotion
    Inherits cls_site

    Private Const page_size As Integer = 3

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.dailymotion.com"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_parts As String() = Uri.UnescapeDataString(e_request.url.AbsolutePath).Trim("/"c).Split("/"c)
        Dim l_videos As List(Of String()) = load()
        If l_parts.Length >= 4 AndAlso l_parts(0) = "rss" AndAlso l_parts(1) = "relevance" AndAlso l_parts(2) = "search" Then
            Dim l_words As String = l_parts(3).Trim(""""c)
            Dim l_compare As CompareInfo = CultureInfo.InvariantCulture.CompareInfo
            Return feed(l_videos.FindAll(Function(v) l_compare.IndexOf(v(5), l_words, CompareOptions.IgnoreCase Or CompareOptions.IgnoreNonSpace) >= 0), l_parts, 4)
        ElseIf l_parts.Length >= 3 AndAlso l_parts(0) = "rss" AndAlso l_parts(1) = "cluster" Then
            Return feed(l_videos.FindAll(Function(v) v(1) = l_parts(2)), l_parts, 3)
        ElseIf l_parts.Length = 2 AndAlso l_parts(0) = "thumbnail" Then
            Dim l_video As String() = l_videos.Find(Function(v) v(0) & ".jpg" = l_parts(1))
            If IsNothing(l_video) Then Return not_found(e_request)
            Return New cls_response(200, "image/jpeg", draw(l_video(5)))
        End If
        Return not_found(e_request)
    End Function

    ''' <summary>
    ''' Each line: id|category|rating|publication date|duration in seconds|title.
    ''' </summary>
    Private Shared Function load() As List(Of String())
        Dim l_videos As New List(Of String())
        For Each l_line As String In File.ReadAllLines(Path.Combine(data_path("dailymotion"), "videos.txt"))
            If l_line.Trim <> "" And Not l_line.StartsWith("#") Then l_videos.Add(l_line.Split("|"c))
        Next
        Return l_videos
    End Function

    ''' <summary>
    ''' The page of the feed whose number is the path part e_page_part (0 when absent): an RSS
    ''' channel whose items carry the title, rating, date, thumbnail and the flash player's URL
    ''' with the duration.
    ''' </summary>
    Private Shared Function feed(ByVal e_videos As List(Of String()), ByVal e_parts As String(), ByVal e_page_part As Integer) As cls_response
        Dim l_page As Integer = 0
        If e_parts.Length > e_page_part Then l_page = CInt(e_parts(e_page_part))
        Dim l_xml As New StringBuilder
        l_xml.Append("<?xml version=""1.0"" encoding=""utf-8""?><rss version=""2.0"" xmlns:media=""http://search.yahoo.com/mrss"" xmlns:dm=""http://www.dailymotion.com/dmrss""><channel><title>Dailymotion</title>")
        For l_index As Integer = l_page * page_size To Math.Min(e_videos.Count, (l_page + 1) * page_size) - 1
            Dim l_video As String() = e_videos(l_index)
            l_xml.Append("<item><title>" & Security.SecurityElement.Escape(l_video(5)) & "</title><dm:videorating>" & l_video(2) & "</dm:videorating><pubDate>" & l_video(3) & "</pubDate>" & _
                "<media:thumbnail url=""http://www.dailymotion.com/thumbnail/" & l_video(0) & ".jpg"" />" & _
                "<media:group><media:content url=""http://www.dailymotion.com/swf/" & l_video(0) & """ type=""application/x-shockwave-flash"" duration=""" & l_video(4) & """ />" & _
                "<media:content url=""http://www.dailymotion.com/video/" & l_video(0) & ".flv"" type=""video/x-flv"" duration=""" & l_video(4) & """ /></media:group></item>")
        Next
        l_xml.Append("</channel></rss>")
        Return New cls_response(200, "application/rss+xml", l_xml.ToString)
    End Function

    ''' <summary>
    ''' A 160x120 JPEG: a colour taken from the title, with the title written on it.
    ''' </summary>
    Private Shared Function draw(ByVal e_title As String) As Byte()
        Using l_bitmap As New Bitmap(160, 120), l_graphics As Graphics = Graphics.FromImage(l_bitmap), l_stream As New MemoryStream
            Dim l_hash As Integer = e_title.GetHashCode And &HFFFFFF
            l_graphics.Clear(Color.FromArgb(64 + (l_hash And &H7F), 64 + ((l_hash >> 8) And &H7F), 64 + ((l_hash >> 16) And &H7F)))
            l_graphics.DrawString(e_title, SystemFonts.DefaultFont, Brushes.White, New RectangleF(8, 8, 144, 104))
            l_bitmap.Save(l_stream, Imaging.ImageFormat.Jpeg)
            Return l_stream.ToArray
        End Using
    End Function
End Class
