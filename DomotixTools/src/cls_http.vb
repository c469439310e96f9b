Imports System.Net
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Web requests through the framework's default proxy. Each call returns "", Nothing or False on
''' failure instead of throwing.
''' </summary>
Public Class cls_http

    Private Shared obj_instance As New cls_http

    Public Shared ReadOnly Property instance() As cls_http
        Get
            Return obj_instance
        End Get
    End Property

    Private Shared Function create_client() As WebClient
        Dim l_client As New WebClient
        l_client.Proxy = WebRequest.DefaultWebProxy
        l_client.Headers.Add("User-Agent", "Mozilla/4.0 (compatible; Domotix)")
        Return l_client
    End Function

    ''' <summary>
    ''' The page is decoded with the charset its Content-Type names, UTF-8 otherwise.
    ''' </summary>
    Public Shared Function get_url(ByVal e_url As String) As String
        Try
            Using l_client As WebClient = create_client()
                Dim l_data As Byte() = l_client.DownloadData(e_url)
                Dim l_encoding As Text.Encoding = Text.Encoding.UTF8
                Dim l_type As String = l_client.ResponseHeaders("Content-Type")
                If Not IsNothing(l_type) AndAlso l_type.ToLower.Contains("charset=") Then
                    Try
                        l_encoding = Text.Encoding.GetEncoding(l_type.Substring(l_type.ToLower.IndexOf("charset=") + 8).Trim(""""c, " "c, ";"c))
                    Catch ex As Exception
                    End Try
                End If
                Return l_encoding.GetString(l_data)
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A local path is read from disk; e_use_cache keeps the picture in cls_image's cache.
    ''' </summary>
    Public Shared Function get_picture(ByVal e_url As String, Optional ByVal e_use_cache As Boolean = False) As Image
        If IsNothing(e_url) OrElse e_url = "" Then Return Nothing
        If Not e_url.ToLower.StartsWith("http") Then Return cls_image.load_image(e_url, e_use_cache)
        If e_use_cache AndAlso cls_image.from_cache.ContainsKey(e_url) Then Return cls_image.from_cache(e_url)
        Try
            Using l_client As WebClient = create_client()
                Dim l_image As Image = cls_image.byte_array_to_img(l_client.DownloadData(e_url))
                If e_use_cache AndAlso Not IsNothing(l_image) Then cls_image.from_cache(e_url) = l_image
                Return l_image
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function download_file(ByVal e_url As String, ByVal e_path As String) As Boolean
        Try
            Using l_client As WebClient = create_client()
                l_client.DownloadFile(e_url, e_path)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function remove_html_tags(ByVal e_text As String) As String
        If IsNothing(e_text) Then Return ""
        Return Regex.Replace(e_text, "<[^>]*>", "")
    End Function

    Public Shared Function replace_html_entities(ByVal e_text As String) As String
        If IsNothing(e_text) Then Return ""
        Return System.Web.HttpUtility.HtmlDecode(e_text)
    End Function

End Class
