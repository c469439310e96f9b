' Stand-in for the web sites and SOAP services the program reads (their hosts are written in the
' code): a proxy on 127.0.0.1 that the program reaches through http_proxy. Each host is answered by
' a cls_site in sites/, which builds its pages from the data files in data/<host folder>/.
Imports System.Net
Imports System.Net.Sockets

Module stub_web

    Public Const default_port As Integer = 18080
    Private sites As New List(Of cls_site)

    Sub Main(ByVal e_args As String())
        Dim l_port As Integer = default_port
        If e_args.Length > 0 Then l_port = CInt(e_args(0))
        For Each l_type As Type In GetType(stub_web).Assembly.GetTypes
            If l_type.IsSubclassOf(GetType(cls_site)) AndAlso Not l_type.IsAbstract Then sites.Add(CType(Activator.CreateInstance(l_type), cls_site))
        Next
        Dim l_listener As New TcpListener(IPAddress.Loopback, l_port)
        l_listener.Start()
        Console.WriteLine("stub_web listening on 127.0.0.1:" & l_port)
        While True
            Dim l_client As TcpClient = l_listener.AcceptTcpClient
            Threading.ThreadPool.QueueUserWorkItem(AddressOf serve, l_client)
        End While
    End Sub

    ''' <summary>
    ''' Writes a line to the console, if it is still there.
    ''' </summary>
    Private Sub log(ByVal e_line As String)
        Try
            Console.WriteLine(e_line)
        Catch ex As IOException
        End Try
    End Sub

    Private Sub serve(ByVal e_client As Object)
        Using l_client As TcpClient = CType(e_client, TcpClient)
            Dim l_stream As NetworkStream = l_client.GetStream
            Dim l_response As cls_response
            Try
                Dim l_request As cls_request = cls_request.read(l_stream)
                Dim l_site As cls_site = sites.Find(Function(s) Array.IndexOf(s.hosts, l_request.host) >= 0)
                If l_site Is Nothing Then
                    l_response = New cls_response(502, "text/plain", "Unknown host " & l_request.host)
                Else
                    l_response = l_site.answer(l_request)
                End If
                log(l_request.method & " " & l_request.url.ToString & " -> " & l_response.status)
            Catch ex As Exception
                l_response = New cls_response(500, "text/plain", ex.Message)
            End Try
            Try
                l_response.write(l_stream)
            Catch ex As IOException
            End Try
        End Using
    End Sub

End Module

Public Class cls_request
    Public method As String
    Public url As Uri
    Public host As String
    Public headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public body As String = ""

    ''' <summary>
    ''' Value of a query parameter, "" when absent.
    ''' </summary>
    Public Function query(ByVal e_name As String) As String
        Dim l_value As String = Web.HttpUtility.ParseQueryString(url.Query)(e_name)
        If l_value Is Nothing Then Return ""
        Return l_value
    End Function

    Public Shared Function read(ByVal e_stream As Stream) As cls_request
        Dim l_request As New cls_request
        Dim l_parts As String() = read_line(e_stream).Split(" "c)
        l_request.method = l_parts(0)
        Dim l_line As String = read_line(e_stream)
        While l_line <> ""
            Dim l_colon As Integer = l_line.IndexOf(":"c)
            If l_colon > 0 Then l_request.headers(l_line.Substring(0, l_colon).Trim) = l_line.Substring(l_colon + 1).Trim
            l_line = read_line(e_stream)
        End While
        If l_parts(1).StartsWith("/") Then
            l_request.url = New Uri("http://" & l_request.headers("Host") & l_parts(1))
        Else
            l_request.url = New Uri(l_parts(1))
        End If
        l_request.host = l_request.url.Host.ToLower
        If l_request.headers.ContainsKey("Content-Length") Then
            Dim l_body(CInt(l_request.headers("Content-Length")) - 1) As Byte
            Dim l_read As Integer = 0
            While l_read < l_body.Length
                Dim l_count As Integer = e_stream.Read(l_body, l_read, l_body.Length - l_read)
                If l_count <= 0 Then Exit While
                l_read += l_count
            End While
            l_request.body = Encoding.UTF8.GetString(l_body, 0, l_read)
        End If
        Return l_request
    End Function

    Private Shared Function read_line(ByVal e_stream As Stream) As String
        Dim l_bytes As New List(Of Byte)
        Dim l_byte As Integer = e_stream.ReadByte
        While l_byte >= 0 AndAlso l_byte <> 10
            If l_byte <> 13 Then l_bytes.Add(CByte(l_byte))
            l_byte = e_stream.ReadByte
        End While
        Return Encoding.ASCII.GetString(l_bytes.ToArray)
    End Function
End Class

