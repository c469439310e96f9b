''' <summary>
''' The XMLTV guide site (epg-files.example): complet.zip holds web_data\epg\complet.xml, zipped
''' on each request, its programme times moved from 1 January 2000 to today.
''' </summary>
Public Class epg_files
    Inherits cls_site

    Public Overrides ReadOnly Property hosts() As String()
        Get
            Return New String() {"epg-files.example"}
        End Get
    End Property

    Public Overrides Function answer(ByVal e_request As cls_request) As cls_response
        If e_request.url.AbsolutePath <> "/upload/EPG/XMLTV/complet.zip" Then Return not_found(e_request)
        Dim l_days As Integer = CInt((Today - New Date(2000, 1, 1)).TotalDays)
        Dim l_xml As String = RegularExpressions.Regex.Replace(File.ReadAllText(Path.Combine(data_path("epg"), "complet.xml")), "(start|stop)=""(\d{14})", _
            Function(m) m.Groups(1).Value & "=""" & Date.ParseExact(m.Groups(2).Value, "yyyyMMddHHmmss", Nothing).AddDays(l_days).ToString("yyyyMMddHHmmss"))
        Using l_stream As New MemoryStream
            Using l_zip As New Compression.ZipArchive(l_stream, Compression.ZipArchiveMode.Create, True)
                Using l_writer As New StreamWriter(l_zip.CreateEntry("complet.xml").Open)
                    l_writer.Write(l_xml)
                End Using
            End Using
            Return New cls_response(200, "application/zip", l_stream.ToArray)
        End Using
    End Function
End Class
