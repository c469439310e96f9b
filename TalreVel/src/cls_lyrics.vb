' Searches a lyrics website by scraping its HTML and publishes the lyrics for a song through a
' shared string property. get_possibilities reads the first result page and queues the further
' pages it links to. It then collects a caption and a link for each hit. get_lyrics downloads one
' hit and reduces it to plain text. set_song_lyrics runs the whole chain on a background thread,
' handing the query over through a field; that thread writes status messages and the final text
' into current_song_lyrics.
Imports DomotixTools
Imports System.Web
Imports System.Text.RegularExpressions

Public Class cls_lyrics
    Public current_song_lyrics As ZalviVo.DomotixProperties.cls_property_string
    ''' <summary>
    ''' Holds only the most recent background search; set_song_lyrics aborts it before starting
    ''' another.
    ''' </summary>
    Private t As Threading.Thread
    ''' <summary>
    ''' Carries the query to the background thread, whose entry point takes no arguments.
    ''' </summary>
    Private qs As String

    Public Function get_possibilities(ByVal e_search As String) As ArrayList
        Dim ret As New ArrayList
        Dim s As String
        Dim last_page As Byte
        Dim reg As Regex
        Dim m As Match
        Dim ar_url As New ArrayList
        Dim lr As cls_lyric_result
        ar_url.Add("http://search.azlyrics.com/cgi-bin/azseek.cgi?q=" & HttpUtility.UrlEncode(e_search))
        ' Bold tags are stripped first so the link patterns below still match result text the site
        ' highlighted.
        s = cls_http.instance.get_url(ar_url(0).ToString).Replace("<b>", "").Replace("<B>", "").Replace("</b>", "").Replace("</B>", "")
        last_page = 0
        ' Set the link of all the "see more available self.results"
        reg = New Regex("<a href=" & Chr(34) & "/cgi-bin/azseek.cgi\?q=" + e_search + "&fm=off&gr=off&np=(.)" & Chr(34) & ">", RegexOptions.IgnoreCase)
        ' The page group captures a single character, so only pages 1 to 9 are recognised; CByte
        ' turns it into the number compared below.
        If reg.IsMatch(s) Then
            For Each m In reg.Matches(s)
                ' last_page holds the highest page seen so far, so each higher page is queued once in
                ' order of appearance.
                If CByte(m.Groups(1).Value) > last_page Then
                    last_page = CByte(m.Groups(1).Value)
                    ar_url.Add("http://search.azlyrics.com/cgi-bin/azseek.cgi\?q=" + e_search + "&fm=off&gr=off&np=" & last_page)
                End If
            Next
        End If
        ' The first URL is fetched again here, so every page, the first included, goes through the
        ' same result pattern.
        For Each page_url As String In ar_url
            s = cls_http.instance.get_url(page_url).Replace("<b>", "").Replace("<B>", "").Replace("</b>", "").Replace("</B>", "")
            ' Group 1 is the lyrics path after the fixed prefix, and group 2 is the link text,
            ' which becomes the caption that toString shows.
            reg = New Regex("<a href=" & Chr(34) & "http://www.azlyrics.com/lyrics/([^" & Chr(34) & "]*)" & Chr(34) & " TARGET=" & Chr(34) & "_blank" & Chr(34) & ">([^<]*)</a>", RegexOptions.IgnoreCase)
            If reg.IsMatch(s) Then
                For Each m In reg.Matches(s)
                    lr = New cls_lyric_result
                    lr.caption = m.Groups(2).Value
                    lr.link = "http://www.azlyrics.com/lyrics/" & m.Groups(1).Value
                    ret.Add(lr)
                Next
            End If
        Next
        Return ret
    End Function


    Function get_lyrics(ByRef e_result As cls_lyric_result) As Boolean
        Dim s As String
        Dim lyrics_start As Integer
        Try
            s = cls_http.instance.get_url(e_result.link)
            ' The lyrics are taken as everything after the fixed table-cell marker; entities are
            ' decoded before tags are stripped.
            lyrics_start = s.IndexOf("<TR><TD width=750 align=center valign=top>") + Len("<TR><TD width=750 align=center valign=top>")
            e_result.lyrics = cls_http.remove_html_tags(cls_http.replace_html_entities(s.Substring(lyrics_start)))
            ' Runs of carriage returns collapse to one, e.g. three CRs in a row become a single
            ' CR.
            e_result.lyrics = System.Text.RegularExpressions.Regex.Replace(e_result.lyrics, "(\r)+", "" & Chr(13) & "")
        Catch ex As Exception
            ' Any download or parsing failure leaves e_result.lyrics unchanged and reports False.
            Return False
        End Try
        Return True
    End Function


    Sub set_song_lyrics(ByVal e_search As String)
        If Not IsNothing(t) Then
            ' Aborting the running search keeps an older query from overwriting the lyrics shown
            ' for the newer song.
            t.Abort()
            t = Nothing
        End If
        qs = e_search
        t = New Threading.Thread(AddressOf Me.get_song_lyrics)
        t.Name = "thread_lyrics"
        ' A background thread does not keep the process alive on exit.
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub get_song_lyrics()
        Dim ar As ArrayList
        Dim ly As String
        Dim i As Integer
        Dim index As Integer
        Try
            ' A status text is shown while the search runs; the same property later receives the
            ' lyrics or a no-result message.
            current_song_lyrics.value = cls_translation.get_translation("music", "looking_for_lyrics")
            Try
                ar = Me.get_possibilities(qs)
            Catch ex As Exception
                ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur lors de la récupération des paroles " & ex.Message)
                Exit Sub
            End Try
            ' Lyrics are fetched only when the search yields exactly one hit; zero hits and
            ' several hits both show the no-lyrics message.
            If ar.Count <> 1 Then
                current_song_lyrics.value = cls_translation.get_translation("music", "no_lyrics")
            Else
                ' The Boolean result is ignored; a failed fetch shows up as Nothing in lyrics,
                ' which the next lines handle by clearing the property.
                Me.get_lyrics(ar(0))
                ly = CType(ar(0), cls_lyric_result).lyrics
                If IsNothing(ly) Then current_song_lyrics.value = "" : Exit Sub
                ' Double line breaks are replaced until none remain, e.g. CRLF CRLF CRLF becomes
                ' CRLF CRLF and then a single CRLF.
                Do While ly.IndexOf(Chr(13) & Chr(10) & Chr(13) & Chr(10)) > -1
                    ly = ly.Replace("" & Chr(13) & Chr(10) & Chr(13) & Chr(10), "" & Chr(13) & Chr(10))
                Loop
                ' Each pass cuts the text just after the next CR, dropping up to three leading
                ' lines.
                For i = 0 To 2
                    index = ly.IndexOf(Chr(13) & Chr(10))
                    If index > -1 Then
                        ly = ly.Substring(index + 1)
                    End If
                Next
                current_song_lyrics.value = ly
            End If
        Catch ex As Exception
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur lors de la recherche de paroles pour la chanson: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Holds one search hit: get_possibilities fills caption and link, and get_lyrics fills lyrics.
    ''' </summary>
    Class cls_lyric_result
        Public caption As String
        Public link As String
        Public lyrics As String
        Public Overrides Function toString() As String
            Return caption
        End Function
    End Class

End Class
