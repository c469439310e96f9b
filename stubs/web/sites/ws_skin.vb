Imports System.IO.Compression

''' <summary>
''' The skins catalogue SOAP service (ws_skin.get_list) and its downloads: one entry per skin
''' folder in web_data\ws_skin (read from its skin_info.xml), the folder zipped when its zip is
''' asked for, and a screenshot drawn with its name.
''' </summary>
Public Class ws_skin
    Inherits cls_site

    Private Const k_host As String = "http://www.skins-service.example"

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.skins-service.example"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_path As String = e_request.url.AbsolutePath
        If l_path.StartsWith("/zip/") Then
            Dim l_folder As String = Path.Combine(data_path("ws_skin"), Path.GetFileNameWithoutExtension(l_path))
            If Not Directory.Exists(l_folder) Then Return not_found(e_request)
            Dim l_zip As String = Path.GetTempFileName
            File.Delete(l_zip)
            ZipFile.CreateFromDirectory(l_folder, l_zip, CompressionLevel.Fastest, True)
            Dim l_response As cls_response = file_response(l_zip, "application/zip")
            File.Delete(l_zip)
            Return l_response
        End If
        If l_path.StartsWith("/img/") Then Return picture(Path.GetFileNameWithoutExtension(l_path))
        Dim l_args As Dictionary(Of String, String) = Nothing
        If soap_call(e_request, l_args) <> "get_list" Then Return not_found(e_request)
        Dim l_list As New StringBuilder
        Dim l_id As Integer = 0
        For Each l_folder As String In Directory.GetDirectories(data_path("ws_skin"))
            Dim l_info As New XmlDocument
            l_info.Load(Path.Combine(l_folder, "skin_info.xml"))
            Dim l_name As String = l_info.SelectSingleNode("/*/name/@value").Value
            l_id += 1
            l_list.Append("<cls_skin><id>" & l_id & "</id><name>" & l_name & "</name><img_url>" & k_host & "/img/" & l_name & ".png</img_url>" & _
                "<author>" & l_info.SelectSingleNode("/*/author/@value").Value & "</author><version>" & l_info.SelectSingleNode("/*/version/@value").Value & "</version>" & _
                "<zip_url>" & k_host & "/zip/" & Path.GetFileName(l_folder) & ".zip</zip_url><description>" & l_name & "</description>" & _
                "<date>" & Directory.GetLastWriteTime(l_folder).ToString("yyyy-MM-dd") & "</date></cls_skin>")
        Next
        Return soap_reply("get_list", "http://tempuri.org/", "<get_listResult>" & l_list.ToString & "</get_listResult>")
    End Function

    Private Shared Function picture(ByVal e_text As String) As cls_response
        Using l_bitmap As New Drawing.Bitmap(320, 200)
            Using l_g As Drawing.Graphics = Drawing.Graphics.FromImage(l_bitmap)
                l_g.Clear(Drawing.Color.DarkSlateGray)
                l_g.DrawString(e_text, New Drawing.Font("arial", 28), Drawing.Brushes.White, 20, 70)
            End Using
            Using l_stream As New MemoryStream
                l_bitmap.Save(l_stream, Drawing.Imaging.ImageFormat.Png)
                Return New cls_response(200, "image/png", l_stream.ToArray)
            End Using
        End Using
    End Function
End Class
