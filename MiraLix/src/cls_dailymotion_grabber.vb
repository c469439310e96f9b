' Downloads a Dailymotion RSS feed, turns each item into a cls_result, and raises evt_new_result
' for every video whose player URL is new. It raises evt_no_result when the first page of a query
' yields nothing. search and browse_per_category clear h_cache, then call get_videos for feed
' pages 0 to 7, so h_cache drops repeats across the pages of one query. search_argument or
' browse_argument must be set before the matching call. Events are raised synchronously while
' get_videos parses the feed.
Imports ZalviVo.cls_log
Imports DomotixTools
Imports DomotixTools.cls_tools
Imports DomotixTools.cls_plugin
Imports ZalviVo

Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports System.Reflection.Assembly
Imports System.Drawing.Image
Imports System.Xml

Public Class cls_dailymotion_grabber


    'déclaration des variables
    Private h_cache As Hashtable

    'déclaration des évènements
    Public Event evt_new_result(ByVal e_result As cls_result)
    Public Event evt_no_result()


    Public search_argument As String
    Public browse_argument As String

    Public Sub New()
        Me.h_cache = New Hashtable
    End Sub
    Public Function get_videos(ByVal e_url As String) As Boolean
        Dim s_file As String
        Dim s_http As String
        Dim re As Boolean = False

        s_http = cls_http.instance.get_url(e_url)
        ' Prefixed names are rewritten with underscores so that the plain names passed to
        ' SelectSingleNode below match without a namespace manager.
        s_http = s_http.Replace("media:group", "media_group").Replace("media:content", "media_content").Replace("dm:videorating", "dm_videorating").Replace("media:thumbnail", "media_thumbnail")

        If s_http = "" Then
        Else
            ' The feed text is saved to a file under TEMP, named from the tick count, and the
            ' parser loads that file.
            s_file = Environment.GetEnvironmentVariable("TEMP") & "\trailer_" & Environment.TickCount.ToString & ".xml"
            Dim s As New StreamWriter(s_file)
            s.Write(s_http)
            s.Close()


            'lecture de la page avec un parser xml
            Dim xp As New XmlDocument
            xp.XmlResolver = Nothing

            Try


                xp.Load(s_file)
                ' Only item children of the root's first child are read, which is where RSS puts
                ' its entries; a missing node anywhere below throws and is caught at the end.
                For Each node As XmlNode In xp.DocumentElement.ChildNodes(0).ChildNodes
                    If node.Name = "item" Then
                        Dim obj_movie As New cls_result
                        obj_movie.title = node.SelectSingleNode("title").InnerText
                        ' Only the first character of the rating text is used, so a rating of 4.7
                        ' becomes 4.
                        obj_movie.rank = CDec(node.SelectSingleNode("dm_videorating").InnerText(0).ToString)
                        obj_movie.date = node.SelectSingleNode("pubDate").InnerText
                        ' Keeps the text after the first comma, leading space included; without a
                        ' comma, IndexOf returns -1 and the whole string stays.
                        obj_movie.date = obj_movie.date.Substring(obj_movie.date.IndexOf(",") + 1)
                        'récupération du visuel
                        obj_movie.image_url = node.SelectSingleNode("media_thumbnail").Attributes("url").Value
                        obj_movie.image = cls_http.instance.get_picture(obj_movie.image_url, False)

                        'récupération de l'url de la vidéo
                        For Each media As XmlNode In node.SelectSingleNode("media_group").ChildNodes
                            If media.Attributes("type").Value = "application/x-shockwave-flash" Then
                                obj_movie.url = "http://www.videoviewer.example/tools/daily_motion_visualization.php?url=" & media.Attributes("url").Value

                                'récupération de la durée de la vidéo
                                If Not IsNothing(media.Attributes("duration")) Then
                                    obj_movie.duration = cls_tools.second_to_time(CInt(media.Attributes("duration").Value), False, False)
                                End If


                                ' The player URL keys h_cache, so a video already raised during
                                ' this query is skipped and does not set re.
                                If Not Me.h_cache.ContainsKey(obj_movie.url) Then
                                    RaiseEvent evt_new_result(obj_movie)
                                    Me.h_cache.Add(obj_movie.url, obj_movie.url)
                                    re = True
                                End If
                            End If
                        Next
                    End If
                Next


            Catch ex As Exception
                ' Results raised before the error stay raised, and re keeps its value.
                log(enum_log_criticity.error, "Erreur lors de la récupération des vidéos:" & ex.Message)
            End Try
        End If

        Return re
    End Function

    Public Sub search()
        Me.h_cache.Clear()
        Dim s_url As String
        Dim i As Byte
        For i = 0 To 7

            s_url = "http://www.dailymotion.com/rss/relevance/search/""" & Me.search_argument & """/" & i

            ' Every page is fetched; evt_no_result fires only when page 0 adds no new video, never
            ' for a later empty page.
            If Not get_videos(s_url) And i = 0 Then
                RaiseEvent evt_no_result()
            End If
        Next
    End Sub
    Public Sub browse_per_category()
        Me.h_cache.Clear()
        Dim s_url As String
        Dim i As Byte
        For i = 0 To 7

            s_url = "http://www.dailymotion.com/rss/cluster/" & Me.browse_argument & "/" & i

            If Not get_videos(s_url) And i = 0 Then
                RaiseEvent evt_no_result()
            End If
        Next
    End Sub
End Class
