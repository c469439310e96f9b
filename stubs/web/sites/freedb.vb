''' <summary>
''' The freedb CD database (us.freedb.org) through its HTTP interface, /~cddb/cddb.cgi: "cddb query"
''' finds the discs it holds by disc id, "cddb read" returns a disc's entry. Each disc is an xmcd
''' file, data\freedb\&lt;category&gt;\&lt;disc id&gt;.
''' </summary>
Public Class freedb
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"us.freedb.org", "freedb.freedb.org"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        If e_request.url.AbsolutePath <> "/~cddb/cddb.cgi" Then Return not_found(e_request)
        Dim l_command As String() = e_request.query("cmd").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If l_command.Length >= 4 AndAlso l_command(0) = "cddb" AndAlso l_command(1) = "query" Then
            Dim l_matches As New List(Of String)
            For Each l_category As String In Directory.GetDirectories(data_path("freedb"))
                Dim l_file As String = Path.Combine(l_category, l_command(2).ToLower)
                If File.Exists(l_file) Then l_matches.Add(Path.GetFileName(l_category) & " " & l_command(2).ToLower & " " & entry_value(l_file, "DTITLE"))
            Next
            If l_matches.Count = 0 Then Return text("202 No match for disc ID " & l_command(2) & ".")
            If l_matches.Count = 1 Then Return text("200 " & l_matches(0))
            Return text("211 Found inexact matches, list follows (until terminating `.')" & vbCrLf & String.Join(vbCrLf, l_matches.ToArray) & vbCrLf & ".")
        End If
        If l_command.Length = 4 AndAlso l_command(0) = "cddb" AndAlso l_command(1) = "read" Then
            Dim l_file As String = Path.Combine(data_path("freedb"), Path.Combine(Path.GetFileName(l_command(2)), Path.GetFileName(l_command(3).ToLower)))
            If Not File.Exists(l_file) Then Return text("401 " & l_command(2) & " " & l_command(3) & " No such CD entry in database.")
            Return text("210 " & l_command(2) & " " & l_command(3) & " CD database entry follows (until terminating `.')" & vbCrLf & File.ReadAllText(l_file).TrimEnd & vbCrLf & ".")
        End If
        Return text("500 Unrecognized command.")
    End Function

    Private Shared Function text(ByVal e_text As String) As cls_response
        Return New cls_response(200, "text/plain", e_text & vbCrLf)
    End Function

    Private Shared Function entry_value(ByVal e_file As String, ByVal e_key As String) As String
        For Each l_line As String In File.ReadAllLines(e_file)
            If l_line.StartsWith(e_key & "=") Then Return l_line.Substring(e_key.Length + 1)
        Next
        Return ""
    End Function
End Class
