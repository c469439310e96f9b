''' <summary>
''' Converts between an M3U playlist file and a list of path strings. Reading skips lines starting
''' with # and lines of three characters or fewer, and turns every other entry into a full path.
''' Writing puts one list item per line and replaces any existing file.
''' </summary>
Public Class cls_m3u

    Public Shared Function transform_m3u_to_arraylist(ByVal e_path As String) As ArrayList
        Dim ret As New ArrayList
        Dim m3u_directory As String
        Dim sr As IO.StreamReader
        Dim s As String
        ' This is the playlist's own folder, used to resolve relative entries; e.g.
        ' d:\lists\mix.m3u gives d:\lists.
        m3u_directory = e_path.Substring(0, e_path.LastIndexOf("\"))
        If Not IO.File.Exists(e_path) Then Return ret
        Try
            sr = New IO.StreamReader(e_path)
            s = sr.ReadLine
            Do While Not IsNothing(s)
                If Not (s.StartsWith("#")) And s.Length > 3 Then
                    If s.Chars(1) = ":" Then 'On compare le 2e element a : pour determiner si c'est un drive
                        ret.Add(s)
                    ElseIf s.Chars(0) = "\" Then
                        ' A rooted path without a drive is placed on drive c, e.g. \music\a.mp3
                        ' becomes c:\music\a.mp3.
                        ret.Add("c:" & s)
                    ElseIf s.Chars(0) = "/" Then
                        ' A full path where the file system's root is "/".
                        ret.Add(s)
                    Else
                        'C'est un chemin relatif
                        ret.Add(m3u_directory & "\" & s)
                    End If
                End If
                s = sr.ReadLine
            Loop
        Catch ex As Exception
            ' On a read error, the entries gathered so far are returned.
            Return ret
        End Try
        sr.Close()
        Return ret
    End Function
    ''' <summary>
    ''' Returns False on any write error and True otherwise; an empty list produces an empty file.
    ''' </summary>
    Public Shared Function transform_arraylist_to_m3u(ByVal e_path As String, ByRef e_ar As ArrayList) As Boolean
        Dim i As Integer
        Try
            Dim sw As New IO.StreamWriter(e_path, False) 'False=overwrite
            For i = 0 To e_ar.Count - 1
                sw.WriteLine(e_ar.Item(i))
            Next
            sw.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Class
