''' <summary>
''' Looks up album cover art by scraping search pages: first a retailer's audio search by artist and
''' album, then, if no picture came back, an image search by artist and album or, when both are
''' empty, by the title cut at its first dot. Each step fetches HTML through the shared HTTP helper,
''' takes the first regex match as the image address and downloads it, and any exception is logged.
''' </summary>
Public Class cls_cover


    Shared Function get_cover(ByVal e_artist As String, ByVal e_album As String, ByVal e_title As String) As Image
        Try


            Dim url_search, html, regex_pattern, img_url As String
            Dim reg As System.Text.RegularExpressions.Regex
            Dim m As System.Text.RegularExpressions.Match


            'On tente chez fnac

            url_search = "http://www3.fnac.com/search/quick.do?text=" & Uri.EscapeDataString(If(e_artist, "")) & " " & Uri.EscapeDataString(If(e_album, "")) & "+&category=audio"

            html = DomotixTools.cls_http.instance.get_url(url_search)


            ' The product path must hold three single digits and then thirteen digits, and the
            ' four trailing wildcards take the extension, such as ".gif".
            regex_pattern = "http://multimedia.fnac.com/multimedia/images_produits/([^/]*)/(\d)/(\d)/(\d)/(\d\d\d\d\d\d\d\d\d\d\d\d\d)...."
            reg = New System.Text.RegularExpressions.Regex(regex_pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            m = reg.Match(html)

            If m.Success Then

                'on a trouvé qq chose !

                img_url = m.Groups(0).Value
                ' Replace("gif") acts on every "gif" in the address, not only the extension, and
                ' each size folder is mapped to /ZoomPE/.
                img_url = img_url.Replace("gif", "jpg").Replace("/petites/", "/ZoomPE/").Replace("/grandes/", "/ZoomPE/").Replace("/grandes110/", "/ZoomPE/")

                get_cover = DomotixTools.cls_http.instance.get_picture(img_url, False)

            End If


            ' get_cover is the implicit return variable and stays Nothing until a picture is
            ' assigned, so this branch runs when the first site gave no match or no picture.
            If IsNothing(get_cover) Then


                'Sinon on tente google
                If e_artist <> "" Or e_album <> "" Then
                    url_search = "http://images.google.fr/images?q=" & Uri.EscapeDataString(If(e_artist, "")) & "+" & Uri.EscapeDataString(If(e_album, "")) & "&svnum=10&hl=fr&lr=&sa=G&imgsz=large|xlarge"
                Else
                    Dim clean_track_title As String = e_title

                    ' "Song.mp3" becomes "Song"; a dot at index 0 leaves the title whole.
                    If clean_track_title.IndexOf(".") > 0 Then clean_track_title = clean_track_title.Substring(0, clean_track_title.IndexOf("."))

                    url_search = "http://images.google.fr/images?q=cd " + Uri.EscapeDataString(clean_track_title) + "&svnum=10&hl=fr&lr=&sa=G&imgsz=large|xlarge"
                End If

                html = DomotixTools.cls_http.instance.get_url(url_search)


                regex_pattern = "http([^""]*).jpg"
                reg = New System.Text.RegularExpressions.Regex(regex_pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                m = reg.Match(html)

                If m.Success Then

                    Dim last_point As Integer

                    'on a trouvé qq chose !


                    img_url = m.Groups(0).Value
                    last_point = img_url.IndexOf(".jpg", StringComparison.OrdinalIgnoreCase) + 4
                    img_url = img_url.Substring(0, last_point)

                    get_cover = DomotixTools.cls_http.instance.get_picture(img_url, False)

                End If
            End If

        Catch ex As Exception
            ' Only the message is logged, and the function returns whatever get_cover held,
            ' normally Nothing.
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur lors de la récupération de l'image: " & ex.Message)
        End Try


    End Function
End Class