Public Class cls_response
    Public status As Integer
    Public content_type As String
    Public body As Byte()
    ''' <summary>
    ''' Other headers of the reply (the icy- headers of a radio stream).
    ''' </summary>
    Public headers As New Dictionary(Of String, String)

    Public Sub New(ByVal e_status As Integer, ByVal e_content_type As String, ByVal e_body As Byte())
        status = e_status
        content_type = e_content_type
        body = e_body
    End Sub

    Public Sub New(ByVal e_status As Integer, ByVal e_content_type As String, ByVal e_text As String)
        Me.New(e_status, e_content_type & "; charset=utf-8", Encoding.UTF8.GetBytes(e_text))
    End Sub

    Public Sub write(ByVal e_stream As Stream)
        Dim l_head As String = "HTTP/1.1 " & status & " " & If(status = 200, "OK", "Error") & vbCrLf & _
            "Content-Type: " & content_type & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & "Proxy-Connection: close" & vbCrLf
        For Each l_header As KeyValuePair(Of String, String) In headers
            l_head &= l_header.Key & ": " & l_header.Value & vbCrLf
        Next
        l_head &= vbCrLf

        Dim l_bytes As Byte() = Encoding.ASCII.GetBytes(l_head)
        e_stream.Write(l_bytes, 0, l_bytes.Length)
        e_stream.Write(body, 0, body.Length)
    End Sub
End Class

''' <summary>
''' One web site or SOAP service: the hosts it answers for, and its pages built from its data.
''' </summary>
Public MustInherit Class cls_site
    Public MustOverride ReadOnly Property hosts() As String()
    Public MustOverride Function answer(ByVal e_request As cls_request) As cls_response

    ''' <summary>
    ''' Folder of this site's data files: web_data\&lt;e_folder&gt; beside the stand-in.
    ''' </summary>
    Protected Shared Function data_path(ByVal e_folder As String) As String
        Return Path.Combine(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "web_data"), e_folder)
    End Function

    ''' <summary>
    ''' A JPEG picture of e_width x e_height showing the words.
    ''' </summary>
    Protected Shared Function text_picture(ByVal e_words As String, ByVal e_width As Integer, ByVal e_height As Integer) As Byte()
        Using l_bitmap As New Drawing.Bitmap(e_width, e_height)
            Using l_graphics As Drawing.Graphics = Drawing.Graphics.FromImage(l_bitmap)
                l_graphics.Clear(Drawing.Color.FromArgb(40 + (e_words.Length * 37) Mod 160, 60, 120))
                Using l_font As New Drawing.Font("Arial", 12)
                    l_graphics.DrawString(e_words, l_font, Drawing.Brushes.White, New Drawing.RectangleF(6, 6, e_width - 12, e_height - 12))
                End Using
            End Using
            Using l_stream As New MemoryStream
                l_bitmap.Save(l_stream, Drawing.Imaging.ImageFormat.Jpeg)
                Return l_stream.ToArray
            End Using
        End Using
    End Function

    Protected Shared Function not_found(ByVal e_request As cls_request) As cls_response
        Return New cls_response(404, "text/plain", "Not found: " & e_request.url.ToString)
    End Function

    Protected Shared Function file_response(ByVal e_file As String, ByVal e_content_type As String) As cls_response
        If Not File.Exists(e_file) Then Return New cls_response(404, "text/plain", "Not found")
        Return New cls_response(200, e_content_type, File.ReadAllBytes(e_file))
    End Function

    ''' <summary>
    ''' Name of the operation a SOAP request calls (the first element of its Body) and its
    ''' arguments by name.
    ''' </summary>
    Protected Shared Function soap_call(ByVal e_request As cls_request, ByRef e_args As Dictionary(Of String, String)) As String
        Dim l_doc As New XmlDocument
        l_doc.LoadXml(e_request.body)
        Dim l_ns As New XmlNamespaceManager(l_doc.NameTable)
        l_ns.AddNamespace("soap", "http://schemas.xmlsoap.org/soap/envelope/")
        Dim l_operation As XmlNode = l_doc.SelectSingleNode("/soap:Envelope/soap:Body/*", l_ns)
        e_args = New Dictionary(Of String, String)
        For Each l_arg As XmlNode In l_operation.ChildNodes
            If TypeOf l_arg Is XmlElement Then e_args(l_arg.LocalName) = l_arg.InnerText
        Next
        Return l_operation.LocalName
    End Function

    ''' <summary>
    ''' A document/literal SOAP reply: &lt;operation&gt;Response in e_namespace holding e_inner_xml.
    ''' </summary>
    Protected Shared Function soap_reply(ByVal e_operation As String, ByVal e_namespace As String, ByVal e_inner_xml As String) As cls_response
        Return New cls_response(200, "text/xml", "<?xml version=""1.0"" encoding=""utf-8""?>" & _
            "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
            "<soap:Body><" & e_operation & "Response xmlns=""" & e_namespace & """>" & e_inner_xml & "</" & e_operation & "Response></soap:Body></soap:Envelope>")
    End Function
End Class
