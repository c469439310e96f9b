''' <summary>
''' The music shop (www3.fnac.com) whose search the cover lookups read, and its picture server
''' (multimedia.fnac.com): a search lists the products of data/fnac/products.txt (ean;artist;album)
''' whose artist and album are both in the words searched, each with its small picture; the
''' pictures show the product's artist and album.
''' </summary>
Public Class fnac
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www3.fnac.com", "multimedia.fnac.com"}
        End Get
    End Property

    ''' <summary>
    ''' The picture folder of a product: its last three digits, the last first.
    ''' </summary>
    Private Shared Function picture_folder(ByVal e_ean As String) As String
        Return e_ean(12) & "/" & e_ean(11) & "/" & e_ean(10) & "/"
    End Function

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_products As String() = File.ReadAllLines(Path.Combine(data_path("fnac"), "products.txt"))
        If e_request.host = "www3.fnac.com" AndAlso e_request.url.AbsolutePath = "/search/quick.do" Then
            Dim l_words As String = e_request.query("text").ToLower
            Dim l_page As New StringBuilder("<html><body><h1>Résultats</h1>")
            For Each l_product As String In l_products
                Dim l_fields As String() = l_product.Split(";"c)
                If l_fields.Length = 3 AndAlso l_words.Contains(l_fields(1).ToLower) AndAlso l_words.Contains(l_fields(2).ToLower) Then
                    l_page.Append("<div><img src=""http://multimedia.fnac.com/multimedia/images_produits/petites/" & picture_folder(l_fields(0)) & l_fields(0) & ".gif""> " & l_fields(1) & " - " & l_fields(2) & "</div>")
                End If
            Next
            Return New cls_response(200, "text/html", l_page.Append("</body></html>").ToString)
        End If
        For Each l_product As String In l_products
            Dim l_fields As String() = l_product.Split(";"c)
            If e_request.host = "multimedia.fnac.com" AndAlso e_request.url.AbsolutePath.EndsWith("/" & picture_folder(l_fields(0)) & l_fields(0) & ".jpg") Then
                Return New cls_response(200, "image/jpeg", text_picture(l_fields(1) & " - " & l_fields(2), 200, 200))
            End If
        Next
        Return not_found(e_request)
    End Function
End Class
