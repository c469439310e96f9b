''' <summary>
''' The image search (images.google.fr) that the web radio's logo search, the music covers and the
''' image search dialog read: a results page listing, in the page's dyn.Img script calls (picture
''' address in the 4th field, thumbnail base in the 15th and its id in the 3rd), three pictures made
''' for the words searched; each picture and thumbnail is drawn with those words.
''' </summary>
Public Class image_search
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"images.google.fr"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        If e_request.url.AbsolutePath = "/images" AndAlso e_request.query("q").Trim <> "" Then
            Dim l_page As New StringBuilder("<html><head><script>" & vbLf)
            For l_index As Integer = 1 To 3
                Dim l_id As String = Uri.EscapeDataString(e_request.query("q").Trim & " " & l_index)
                l_page.Append("dyn.Img(""" & l_index & """,""img"",""" & l_id & """,""http://images.google.fr/picture/" & l_id & ".jpg"",""160"",""120"",""" & l_id & """,""" & l_id & ".jpg"",""" & _
                    l_index & """,""" & e_request.query("q").Trim & " " & l_index & """,""jpg"",""images.google.fr"","""","""",""http://images.google.fr/thumb"",""1"",0);" & vbLf)
            Next
            Return New cls_response(200, "text/html", l_page.Append("</script></head><body></body></html>").ToString)
        End If
        If e_request.url.AbsolutePath = "/thumb" AndAlso e_request.query("q").StartsWith("tbn:") Then
            Return New cls_response(200, "image/jpeg", text_picture(e_request.query("q").Substring(4)))
        End If
        If e_request.url.AbsolutePath.StartsWith("/picture/") AndAlso e_request.url.AbsolutePath.EndsWith(".jpg") Then
            Dim l_words As String = Uri.UnescapeDataString(e_request.url.AbsolutePath.Substring(9).Replace(".jpg", ""))
            Return New cls_response(200, "image/jpeg", text_picture(l_words))
        End If
        Return not_found(e_request)
    End Function

    ''' <summary>
    ''' A small JPEG picture showing the words.
    ''' </summary>
    Public Shared Function text_picture(ByVal e_words As String) As Byte()
        Using l_bitmap As New Drawing.Bitmap(160, 120)
            Using l_graphics As Drawing.Graphics = Drawing.Graphics.FromImage(l_bitmap)
                l_graphics.Clear(Drawing.Color.FromArgb(40 + (e_words.Length * 37) Mod 160, 60, 120))
                Using l_font As New Drawing.Font("Arial", 12)
                    l_graphics.DrawString(e_words, l_font, Drawing.Brushes.White, New Drawing.RectangleF(6, 6, 148, 108))
                End Using
            End Using
            Using l_stream As New MemoryStream
                l_bitmap.Save(l_stream, Drawing.Imaging.ImageFormat.Jpeg)
                Return l_stream.ToArray
            End Using
        End Using
    End Function
End Class
