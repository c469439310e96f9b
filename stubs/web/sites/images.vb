''' <summary>
''' The image search the image-searcher dialog, the cover and the radio logo searches read: a result
''' page with one dyn.Img(...) entry per colour listed in web_data\images\colors.txt, its picture an
''' http….jpg link, and the thumbnails and pictures it names, drawn in that colour with the query
''' written on them.
''' </summary>
Public Class images
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"images.google.fr"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Select Case e_request.url.AbsolutePath
            Case "/images"
                Dim l_page As New StringBuilder("<html><body><script>")
                For Each l_line As String In File.ReadAllLines(Path.Combine(data_path("images"), "colors.txt"))
                    Dim l_id As String = Web.HttpUtility.UrlEncode(e_request.query("q") & "|" & l_line.Split(";"c)(0))
                    l_page.Append("dyn.Img(""/imgres"",""r"",""" & l_id & """,""http://images.google.fr/full/" & l_id & ".jpg"",""200"",""200"",""" & _
                        l_line.Split(";"c)(0) & """,""x"",""x"",""" & e_request.query("q") & " " & l_line.Split(";"c)(0) & " - 200 x 200"",""x"",""x"",""x"",""x"",""http://images.google.fr/thumb"",""x"",0);" & vbLf)
                Next
                Return New cls_response(200, "text/html", l_page.Append("</script></body></html>").ToString)
            Case "/thumb"
                Return picture(e_request.query("q").Replace("tbn:", ""), 80)
        End Select
        If e_request.url.AbsolutePath Like "/full/*.jpg" Then Return picture(Web.HttpUtility.UrlDecode(e_request.url.AbsolutePath.Substring(6).Replace(".jpg", "")), 200)
        Return not_found(e_request)
    End Function

    ''' <summary>
    ''' A square of e_size pixels in the colour named after "|" in e_id, with the query on it.
    ''' </summary>
    Private Shared Function picture(ByVal e_id As String, ByVal e_size As Integer) As cls_response
        Dim l_parts As String() = e_id.Split("|"c)
        Dim l_color As Drawing.Color = Drawing.Color.Gray
        For Each l_line As String In File.ReadAllLines(Path.Combine(data_path("images"), "colors.txt"))
            Dim l_fields As String() = l_line.Split(";"c)
            If l_parts.Length > 1 AndAlso l_fields(0) = l_parts(1) Then l_color = Drawing.Color.FromArgb(CInt(l_fields(1)), CInt(l_fields(2)), CInt(l_fields(3)))
        Next
        Using l_bitmap As New Drawing.Bitmap(e_size, e_size)
            Using l_g As Drawing.Graphics = Drawing.Graphics.FromImage(l_bitmap)
                l_g.Clear(l_color)
                l_g.DrawString(l_parts(0), New Drawing.Font("arial", 10), Drawing.Brushes.White, 4, 4)
            End Using
            Using l_stream As New MemoryStream
                l_bitmap.Save(l_stream, Drawing.Imaging.ImageFormat.Jpeg)
                Return New cls_response(200, "image/jpeg", l_stream.ToArray)
            End Using
        End Using
    End Function
End Class
