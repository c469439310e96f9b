Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The mail plug-in (CyvaVio) against the POP3 stand-in (bin/stub_pop3.exe), serving bin/pop3_test.
''' </summary>
Public Class apps_mail_tests
    Implements IDisposable

    Private dialog As test_dialog
    Private mailbox As String
    Private pop3_port As Integer

    Public Sub New()
        dialog = apps_env.init("mail")
        mailbox = Path.Combine(Application.StartupPath, "pop3_test")
        pop3_port = test_env.web_port + 1020
        Directory.CreateDirectory(mailbox)
        For Each l_file As String In Directory.GetFiles(mailbox)
            File.Delete(l_file)
        Next
        File.WriteAllText(Path.Combine(mailbox, "account.txt"), "domotix" & vbLf & "secret" & vbLf)
        File.Copy(Path.Combine(Application.StartupPath, "pop3_data/1.eml"), Path.Combine(mailbox, "1.eml"))
        Try
            Using New Net.Sockets.TcpClient("127.0.0.1", pop3_port)
            End Using
        Catch ex As Exception
            test_env.start_stub("stub_pop3.exe", pop3_port & " '" & mailbox & "'")
            Assert.True(test_env.wait_for(Function() test_env.listening(pop3_port)))
        End Try
        dialog.answers.Enqueue(True)
        cls_binder.execute("mail.empty_db", Nothing, Nothing)
    End Sub

    Private Function state() As String
        Return CType(apps_env.prop("mail", "state"), cls_property_string).value
    End Function

    Private Function messages() As col_listview_data
        Return CType(apps_env.prop("mail", "list_message"), cls_property_list).value
    End Function

    ''' <summary>
    ''' Sets the account as the user does and waits for the fetch that the last setting starts
    ''' (the password is cleared first, so that no earlier setting starts one).
    ''' </summary>
    Private Sub configure(ByVal e_password As String, Optional ByVal e_port As Integer = 0)
        For Each l_answer As Object In New Object() {"127.0.0.1", If(e_port = 0, pop3_port, e_port), "domotix", e_password}
            dialog.answers.Enqueue(l_answer)
        Next
        CType(apps_env.prop("mail", "password"), cls_property_string).value = ""
        CType(apps_env.prop("mail", "state"), cls_property_string).value = ""
        For Each l_method As String In New String() {"set_pop", "set_port", "set_login", "set_password"}
            cls_binder.execute("mail." & l_method, Nothing, Nothing)
        Next
        Assert.True(test_env.wait_for(Function() state() = "Mise à jour terminée" Or state() = "Communication avec le serveur impossible !"))
    End Sub

    <Fact>
    Public Sub account_is_kept_and_each_fetch_brings_only_new_mail()
        Dim l_events As New List(Of String)
        Dim l_handler As cls_binder.evt_event_raisedEventHandler = Sub(e_event, e_param) l_events.Add(e_event.module & "." & e_event.code)
        AddHandler cls_binder.evt_event_raised, l_handler
        Try
            configure("secret")
            Assert.Equal(1, messages.Count)
            Assert.Equal(1, CType(apps_env.prop("mail", "new_message_count"), cls_property_integer).value)
            Assert.Contains("mail.new_mail", l_events)
            Assert.Contains("alert:Nouveau message de Alice <alice@mail.example>", dialog.calls)

            File.WriteAllText(Path.Combine(mailbox, "2.eml"), "Message-ID: <2@mail.example>" & vbLf & "From: bob@mail.example" & vbLf & "Subject: Dîner" & vbLf & vbLf & "A ce soir." & vbLf & ".net tout neuf." & vbLf)
            CType(apps_env.prop("mail", "state"), cls_property_string).value = ""
            cls_binder.execute("mail.connect", Nothing, Nothing)
            Assert.True(test_env.wait_for(Function() state() = "Mise à jour terminée"))
        Finally
            RemoveHandler cls_binder.evt_event_raised, l_handler
        End Try
        Assert.Equal(2, messages.Count)
        Assert.Equal("Dîner", messages(1).t_info("list_item_subject"))
        Assert.Contains("A ce soir.", CStr(messages(1).t_info("list_item_body")))
        ' A line that begins with "." comes back as it was written, though the server doubles the dot,
        ' and the body keeps its last character.
        Assert.EndsWith(vbLf & ".net tout neuf." & vbCrLf, CStr(messages(1).t_info("list_item_body")))
        ' A message the fetch can't read fails that fetch only: the next one runs.
        File.WriteAllText(Path.Combine(mailbox, "3.eml"), "Subject: Sans corps" & vbLf)
        cls_binder.execute("mail.connect", Nothing, Nothing)
        Assert.True(test_env.wait_for(Function() state() = "Communication avec le serveur impossible !"))
        File.Delete(Path.Combine(mailbox, "3.eml"))
        cls_binder.execute("mail.connect", Nothing, Nothing)
        Assert.True(test_env.wait_for(Function() state() = "Mise à jour terminée"))

        Dim l_pref As New DomotixTools.cls_pref(Path.Combine(Application.StartupPath, "pref/mail/pref_mail.xml"))
        Assert.Equal("127.0.0.1", l_pref.get_param("pop"))
        Assert.Equal(pop3_port.ToString, l_pref.get_param("port"))
        Assert.Equal("secret", l_pref.get_param("password"))
    End Sub

    <Fact>
    Public Sub a_server_that_closes_in_the_middle_of_a_message_ends_the_fetch()
        ' A server that answers +OK to all, and closes its side after the start of the message asked for.
        Dim l_listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, pop3_port + 1)
        l_listener.Start()
        Dim l_server As New Threading.Thread(
            Sub()
                Using l_client As Net.Sockets.TcpClient = l_listener.AcceptTcpClient
                    Dim l_reader As New StreamReader(l_client.GetStream)
                    Dim l_writer As New StreamWriter(l_client.GetStream) With {.AutoFlush = True, .NewLine = vbCrLf}
                    l_writer.WriteLine("+OK")
                    Do
                        Dim l_command As String = l_reader.ReadLine
                        l_writer.WriteLine("+OK 1 100")
                        If l_command.StartsWith("RETR") Then
                            l_writer.Write("Subject: Coupé" & vbCrLf & vbCrLf & "Début")
                            l_client.Client.Shutdown(Net.Sockets.SocketShutdown.Send)
                            l_reader.ReadLine()
                            Exit Do
                        End If
                    Loop
                End Using
                l_listener.Stop()
            End Sub)
        l_server.IsBackground = True
        l_server.Start()

        configure("secret", pop3_port + 1)

        Assert.Equal("Mise à jour terminée", state)
    End Sub

    <Fact>
    Public Sub wrong_password_fetches_nothing_and_says_so()
        configure("wrong")

        Assert.Equal("Communication avec le serveur impossible !", state)
        Assert.Equal(0, messages.Count)
    End Sub

    <Fact>
    Public Sub read_message_saves_its_attachment_then_marks_it_read_and_empties_the_store()
        configure("secret")
        Dim l_num As Object = messages(0).t_info("list_item_num")

        cls_binder.execute("mail.fill_attachment_list", l_num, Nothing)
        Dim l_attachments As col_listview_data = CType(apps_env.prop("mail", "list_attachment"), cls_property_list).value
        Assert.Equal(1, l_attachments.Count)
        Assert.Equal("plage.jpg" & vbLf & "montagne.jpg" & vbLf, File.ReadAllText(CStr(l_attachments(0).t_info("list_item_path"))))
        Assert.Contains("voici la liste", CStr(messages(0).t_info("list_item_body")))

        messages.selected_index = 0
        cls_binder.execute("mail.mark_as_read", l_num, Nothing)
        Assert.Equal("1", messages(0).t_info("list_item_read"))
        Assert.Equal(0, CType(apps_env.prop("mail", "new_message_count"), cls_property_integer).value)

        dialog.answers.Enqueue(True)
        cls_binder.execute("mail.empty_db", Nothing, Nothing)
        Assert.Equal(0, messages.Count)
    End Sub

    ''' <summary>
    ''' The account is dropped, so that the program started by later tests polls no mailbox.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
        test_env.restart("mail")
        Directory.Delete(Path.Combine(Application.StartupPath, "pref/mail"), True)
    End Sub

End Class
