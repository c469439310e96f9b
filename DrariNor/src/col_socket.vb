' Holds open connections, at most one live cls_socket per remote address, and relays their
' received messages through one collection-level event. Adding an entry removes any live entry for
' the same address, hooks the new entry's message event and starts it receiving. Removing by
' address shuts the connection down, closes the socket and drops the entry.
Imports System.Net.Sockets

Public Class col_socket : Inherits CollectionBase


    Default Public Property item(ByVal e_index As Integer) As cls_socket
        Get
            Return DirectCast(Me.InnerList(e_index), cls_socket)
        End Get
        Set(ByVal Value As cls_socket)
            Me.InnerList(e_index) = Value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_socket)
        Try
            ' Any error during the lookup is swallowed, and the new entry is still added below.
            If Not IsNothing(Me.get_item_by_remote_ip(e_value.get_ip)) Then
                ' The earlier entry is dropped from the list only; its socket is left as it is.
                Me.InnerList.Remove(Me.get_item_by_remote_ip(e_value.get_ip))
            End If
        Catch ex As Exception

        End Try

        Me.InnerList.Add(e_value)
        ' Every entry's message event is relayed through handler_msg_received, so subscribers to
        ' the collection see messages from all of its sockets.
        AddHandler e_value.evt_msg_received, AddressOf handler_msg_received
        e_value.start_receiving()
    End Sub

    Public Sub add(ByVal e_value As Socket)
        ' Wraps a raw socket, then follows the same replace, hook and start path.
        Me.add(New cls_socket(e_value))
    End Sub

    Public Sub remove_socket_from_ip(ByVal e_ip As String)
        Dim my_cls_socket As cls_socket
        my_cls_socket = get_item_by_remote_ip(e_ip)

        ' If shutdown or disconnect throws, the socket is still closed and the entry removed.
        If Not IsNothing(my_cls_socket) Then
            Try
                my_cls_socket.socket.Shutdown(SocketShutdown.Both)
                my_cls_socket.socket.Disconnect(False)
            Catch ex As Exception

            Finally
                If Not IsNothing(my_cls_socket.socket) Then
                    my_cls_socket.socket.Close()
                End If
                my_cls_socket.socket = Nothing

                Me.InnerList.Remove(my_cls_socket)
            End Try
        End If
        
    
    End Sub

    ''' <summary>
    ''' Returns the first entry whose get_ip equals e_ip, or Nothing when none matches. A socket whose
    ''' peer has closed (readable with nothing to read) is passed over.
    ''' </summary>
    Public Function get_item_by_remote_ip(ByVal e_ip As String) As cls_socket
        For Each my_cls_socket As cls_socket In Me.InnerList
            If Not (my_cls_socket.socket.Poll(0, SelectMode.SelectRead) AndAlso my_cls_socket.socket.Available = 0) AndAlso my_cls_socket.get_ip() = e_ip Then
                Return my_cls_socket
            End If
        Next

        Return Nothing

    End Function

    Public Event evt_msg_received(ByRef e_msg As cls_tcp_message)

    ''' <summary>
    ''' The ByRef message is handed on as is, so a subscriber that reassigns e_msg changes what the
    ''' caller of this handler sees.
    ''' </summary>
    Public Sub handler_msg_received(ByRef e_msg As cls_tcp_message)
        RaiseEvent evt_msg_received(e_msg)
    End Sub

End Class
