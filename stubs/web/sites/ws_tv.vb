''' <summary>
''' The TV service (ws_tv SOAP, www.tv-service.example): get_channel_logo_directory answers the
''' address of its logos folder, whose GIF files it serves from web_data\ws_tv\logos\.
''' </summary>
Public Class ws_tv
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.tv-service.example"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        If e_request.url.AbsolutePath.StartsWith("/logos/") Then
            Return file_response(Path.Combine(Path.Combine(data_path("ws_tv"), "logos"), Path.GetFileName(e_request.url.AbsolutePath)), "image/gif")
        End If
        If e_request.method <> "POST" Then Return not_found(e_request)
        Dim l_args As Dictionary(Of String, String) = Nothing
        Dim l_operation As String = soap_call(e_request, l_args)
        If l_operation <> "get_channel_logo_directory" Then Return not_found(e_request)
        Return soap_reply(l_operation, "http://www.mylorvelor.fr/", "<get_channel_logo_directoryResult>http://www.tv-service.example/logos/</get_channel_logo_directoryResult>")
    End Function
End Class
