Imports System.Net
Imports System.Net.Sockets

Public Class cls_computer

    ''' <summary>
    ''' First IPv4 address of this computer, or 127.0.0.1 when it has none.
    ''' </summary>
    Public Shared ReadOnly Property current_ip() As String
        Get
            Try
                For Each l_address As IPAddress In Dns.GetHostAddresses(Dns.GetHostName)
                    If l_address.AddressFamily = AddressFamily.InterNetwork Then Return l_address.ToString
                Next
            Catch ex As Exception
            End Try
            Return IPAddress.Loopback.ToString
        End Get
    End Property

End Class
