''' <summary>
''' Wraps SharpZipLib's FastZip to extract or create an archive, turning any exception into a False
''' result.
''' </summary>
Public Class cls_zip

    Public Shared Function unzip(ByVal e_zip_file As String, ByVal e_destination As String) As Boolean
        Dim zip As ICSharpCode.SharpZipLib.Zip.FastZip

        zip = New ICSharpCode.SharpZipLib.Zip.FastZip

        Try
            zip.ExtractZip(e_zip_file, e_destination, "")
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Public Shared Function zip(ByVal e_zip_name As String, ByVal e_src_folder As String, ByVal e_src_file As String) As Boolean
        Dim obj_zip As ICSharpCode.SharpZipLib.Zip.FastZip

        obj_zip = New ICSharpCode.SharpZipLib.Zip.FastZip

        Try
            ' False turns off recursion into subfolders, and e_src_file is passed as the file
            ' filter, so only matching names in the folder are added.
            obj_zip.CreateZip(e_zip_name, e_src_folder, False, e_src_file)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

End Class
