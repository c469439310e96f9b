''' <summary>
''' Wraps one connected socket and turns its incoming bytes into messages framed by start_marker and
''' end_marker, raising evt_msg_received for each. start_receiving posts the first asynchronous
''' read, and handler is the callback for every read after that. Each call appends the new chunk to
''' back_buffer, extracts and deserializes every complete frame, and keeps any trailing partial
''' frame for the next call. It then posts another read as long as the last one returned bytes.
''' Decoding follows the format shared through cls_tcp_communicator.msg_format, so both peers must
''' use the same setting.
''' </summary>
Public Class cls_socket

    Public socket As System.Net.Sockets.Socket

    Public Const k_buffer_size As Integer = 9999
    ''' <summary>
    ''' Declared with upper bound k_buffer_size, so it has 10000 elements, while each read asks for
    ''' at most k_buffer_size bytes.
    ''' </summary>
    Public buffer(k_buffer_size) As Byte
    ''' <summary>
    ''' Holds received bytes that do not yet form a complete framed message; handler replaces it
    ''' with a fresh stream holding only the unconsumed tail.
    ''' </summary>
    Public back_buffer As New IO.MemoryStream

#Region "Event"
    Public Event evt_msg_received(ByRef e_msg As cls_tcp_message)
#End Region

    Public Sub New(ByRef e_socket As System.Net.Sockets.Socket)
        socket = e_socket
    End Sub

    ''' <summary>
    ''' Called once the owner listens to evt_msg_received, so that no message is raised before.
    ''' </summary>
    Public Sub start_receiving()
        Dim cb_msg_received As New AsyncCallback(AddressOf Me.handler)
        socket.BeginReceive(buffer, 0, k_buffer_size, Net.Sockets.SocketFlags.None, cb_msg_received, Nothing)
    End Sub

    Private Sub handler(ByVal ar As IAsyncResult)
        Try
            If Not IsNothing(socket) AndAlso socket.Connected Then


                ' EndReceive returns 0 once the remote side has closed, and that zero stops the
                ' read chain further down.
                Dim intReceiveByte As Integer = socket.EndReceive(ar)
                back_buffer.Write(Me.buffer, 0, intReceiveByte)

                Array.Clear(Me.buffer, 0, buffer.Length)

                Dim cur_buffer() As Byte = Nothing

                If back_buffer.Length > 0 Then

                    cur_buffer = back_buffer.ToArray()

                    ' Both markers are searched from the start of the accumulated bytes, and
                    ' istart points just past the start marker; an end marker at index 0 ends the
                    ' loop.
                    Dim istart As Integer = indexof(cur_buffer, start_marker) + start_marker.Length
                    Dim iend As Integer = indexof(cur_buffer, end_marker)

                    While istart >= 0 AndAlso iend > 0
                        ''copy full msg in array to be deserialized
                        Dim full_msg_length As Integer = iend - istart
                        Dim full_msg(full_msg_length) As Byte
                        Dim i As Integer
                        ' Copies only the payload between the markers, e.g. with a 3-byte start
                        ' marker and the end marker at 10, bytes 3 through 9.
                        For i = istart To iend - 1
                            full_msg(i - istart) = cur_buffer(i)
                        Next

                        ''deserialize message and raise event
                        Try
                            ' A frame that fails to deserialize is dropped silently, but the loop
                            ' still skips past its end marker, so one bad frame does not block
                            ' later ones.
                            Dim cur_msg As cls_tcp_message
                            Select Case cls_tcp_communicator.msg_format
                                Case enum_msg_format.xml
                                    Dim tmp_msg As New cls_tcp_message
                                    Dim x As New Xml.Serialization.XmlSerializer(tmp_msg.GetType())
                                    Dim x_s As New IO.MemoryStream(full_msg)
                                    cur_msg = x.Deserialize(x_s)
                                    x_s.Close()
                                Case Else
                                    Dim b As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                                    ' The binder decides which type each serialized type name
                                    ' resolves to during deserialization.
                                    b.Binder = New cls_msg_binder
                                    Dim b_s As New IO.MemoryStream(full_msg)
                                    cur_msg = b.Deserialize(b_s)
                                    b_s.Close()
                            End Select
                            If Not IsNothing(cur_msg) Then
                                RaiseEvent evt_msg_received(cur_msg)
                            End If
                        Catch ex As Exception
                        End Try


                        ''remove first msg from cur_buffer
                        Dim new_buffer_length As Integer = cur_buffer.Length - (iend + end_marker.Length)
                        ' Length of what follows the consumed end marker, e.g. 30 bytes with a
                        ' 2-byte end marker at 20 leaves 30 - 22 = 8 bytes.
                        If new_buffer_length > 0 Then
                            Dim tmp_buffer(new_buffer_length - 1) As Byte
                            Array.Copy(cur_buffer, iend + end_marker.Length, tmp_buffer, 0, new_buffer_length)
                            cur_buffer = tmp_buffer
                        Else
                            ' An empty array makes indexof return -1, which ends the loop.
                            ReDim Preserve cur_buffer(-1)
                        End If

                        istart = indexof(cur_buffer, start_marker) + start_marker.Length
                        iend = indexof(cur_buffer, end_marker)
                    End While

                End If

                ' Keeps only the unconsumed tail, usually the start of a frame whose end has not
                ' arrived yet.
                back_buffer = New IO.MemoryStream
                If Not IsNothing(cur_buffer) Then
                    back_buffer.Write(cur_buffer, 0, cur_buffer.Length)
                End If


                ' No new read is posted after a zero-byte read, so the callback chain ends when
                ' the peer closes.
                If intReceiveByte > 0 Then
                    Dim cb_msg_received As New AsyncCallback(AddressOf Me.handler)
                    If Not IsNothing(socket) Then socket.BeginReceive(buffer, 0, k_buffer_size, Net.Sockets.SocketFlags.None, cb_msg_received, Nothing)
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Function get_ip() As String
        Dim res_ip As String = socket.RemoteEndPoint.ToString
        If res_ip.IndexOf(":") > -1 Then res_ip = res_ip.Substring(0, res_ip.IndexOf(":"))

        Return res_ip
    End Function

    ''' <summary>
    ''' Linear byte-pattern search that returns the first match index, or -1 when the source is
    ''' Nothing, empty or shorter than the pattern.
    ''' </summary>
    Private Function indexof(ByRef t_src() As Byte, ByVal t_search() As Byte) As Integer
        Dim res As Integer = -1
        If Not IsNothing(t_src) AndAlso t_src.Length > 0 AndAlso t_src.Length >= t_search.Length Then
            For i As Integer = 0 To t_src.Length - t_search.Length
                Dim bok As Boolean = True
                For j As Integer = 0 To t_search.Length - 1
                    If t_src(i + j) <> t_search(j) Then
                        bok = False
                        Exit For
                    End If
                Next
                If bok Then
                    res = i
                    Exit For
                End If
            Next
        End If

        Return res
    End Function

End Class
