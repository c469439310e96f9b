' Searches or browses a video site's RSS feeds. search and browse_per_category only build feed
' addresses from search_argument or browse_argument, which must be set first. get_videos downloads
' and parses each feed, raises evt_new_result for each playable result, and reports whether any
' was raised.
Imports System.Text.RegularExpressions
Imports System.Xml
Imports DomotixTools
Imports ZalviVo

Public Class cls_trailer

#Region "DECLARATIONS"
  Public Event evt_new_result(ByVal e_result As cls_result)
  Public Event evt_no_result()

  Public search_argument As String
  Public browse_argument As String

  Private h_cache As New Hashtable
#End Region

#Region "CONSTRUCTEUR/DESTRUCTEUR"

#End Region

#Region "METHODES PRIVEES"
  Public Function get_videos(ByVal e_url As String) As Boolean

    'On s'accapare le résultat de la page en cours
    Dim l_html As String = cls_http.instance.get_url(e_url)
    ' Prefixed names become plain underscore names, so the unprefixed lookups in SelectSingleNode
    ' below can find them.
    l_html = l_html.Replace("media:group", "media_group").Replace("media:content", "media_content").Replace("dm:videorating", "dm_videorating").Replace("media:thumbnail", "media_thumbnail")

    If l_html = "" Then
      Exit Function
    End If

    'we save the XML
    Dim l_filename As String = Environment.GetEnvironmentVariable("TEMP") & "\trailer_" & Environment.TickCount.ToString & ".xml"
    Dim l_sw As New IO.StreamWriter(l_filename)
    l_sw.Write(l_html)
    l_sw.Close()

    'we load it
    Dim l_xml As New XmlDocument
    l_xml.XmlResolver = Nothing
    Dim l_success As Boolean = False
    Try
      l_xml.Load(l_filename)
      Dim l_node As XmlNode, l_attr As XmlNode
      For Each l_node In l_xml.DocumentElement.ChildNodes(0).ChildNodes
        If l_node.Name = "item" Then
          ' A missing node or attribute throws and is logged here, so that item is skipped and the
          ' rest are still read.
          Try
          Dim l_result As New cls_result
          l_result.title = l_node.SelectSingleNode("title").InnerText

          ' Only the rating's first character is kept, so "4.5" becomes rank 4.
          l_result.rank = CDec(l_node.SelectSingleNode("dm_videorating").InnerText.Chars(0).ToString)
          l_result.date = l_node.SelectSingleNode("pubDate").InnerText
          ' Keeps what follows the first comma; with no comma, IndexOf gives -1 and the whole
          ' string stays.
          l_result.date = l_result.date.Substring(l_result.date.IndexOf(",") + 1)

          l_result.image_url = l_node.SelectSingleNode("media_thumbnail").Attributes("url").Value
          l_result.image = cls_http.instance.get_picture(l_result.image_url, False)
          ' Each flash content raises its own event, so one item can yield several results.
          For Each l_attr In l_node.SelectSingleNode("media_group").ChildNodes

            If l_attr.Attributes("type").Value = "application/x-shockwave-flash" Then
              l_result.url = "http://www.video-viewer.example/tools/daily_motion_visualization.php?url=" & l_attr.Attributes("url").Value
              If Not IsNothing(l_attr.Attributes("duration")) Then
                l_result.duration = cls_tools.second_to_time(CInt(l_attr.Attributes("duration").Value), False, False)
              End If
              RaiseEvent evt_new_result(l_result)
              l_success = True
            End If
          Next
          Catch l_ex As Exception
            cls_log.log(cls_log.enum_log_criticity.debug, "Erreur lors de la récupération des vidéos:" & l_ex.Message)
          End Try

        End If
      Next
    Catch ex As Exception
      cls_log.log(cls_log.enum_log_criticity.debug, "Erreur lors de la récupération des vidéos:" & ex.Message)
    Finally
      If IO.File.Exists(l_filename) Then IO.File.Delete(l_filename)
    End Try
    Return l_success
  End Function

  Public Sub search()

    Dim l_url As String = "http://www.dailymotion.com/rss/relevance/search/""" & Uri.EscapeDataString(Me.search_argument) & """"

    If Not Me.get_videos(l_url) Then
      RaiseEvent evt_no_result()
    End If

  End Sub

  Public Sub browse_per_category()

    Me.h_cache.Clear()


    ' Reads cluster pages 0 to 7; only a failed first page raises evt_no_result.
    For l_index As Byte = 0 To 7
      Dim l_url As String = "http://www.dailymotion.com/rss/cluster/" & Me.browse_argument & "/" & l_index

      If Not Me.get_videos(l_url) And l_index = 0 Then
        RaiseEvent evt_no_result()
      End If
    Next
  End Sub
#End Region

End Class
