' Resolves the local host name through DNS and returns the first address in the resulting list,
' either as text or as an IPAddress. An empty address list would throw.
Imports System.Net.Sockets
Imports System.Net

Public Class cls_tools

    Public Shared Function get_current_ip() As String
        Dim ip As String
        Dim host_name As String
        host_name = System.Net.Dns.GetHostName
        ip = System.Net.Dns.Resolve(host_name).AddressList(0).ToString
        Return ip
    End Function

    Public Shared Function get_current_ip2() As System.Net.IPAddress
        Dim ip As System.Net.IPAddress
        Dim host_name As String
        host_name = System.Net.Dns.GetHostName
        ip = System.Net.Dns.Resolve(host_name).AddressList(0)
        Return ip
    End Function

End Class
