Imports System.IO

Public Class cls_files

    ''' <summary>
    ''' Copies a folder and all it holds, overwriting files already in the destination.
    ''' </summary>
    Public Shared Sub CopyDirectory(ByVal e_source As String, ByVal e_destination As String)
        If Not Directory.Exists(e_destination) Then Directory.CreateDirectory(e_destination)
        For Each l_file As String In Directory.GetFiles(e_source)
            File.Copy(l_file, Path.Combine(e_destination, Path.GetFileName(l_file)), True)
        Next
        For Each l_dir As String In Directory.GetDirectories(e_source)
            CopyDirectory(l_dir, Path.Combine(e_destination, Path.GetFileName(l_dir)))
        Next
    End Sub

End Class
