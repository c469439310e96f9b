' Stand-in for the POP3 mail server the mail module polls: a small POP3 server on 127.0.0.1 serving
' one mailbox folder. The folder holds account.txt (the login on its first line, the password on its
' second) and the messages as *.eml files, served in the order of their names; a message deleted
' with DELE is removed from the folder at QUIT.
'   stub_pop3.exe [port] [mailbox folder]   (port 11110 and pop3_data beside the program by default)
Imports System.Net
Imports System.Net.Sockets

Module stub_pop3

    Private mailbox As String

    Sub Main(ByVal e_args As String())
        Dim l_port As Integer = 11110
        mailbox = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pop3_data")
        If e_args.Length > 0 Then l_port = CInt(e_args(0))
        If e_args.Length > 1 Then mailbox = e_args(1)
        Dim l_listener As New TcpListener(IPAddress.Loopback, l_port)
        l_listener.Start()
        Console.WriteLine("stub_pop3 listening on 127.0.0.1:" & l_port & " for " & mailbox)
        While True
            Dim l_client As TcpClient = l_listener.AcceptTcpClient
            Threading.ThreadPool.QueueUserWorkItem(AddressOf serve, l_client)
        End While
    End Sub

    Private Sub serve(ByVal e_client As Object)
        Using l_client As TcpClient = CType(e_client, TcpClient)
            Dim l_reader As New StreamReader(l_client.GetStream, Encoding.ASCII)
            Dim l_writer As New StreamWriter(l_client.GetStream, New UTF8Encoding(False))
            l_writer.NewLine = vbCrLf
            l_writer.AutoFlush = True
            Dim l_account As String() = File.ReadAllLines(Path.Combine(mailbox, "account.txt"))
            Dim l_login As String = Nothing
            Dim l_messages As List(Of String) = Nothing
            Dim l_deleted As New List(Of String)
            l_writer.WriteLine("+OK POP3 stand-in ready")
            Try
                Dim l_line As String = l_reader.ReadLine
                While Not IsNothing(l_line)
                    Dim l_parts As String() = l_line.Trim.Split(New Char() {" "c}, 2)
                    Dim l_arg As String = If(l_parts.Length > 1, l_parts(1), "")
                    Dim l_command As String = l_parts(0).ToUpper
                    Dim l_message As String = Nothing
                    If Not IsNothing(l_messages) AndAlso IsNumeric(l_arg) AndAlso CInt(l_arg) >= 1 AndAlso CInt(l_arg) <= l_messages.Count Then
                        l_message = l_messages(CInt(l_arg) - 1)
                        If l_deleted.Contains(l_message) Then l_message = Nothing
                    End If
                    If l_command = "QUIT" Then
                        For Each l_file As String In l_deleted
                            File.Delete(l_file)
                        Next
                        l_writer.WriteLine("+OK bye")
                        Exit While
                    ElseIf l_command = "USER" And IsNothing(l_messages) Then
                        l_login = l_arg
                        l_writer.WriteLine("+OK")
                    ElseIf l_command = "PASS" And IsNothing(l_messages) And Not IsNothing(l_login) Then
                        If l_login = l_account(0).Trim And l_arg = l_account(1).Trim Then
                            l_messages = New List(Of String)(Directory.GetFiles(mailbox, "*.eml"))
                            l_messages.Sort(StringComparer.Ordinal)
                            l_writer.WriteLine("+OK " & l_messages.Count & " messages")
                        Else
                            l_login = Nothing
                            l_writer.WriteLine("-ERR invalid login or password")
                        End If
                    ElseIf IsNothing(l_messages) Then
                        l_writer.WriteLine("-ERR log in first")
                    ElseIf l_command = "STAT" Then
                        Dim l_size As Long = 0
                        Dim l_count As Integer = 0
                        For Each l_file As String In l_messages
                            If Not l_deleted.Contains(l_file) Then
                                l_count += 1
                                l_size += New FileInfo(l_file).Length
                            End If
                        Next
                        l_writer.WriteLine("+OK " & l_count & " " & l_size)
                    ElseIf (l_command = "RETR" Or l_command = "DELE") And IsNothing(l_message) Then
                        l_writer.WriteLine("-ERR no such message")
                    ElseIf l_command = "RETR" Then
                        l_writer.WriteLine("+OK " & New FileInfo(l_message).Length & " octets")
                        For Each l_text As String In File.ReadAllLines(l_message)
                            l_writer.WriteLine(If(l_text.StartsWith("."), "." & l_text, l_text))
                        Next
                        l_writer.WriteLine(".")
                    ElseIf l_command = "DELE" Then
                        l_deleted.Add(l_message)
                        l_writer.WriteLine("+OK deleted")
                    Else
                        l_writer.WriteLine("-ERR unknown command")
                    End If
                    l_line = l_reader.ReadLine
                End While
            Catch ex As IOException
            End Try
        End Using
    End Sub

End Module
