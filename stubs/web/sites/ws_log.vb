''' <summary>
''' The connection-log SOAP service (ws_log): each log or unlog call is appended, with its time, to
''' web_data\ws_log\calls.txt, where a test reads it back.
''' </summary>
Public Class ws_log
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.services-host.example"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_args As Dictionary(Of String, String) = Nothing
        Dim l_operation As String = soap_call(e_request, l_args)
        If l_operation <> "log" And l_operation <> "unlog" Then Return not_found(e_request)
        ' log is sent without waiting and unlog right after it: the lock keeps both lines.
        SyncLock Me
            Directory.CreateDirectory(data_path("ws_log"))
            File.AppendAllText(Path.Combine(data_path("ws_log"), "calls.txt"), Now.ToString("s") & " " & l_operation & vbLf)
        End SyncLock
        Return soap_reply(l_operation, "http://www.services-host.example/", "")
    End Function
End Class
