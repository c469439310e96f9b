' Finds a logo for a radio by searching images with its name and saving the first .jpg link in the
' returned HTML to e_path.
Imports DomotixTools
Imports ZalviVo
Imports System.Text.RegularExpressions
Public Class cls_radio_logo_searcher
	Public Shared Sub create_radio_logo(ByVal e_path As String, ByVal e_name As String)
		Dim url As String = "http://images.google.fr/images?q=radio+" & Uri.EscapeDataString(e_name) & "&svnum=10&hl=fr&lr=&sa=G&imgsz=small"
		Dim result As String = cls_http.instance.get_url(url)
		Dim patt As String = "http([^""]*).jpg"
		Dim rgxp As New Regex(patt, RegexOptions.IgnoreCase)
		Dim match As Match
		match = rgxp.Match(result)
		Dim logo_url As String
		Dim t_index As Integer
		If match.Success = True Then
			logo_url = match.Groups(0).Value
			t_index = logo_url.IndexOf(".jpg", StringComparison.OrdinalIgnoreCase) + 4
			logo_url = logo_url.Substring(0, t_index)
			Try
				' The old logo is deleted before downloading, so a failed download leaves no logo.
				If IO.File.Exists(e_path) = True Then
					IO.File.Delete(e_path)
				End If
				cls_http.instance.download_file(logo_url, e_path)
			Catch ex As Exception
				cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de l'enregistrement de l'imag pour la webradio")
			End Try
		End If
	End Sub
End Class
