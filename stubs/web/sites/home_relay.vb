''' <summary>
''' A web-controlled relay box of the house, as the domotique web components call it at the
''' addresses the user enters: http://relay.home.example/&lt;unit&gt;/&lt;command&gt; (on, off,
''' open, close, ring …) sets the unit's state, kept in web_data\home_relay\&lt;unit&gt;.txt, and
''' appends the call to calls.txt; http://relay.home.example/&lt;unit&gt; reads the state back.
''' </summary>
Public Class home_relay
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"relay.home.example"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        Dim l_parts As String() = e_request.url.AbsolutePath.Trim("/"c).Split("/"c)
        If l_parts(0) = "" Or l_parts(0).Contains(".") Or l_parts.Length > 2 Then Return not_found(e_request)
        Dim l_state As String = Path.Combine(data_path("home_relay"), l_parts(0) & ".txt")
        Directory.CreateDirectory(data_path("home_relay"))
        If l_parts.Length = 2 Then
            File.WriteAllText(l_state, l_parts(1))
            File.AppendAllText(Path.Combine(data_path("home_relay"), "calls.txt"), l_parts(0) & " " & l_parts(1) & vbLf)
        End If
        If Not File.Exists(l_state) Then Return not_found(e_request)
        Return New cls_response(200, "text/plain", l_parts(0) & "=" & File.ReadAllText(l_state))
    End Function
End Class
