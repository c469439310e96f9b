Imports System.IO

''' <summary>
''' Loads pictures without locking their files, optionally through a cache keyed by path.
''' </summary>
Public Class cls_image

    Public Shared from_cache As New Dictionary(Of String, Image)

    ''' <summary>
    ''' Returns Nothing for a missing or unreadable file.
    ''' </summary>
    Public Shared Function load_image(ByVal e_path As String, ByVal e_use_cache As Boolean) As Image
        If IsNothing(e_path) OrElse e_path = "" Then Return Nothing
        If e_use_cache AndAlso from_cache.ContainsKey(e_path) Then Return from_cache(e_path)
        If Not File.Exists(e_path) Then Return Nothing
        Dim l_image As Image = byte_array_to_img(File.ReadAllBytes(e_path))
        If e_use_cache AndAlso Not IsNothing(l_image) Then from_cache(e_path) = l_image
        Return l_image
    End Function

    Public Shared Function image_to_byte_array(ByVal e_image As Image) As Byte()
        If IsNothing(e_image) Then Return Nothing
        Using l_stream As New MemoryStream
            e_image.Save(l_stream, Imaging.ImageFormat.Png)
            Return l_stream.ToArray
        End Using
    End Function

    Public Shared Function byte_array_to_img(ByVal e_bytes As Byte()) As Image
        If IsNothing(e_bytes) OrElse e_bytes.Length = 0 Then Return Nothing
        Try
            Using l_stream As New MemoryStream(e_bytes)
                Using l_image As Image = Image.FromStream(l_stream)
                    Return New Bitmap(l_image)
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
