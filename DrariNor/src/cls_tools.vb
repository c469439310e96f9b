Imports System.Net.Sockets
Imports System.Net

Public Class cls_tools

    ''' <summary>
    ''' Returns the first address DNS gives for this host's name, so AddressList order decides which
    ''' interface is reported.
    ''' </summary>
    Public Shared Function get_current_ip() As String
        Dim a As String
        Dim my_str As String
        my_str = System.Net.Dns.GetHostName
        a = System.Net.Dns.Resolve(my_str).AddressList(0).ToString
        Return a
    End Function

    ''' <summary>
    ''' Same lookup as get_current_ip, returned as an IPAddress.
    ''' </summary>
    Public Shared Function get_current_ip2() As System.Net.IPAddress
        Dim a As System.Net.IPAddress
        Dim my_str As String
        my_str = System.Net.Dns.GetHostName
        a = System.Net.Dns.Resolve(my_str).AddressList(0)
        Return a
    End Function

End Class
