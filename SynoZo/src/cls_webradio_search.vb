' Appends search results to a col_radio from two sources: a local radio database XML matched by
' name, and a directory web page scraped with regexes.
Imports System.Text.RegularExpressions
Imports DomotixTools
Imports ZalviVo
Public Class cls_webradio_search
	Private radio_db_path As String
	Public Sub New(ByVal e_radio_db_path As String)
		radio_db_path = e_radio_db_path
	End Sub
	''' <summary>
	''' Matching is a case-insensitive substring test. A missing file adds nothing. num is the
	''' 1-based position at insertion, so numbering continues after existing items.
	''' </summary>
	Public Sub search_radio_db(ByVal e_keyword As String, ByRef e_col_radio As col_radio)
		If IO.File.Exists(radio_db_path) = False Then
			Exit Sub
		End If
		Dim ds As New xsd_tvfreeplayer
		ds.ReadXml(radio_db_path)
		For Each row As xsd_tvfreeplayer.tbl_radioRow In ds.tbl_radio.Rows
			If row.rad_name.ToLower.IndexOf(e_keyword.ToLower) > -1 Then
				Dim t_radio As New cls_radio
				t_radio.name = row.rad_name
				t_radio.url = row.rad_url
				t_radio.bitrate = "?"
				t_radio.category = cls_translation.get_translation("webradio", "misc")
				t_radio.num = e_col_radio.Count + 1
				e_col_radio.add(t_radio)
			End If
		Next
		ds.Dispose()
		ds = Nothing
		GC.Collect()
	End Sub
	''' <summary>
	''' The first pass creates one radio per tune-in link. Later passes pair the nth match with the
	''' item at index n from 0, so the collection is expected to hold only this page's results, in
	''' page order.
	''' </summary>
	Public Sub search_shoutcast(ByVal e_keyword As String, ByRef e_col_radio As col_radio)
		Dim html_content As String = cls_http.instance.get_url("http://www.shoutcast.com/directory/?sgenre=&maxbitrate=999&numresult=100&s=" & Uri.EscapeDataString(e_keyword))

		Dim patt As String

		'On parse le format mp3
		patt = "<a href=""([^""]*)""><img src=""/images/tunein.gif"" border=""0"" width=""49"" height=""15""></a>"
		Dim rgxp_m3u As New Regex(patt, RegexOptions.IgnoreCase)
		If rgxp_m3u.IsMatch(html_content) = True Then
			Dim m3u_matches As MatchCollection = rgxp_m3u.Matches(html_content)
			For Each match As Match In m3u_matches
				Dim t_radio As New cls_radio
				t_radio.url = "http://www.shoutcast.com/" & match.Groups(1).Value
				t_radio.num = e_col_radio.Count + 1
				e_col_radio.add(t_radio)
			Next
		End If

		'On parse les genres
		patt = "<font size=""1""><b>([^<]*)</font></b>"
		Dim rgxp_genre As New Regex(patt, RegexOptions.IgnoreCase)
		Dim i As Integer = 0
		If rgxp_genre.IsMatch(html_content) = True Then
			Dim m3u_matches As MatchCollection = rgxp_genre.Matches(html_content)
			For Each match As Match In m3u_matches
				Dim t_radio As cls_radio = e_col_radio.get_item_by_index(i)
				' Square brackets are stripped, so "[Rock]" becomes "Rock".
				t_radio.category = match.Groups(1).Value.Replace("[", "").Replace("]", "")
				i = i + 1
			Next
		End If

		'On parse le nom des webradios
		patt = "<a id=""listlinks"" target=""_scurl"" href=""([^""]*)"">([^<]*)</a>"
		Dim rgxp_name As New Regex(patt, RegexOptions.IgnoreCase)
		i = 0
		If rgxp_name.IsMatch(html_content) = True Then
			Dim m3u_matches As MatchCollection = rgxp_name.Matches(html_content)
			For Each match As Match In m3u_matches
				Dim t_radio As cls_radio = e_col_radio.get_item_by_index(i)
				t_radio.name = match.Groups(2).Value
				i = i + 1
			Next
		End If

		'On parse le bitrate
		patt = "<font face=""Arial, Helvetica"" size=""2"" color=""#FFFFFF"">(\d*)</font>"
		Dim rgxp_bitrate As New Regex(patt, RegexOptions.IgnoreCase)
		i = 0
		If rgxp_bitrate.IsMatch(html_content) = True Then
			Dim m3u_matches As MatchCollection = rgxp_bitrate.Matches(html_content)
			For Each match As Match In m3u_matches
				Dim t_radio As cls_radio = e_col_radio.get_item_by_index(i)
				' \d* allows an empty match, which would give an empty bitrate.
				t_radio.bitrate = match.Groups(1).Value
				i = i + 1
			Next
		End If
	End Sub
End Class
