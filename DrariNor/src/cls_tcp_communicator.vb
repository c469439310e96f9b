''' <summary>
''' Handles TCP messaging between one server and its clients. A background thread accepts incoming
''' connections into the shared sockets collection, whose received messages are re-raised through
''' this class's own evt_msg_received. send_msg reuses the socket whose remote IP matches the
''' destination or opens a new connection, then writes the message framed by start_marker and
''' end_marker in the shared format. The listening port is server_port for the server and
''' client_port otherwise, and outgoing connections target the other one. connect starts listening,
''' and disconnect closes every socket and stops the listener thread.
''' </summary>
Public Class cls_tcp_communicator
    Implements IDisposable

    ''' <summary>
    ''' Listening port, kept in step with is_server by the three property setters below.
    ''' </summary>
    Private port As Integer

    Private t_listener As Threading.Thread
    ''' <summary>
    ''' Set by stop_listener. The accept loop only sees it once AcceptSocket returns or throws,
    ''' which listener.Stop forces.
    ''' </summary>
    Private stop_listening As Boolean = False

    Private mysocket As System.Net.Sockets.Socket
    Private listener As System.Net.Sockets.TcpListener

    Private WithEvents sockets As col_socket

    Private msg_stack As New Collections.Stack
    Private t_sender As Threading.Thread

#Region "property"

    ''' <summary>
    ''' Shared by every instance and read by cls_socket when decoding, so one setting applies to the
    ''' whole process.
    ''' </summary>
    Public Shared Property msg_format As enum_msg_format

    Private _is_server As Boolean 'est-ce la carte principale
    Public Property is_server() As Boolean
        Get
            Return _is_server
        End Get
        Set(ByVal val As Boolean)
            _is_server = val
            If val Then
                port = server_port
            Else
                port = client_port
            End If
        End Set
    End Property

    Private _client_port As Integer = 666
    Public Property client_port() As Integer
        Set(ByVal Value As Integer)
            _client_port = Value
            If Not is_server Then
                port = _client_port
            End If
        End Set
        Get
            Return _client_port
        End Get
    End Property

    Private _server_port As Integer = 667
    Public Property server_port() As Integer
        Set(ByVal Value As Integer)
            _server_port = Value
            If is_server Then
                port = _server_port
            End If
        End Set
        Get
            Return _server_port
        End Get
    End Property


#End Region

#Region "Event"
    Public Event evt_log(ByVal e_log As String)
    Public Event evt_msg_received(ByVal e_msg As cls_tcp_message)
    Public Event evt_msg_not_sent(ByVal e_msg As cls_tcp_message)
    Public Event evt_msg_successfully_send(ByVal e_msg As cls_tcp_message)
#End Region

    ''' <summary>
    ''' Order matters: ports are set first and is_server last, so its setter picks the matching
    ''' port, e.g. (False, 666, 667) listens on 666.
    ''' </summary>
    Public Sub New(ByVal e_is_server As Boolean, ByVal e_client_port As Integer, ByVal e_server_port As Integer)
        client_port = e_client_port
        server_port = e_server_port
        is_server = e_is_server
        ' Assigning through the WithEvents field is what attaches sockets_evt_msg_received to the
        ' collection's event.
        sockets = New col_socket()
    End Sub

#Region "Start/Stop"
    Public Sub connect()
        ' A second connect does nothing until disconnect clears t_listener.
        If IsNothing(t_listener) Then
            RaiseEvent evt_log("Démarrage du listerner TCP/IP sur le port " & port)
            t_listener = New Threading.Thread(AddressOf start_listener)
            t_listener.IsBackground = True
            t_listener.Start()
        End If
    End Sub

    Public Sub disconnect()
        RaiseEvent evt_log("Fermeture des sockets")
        ' Errors while closing one socket are ignored so that every remaining socket still gets
        ' closed.
        For Each s As cls_socket In sockets
            Try
                s.socket.Shutdown(Net.Sockets.SocketShutdown.Both)
                s.socket.Close()
            Catch ex As Exception

            End Try

        Next
        sockets.Clear()

        Try
            RaiseEvent evt_log("Fermeture du listener")
            ' Stopping the listener first makes a blocked AcceptSocket throw, so the loop can see
            ' stop_listening and leave normally before the abort.
            stop_listener()
        Catch ex As Exception
        End Try

        Try
            If Not IsNothing(t_listener) Then
                t_listener.Abort()
                t_listener = Nothing
            End If
        Catch ex As Exception
            RaiseEvent evt_log("Imposssible de déconnecter le listener tcp ip : " & ex.Message)
        End Try
    End Sub

    Public Sub reset()
        Try
            disconnect()
            connect()
        Catch ex As Exception
            RaiseEvent evt_log("Imposssible de reseter le listener tcp ip : " & ex.Message)
        End Try
    End Sub
