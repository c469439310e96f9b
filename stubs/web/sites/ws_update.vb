Imports System.IO.Compression

''' <summary>
''' The update service (ws_update, www.home-updates.example): get_version(e_type) answers the
''' version of that type listed in web_data\ws_update\versions.xml, with the address of its zip;
''' /files/&lt;version&gt;.zip is the folder web_data\ws_update\&lt;version&gt; zipped on request.
''' </summary>
Public Class ws_update
    Inherits cls_site

    Private Const ns As String = "http://www.home-updates.example/"

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"www.home-updates.example"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        If e_request.url.AbsolutePath.StartsWith("/files/") Then
            Dim l_folder As String = Path.Combine(data_path("ws_update"), Path.GetFileNameWithoutExtension(e_request.url.AbsolutePath))
            If Not Directory.Exists(l_folder) Then Return not_found(e_request)
            Using l_stream As New MemoryStream
                Using l_zip As New ZipArchive(l_stream, ZipArchiveMode.Create, True)
                    For Each l_file As String In Directory.GetFiles(l_folder, "*", SearchOption.AllDirectories)
                        l_zip.CreateEntryFromFile(l_file, l_file.Substring(l_folder.Length + 1).Replace("\", "/"))
                    Next
                End Using
                Return New cls_response(200, "application/zip", l_stream.ToArray)
            End Using
        End If
        Dim l_args As Dictionary(Of String, String) = Nothing
        If soap_call(e_request, l_args) <> "get_version" Then Return not_found(e_request)
        Dim l_doc As New XmlDocument
        l_doc.Load(Path.Combine(data_path("ws_update"), "versions.xml"))
        Dim l_result As String = ""
        For Each l_version As XmlElement In l_doc.DocumentElement.SelectNodes("version")
            If l_version.GetAttribute("type") = l_args("e_type") Then
                Dim l_fields As New XmlDocument
                Dim l_info As XmlElement = l_fields.CreateElement("get_versionResult", ns)
                For Each l_field As String In New String() {"version", "description", "zip_url", "date", "type"}
                    Dim l_value As String = l_version.GetAttribute(l_field)
                    If l_field = "zip_url" Then l_value = "http://www.home-updates.example/files/" & l_version.GetAttribute("version") & ".zip"
                    If l_field = "date" Then l_value &= "T00:00:00"
                    l_info.AppendChild(l_fields.CreateElement(l_field, ns)).InnerText = l_value
                Next
                l_result = l_info.OuterXml
            End If
        Next
        Return soap_reply("get_version", ns, l_result)
    End Function
End Class