#End Region

    Private Sub start_listener()
        Try
            ' Listens on all interfaces. If this fails, the thread ends but t_listener stays set,
            ' so connect will not retry until disconnect runs.
            listener = New System.Net.Sockets.TcpListener(Net.IPAddress.Any, port)
            listener.Start()
        Catch ex As Exception
            RaiseEvent evt_log("Impossible d'initialiser le listener: " & ex.Message)
            Exit Sub
        End Try

        stop_listening = False

        While stop_listening = False
            Try
                ' Blocks until a peer connects. Exceptions, including the one caused by
                ' listener.Stop, are swallowed and the flag is re-checked.
                mysocket = listener.AcceptSocket()
                sockets.add(mysocket)
            Catch ex As Exception

            End Try
        End While

        If Not IsNothing(listener) Then listener.Stop()
        If Not IsNothing(mysocket) Then mysocket.Close()
        mysocket = Nothing
        listener = Nothing
    End Sub

    Private Sub stop_listener()
        stop_listening = True
        If Not IsNothing(listener) Then listener.Stop()
    End Sub

    Public Function send_msg(ByVal e_msg As cls_tcp_message) As Boolean
        Try
            Dim s_socket As cls_socket = sockets.get_item_by_remote_ip(e_msg.to)

            If IsNothing(s_socket) Then
                Dim l_port As Integer
                ' Outgoing connections target the opposite role's port from the one this side
                ' listens on.
                If is_server Then
                    l_port = client_port
                Else
                    l_port = server_port
                End If

                ' The constructor connects synchronously; a failure goes to the catch, which
                ' reports the message as not sent.
                Dim tcpClient As New System.Net.Sockets.TcpClient(e_msg.to, l_port)


                s_socket = New cls_socket(tcpClient.Client)
                sockets.add(s_socket)
            End If

            If Not IsNothing(s_socket) AndAlso Not IsNothing(s_socket.socket) Then
                Dim t_stream() As Byte = Nothing
                Select Case msg_format
                    Case enum_msg_format.binary
                        Dim b As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                        Dim b_s As New IO.MemoryStream
                        ' Markers wrap the serialized message so the receiving cls_socket can find
                        ' frame boundaries in the byte stream.
                        b_s.Write(start_marker, 0, start_marker.Length)
                        b.Serialize(b_s, e_msg)
                        b_s.Write(end_marker, 0, end_marker.Length)
                        t_stream = b_s.ToArray()
                    Case enum_msg_format.xml
                        Dim x As New Xml.Serialization.XmlSerializer(e_msg.GetType())
                        Dim x_s As New IO.MemoryStream
                        x_s.Write(start_marker, 0, start_marker.Length)
                        x.Serialize(x_s, e_msg)
                        x_s.Write(end_marker, 0, end_marker.Length)
                        t_stream = x_s.ToArray()
                End Select


                ' e_msg is passed as the async state so handler can report which message was
                ' written.
                Dim cb_data_sent As AsyncCallback = AddressOf Me.handler
                If Not IsNothing(s_socket.socket) Then
                    ' Waits until the message is written, so that one sent just before disconnect (goodbye)
                    ' goes out before the socket is closed.
                    s_socket.socket.EndSend(s_socket.socket.BeginSend(t_stream, 0, t_stream.Length, Net.Sockets.SocketFlags.None, cb_data_sent, e_msg))
                End If
            Else
                RaiseEvent evt_msg_not_sent(e_msg)
            End If
        Catch ex As Exception
            ' Forgets any socket for that destination, so the next send opens a new connection.
            sockets.remove_socket_from_ip(e_msg.to)
            RaiseEvent evt_msg_not_sent(e_msg)
            Return False
        End Try

        ' True only means no exception occurred. When no usable socket was found, evt_msg_not_sent
        ' was raised but True is still returned.
        Return True
    End Function

    Private Sub handler(ByVal ar As IAsyncResult)
        ' Runs on completion of BeginSend and recovers the message from the async state.
        RaiseEvent evt_msg_successfully_send(CType(ar.AsyncState, cls_tcp_message))
    End Sub

#Region "Event socket"
    Private Sub sockets_evt_msg_received(ByRef e_msg As cls_tcp_message) Handles sockets.evt_msg_received
        RaiseEvent evt_msg_received(e_msg)
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' Pour détecter les appels redondants

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue prevents disconnect from running again on repeated Dispose calls.
        If Not disposedValue Then
            Try
                disconnect()
            Catch ex As Exception
            End Try
        End If
        Me.disposedValue = True
    End Sub

    ' Ce code a été ajouté par Visual Basic pour permettre l'implémentation correcte du modèle pouvant être supprimé.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Placez le code de nettoyage dans Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
