' Polls a POP3 server on a timer, stores new messages in a local database through cls_mail_lib and
' shows them in list properties. It writes a selected message's attachments to disk on request.
' create_objects must run before declare_properties, because declare_properties loads settings
' from pref parameters and messages from obj_lib, both set up by create_objects. connect starts
' the timer. Each tick fetches messages newest first until it meets one already stored, inserts
' the rest and raises new_mail. The setter methods save the settings and call connect again, which
' replaces the running timer.
Imports ZalviVo
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixEvent
Imports DomotixTools

Public Class mail : Inherits cls_module

#Region " properties "
Public login As cls_property_string
Public password As cls_property_string
Public pop As cls_property_string
Public port As cls_property_integer
Public list_message As cls_property_list
Public list_attachment As cls_property_list
Public new_message_count As cls_property_integer
Public state As cls_property_string

#End Region

#Region " variables "

Private tim As Threading.Timer
''' <summary>
''' Built once and passed to every timer that connect creates; it points at timer_Tick.
''' </summary>
Private timerDelegate As Threading.TimerCallback = New Threading.TimerCallback(AddressOf timer_Tick)

Private obj_pop As cls_pop3
''' <summary>
''' Set while a tick is downloading, so that a tick firing meanwhile on another thread-pool thread
''' returns at once instead of fetching the same messages again.
''' </summary>
Private is_downloading_mail As Boolean = False
Private mail_directory As String
Private attachment_directory As String
Private db_path As String
Private obj_lib As cls_mail_lib

#End Region

#Region " methods "

Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
    MyBase.New("mail", e_module_directory, e_pref_directory)
End Sub

Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
    ' Each entry binds a command name to a handler, with a label and a parameter hint. Only
    ' fill_attachment_list and mark_as_read read e_param, as a message number. The other handlers
    ' ignore both parameters.
    e_methods.Add("set_login", AddressOf set_login, "Définir le login", "Aucun")
    e_methods.Add("set_password", AddressOf set_password, "Définir le mot de passe", "Aucun")
    e_methods.Add("set_pop", AddressOf set_pop, "Définir le serveur pop", "Aucun")
    e_methods.Add("set_port", AddressOf set_port, "Définir le port du serveur", "Aucun")
    e_methods.Add("connect", AddressOf connect, "Connexion au serveur pop et récupération des msgs", "Aucun")
    e_methods.Add("fill_attachment_list", AddressOf fill_attachment_list, "Remplit la liste des pièces joints pour un mail", "Numéro du mail")
    e_methods.Add("empty_db", AddressOf empty_db, "Vider la base", "Aucun")
    e_methods.Add("mark_as_read", AddressOf mark_as_read, "Marquer un msg comme lu", "Numéro du msg")
    e_methods.Add("mark_all_as_read", AddressOf mark_all_as_read, "Marquer tous les msgs comme lus", "Aucun")
End Sub

Private Sub set_login(ByVal e_param As Object, ByVal e_param2 As Object)
    Dim str_res As String = cls_binder.dialog_manager.show_keyboard("Login", login.value)
    ' An empty answer, whether cancelled or blank, keeps the old value and skips both the save and
    ' the reconnect.
    If str_res = "" Then
        Exit Sub
    End If
    login.value = str_res
    save_pref()
    ' Reconnecting disposes the running timer and starts a new one with a due time of 0, so the
    ' new setting is used on the next check.
    connect(Nothing, Nothing)
End Sub

Private Sub set_password(ByVal e_param As Object, ByVal e_param2 As Object)
    Dim str_res As String = cls_binder.dialog_manager.show_keyboard("Mot de passe", password.value)
    If str_res = "" Then
        Exit Sub
    End If
    password.value = str_res
    save_pref()
    connect(Nothing, Nothing)
End Sub

Private Sub set_pop(ByVal e_param As Object, ByVal e_param2 As Object)
    Dim str_res As String = cls_binder.dialog_manager.show_keyboard("Serveur Pop", pop.value)
    If str_res = "" Then
        Exit Sub
    End If
    pop.value = str_res
    save_pref()
    connect(Nothing, Nothing)
End Sub

Private Sub set_port(ByVal e_param As Object, ByVal e_param2 As Object)
    ' The dialog limits the port to 0 to 65535. Unlike the text settings, there is no empty-answer
    ' check, so the result is saved and a reconnect follows every time.
    port.value = cls_binder.dialog_manager.show_numeric("Serveur Pop", 0, 65535, port.value, "", 1)
    save_pref()
    connect(Nothing, Nothing)
End Sub

Private Sub empty_db(ByVal e_param As Object, ByVal e_param2 As Object)
    If cls_binder.dialog_manager.show_yes_no("Etes vous sur de vouloir vider la base de données ?") Then
        obj_lib.empty_db()
        ' Reloading from the emptied database clears the list and recomputes the unread count.
        load_messages()
        cls_binder.dialog_manager.show_info("La base de données a été réinitialisée avec succès !")
    End If
End Sub

Private Sub mark_as_read(ByVal e_param As Object, ByVal e_param2 As Object)
    If Not IsNumeric(e_param) Then
        Exit Sub
    End If
    obj_lib.mark_as_read(CInt(e_param))
    ' Marks the list's current item, not an item looked up by number, so the caller must have that
    ' message selected. The value "1" matches the flag add_msg_to_list writes for read messages.
    list_message.current_item.value.Item("list_item_read") = "1"
    list_message.update_your_target()
    new_message_count.value = obj_lib.get_unread_msg_count
End Sub

Private Sub mark_all_as_read(ByVal e_param As Object, ByVal e_param2 As Object)
    obj_lib.mark_all_as_read()
    load_messages()
    new_message_count.value = obj_lib.get_unread_msg_count
    cls_binder.dialog_manager.show_info("Tous les messages ont été marqués comme lus")
End Sub

Public Sub connect(ByVal e_param As Object, ByVal e_param2 As Object)
    ' If the server, login or password is empty, no timer is started, and a timer already running
    ' keeps polling with its old settings.
    If pop.value <> "" And login.value <> "" And password.value <> "" Then
        Dim int_time As Integer = 300
        Try
            ' If the preference is missing or not a number, the exception is logged and the
            ' 300-second default stays.
            int_time = CType(pref.get_param("pop_request_interval"), Integer)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "L'interval pour l'interrogation du serveur POP est incorrect !")
        End Try

        ' A due time of 0 runs the first check at once. The period is in ms: 300 s gives 300000.
        ' An interval above 2147483 s overflows and throws here. A former timer stops first.
        If Not IsNothing(tim) Then tim.Dispose()
        tim = New Threading.Timer(timerDelegate, Nothing, 0, int_time * 1000)
    End If
End Sub

Public Overrides Sub declare_properties(ByRef e_properties As col_properties)

    login = New cls_property_string("login", Me.module_name)
    e_properties.add(login)

    password = New cls_property_string("password", Me.module_name)
    e_properties.add(password)

    pop = New cls_property_string("pop", Me.module_name)
    e_properties.add(pop)

    list_message = New cls_property_list("list_message", Me.module_name)
    e_properties.add(list_message)

    list_attachment = New cls_property_list("list_attachment", Me.module_name)
    e_properties.add(list_attachment)

    new_message_count = New cls_property_integer("new_message_count", Me.module_name)
    e_properties.add(new_message_count)

    port = New cls_property_integer("port", Me.module_name)
    e_properties.add(port)

    state = New cls_property_string("state", Me.module_name)
    e_properties.add(state)

    load_pref()
    load_messages()

End Sub

Public Overrides Sub create_objects()

    attachment_directory = pref_directory & "attachments\"
    If Not IO.Directory.Exists(attachment_directory) Then
        IO.Directory.CreateDirectory(attachment_directory)
    End If

    db_path = pref_directory & "dmtx_mail.mdb"
    ' On first run, a template database from the module directory is copied into the preferences
    ' directory. A failed copy is only logged, and cls_mail_lib is still created with that path.
    If Not IO.File.Exists(db_path) Then
        Try
            Dim db_binder_path As String = module_directory & "dmtx_mail.mdb"
            IO.File.Copy(db_binder_path, db_path)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "impossible de copier la base de données mail: " & ex.Message)
        End Try
    End If
    obj_lib = New cls_mail_lib(db_path)

    ' Registers the settings with their defaults (port 110, interval 300 seconds, both stored as
    ' strings) so that get_param in load_pref and connect finds these entries.
    pref.add_parameter("pop", "", cls_pref.enum_parameter_type.[string], "pop", "pop", True, "", "Tous")
    pref.add_parameter("login", "", cls_pref.enum_parameter_type.[string], "login", "login", True, "", "Tous")
    pref.add_parameter("password", "", cls_pref.enum_parameter_type.[string], "password", "", True, "", "Tous")
    pref.add_parameter("pop_request_interval", "300", cls_pref.enum_parameter_type.[string], "intervalle entre 2 demandes des nouveaux msg sur le serveur (en sec)", "", True, "", "Tous")
    pref.add_parameter("port", "110", cls_pref.enum_parameter_type.[string], "Port du serveur Pop", "", True, "", "Tous")
    pref.save()

    obj_pop = New cls_pop3

End Sub

Private Sub load_pref()
    Me.login.value = pref.get_param("login")
    Me.pop.value = pref.get_param("pop")
    Me.password.value = pref.get_param("password")
    ' The port is kept as a string preference and converted here; save_pref writes it back with
    ' ToString.
    Me.port.value = CType(pref.get_param("port"), Integer)
End Sub

Private Sub save_pref()
    pref.set_param("login", Me.login.value)
    pref.set_param("pop", Me.pop.value)
    pref.set_param("password", Me.password.value)
    pref.set_param("port", Me.port.value.ToString())
    pref.save()
End Sub

Public Overrides Sub Dispose()
    Try
        ' Disposes the database helper and the timer. An exception is logged, and MyBase.Dispose
        ' still runs.
        obj_lib.Dispose()
        If Not IsNothing(tim) Then
            tim.Dispose()
        End If
    Catch ex As Exception
        cls_log.log(cls_log.enum_log_criticity.error, "Impossible de tuer le timer pour l'interrogation du serveur POP")
    End Try
    MyBase.Dispose()
End Sub

Private Sub timer_Tick(ByVal state As Object)

    If Not is_downloading_mail Then
        If Not IsNothing(obj_pop) Then
            ' The flag is cleared after the Try block, so an exception during a download does not
            ' block later ticks.
            is_downloading_mail = True

            Try
                Me.state.value = "Vérification des messages..."
                ' A negative result means failure; otherwise messages msg_count down to 1 are fetched, newest
                ' first, using POP3's 1-based numbering.
                Dim msg_count As Integer = obj_pop.Connect(pop.value, login.value, password.value, port.value)
                If msg_count > -1 Then

                    Dim msg_index As Integer
                    Dim msg As cls_msg
                    For msg_index = msg_count To 1 Step -1

                        Me.state.value = "Récupération des messages (" & msg_index & " / " & msg_count & ")"
                        msg = cls_msg.CreateFromText(obj_pop.GetMessage(msg_index))

                        If obj_lib.mail_exists(msg) Then
                            ' Stops at the first stored message: the older ones are stored too.
                            Exit For
                        Else
                            ' The attachment list is filled before insert_mail and
                            ' add_msg_to_list, which both receive msg with it set.
                            msg.set_attachment_list()
                            If obj_lib.insert_mail(msg) Then
                                add_msg_to_list(msg)

                                cls_binder.dialog_manager.show_alert(Nothing, "Nouveau message de " & msg.From, 5)
                                Me.raise_event("new_mail", "")

                            End If
                            ' Recounted after each new message, so the shown count grows during a
                            ' long download.
                            new_message_count.value = obj_lib.get_unread_msg_count
                        End If

                    Next

                    obj_pop.Quit()
                    Me.state.value = "Mise à jour terminée"
                Else
                    Me.state.value = "Communication avec le serveur impossible !"
                End If
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérer les messages POP : " & ex.Message)
                Me.state.value = "Communication avec le serveur impossible !"
            End Try

            is_downloading_mail = False
        End If
    End If
End Sub

Private Sub add_msg_to_list(ByRef e_msg As cls_msg)

    Dim data As New cls_listview_data

    data.add_info("list_item_bcc", e_msg.BCC)
    data.add_info("list_item_body", e_msg.Body)
    data.add_info("list_item_cc", e_msg.CC)
    data.add_info("list_item_date", e_msg.Date)
    data.add_info("list_item_from", e_msg.From)
    data.add_info("list_item_num", e_msg.num)
    data.add_info("list_item_received", e_msg.Received)
    data.add_info("list_item_subject", e_msg.Subject)
    data.add_info("list_item_path", e_msg.path)
    data.add_info("list_item_attachments", e_msg.attachments_list)

    ' The flag is "1" exactly when attachments_list is non-empty, i.e. set_attachment_list added
    ' at least one part.
    data.add_info("list_item_has_attachment", IIf(e_msg.attachments_list = "", "0", "1"))
    data.add_info("list_item_read", IIf(e_msg.read, "1", "0"))

    list_message.add_item(data, True)
End Sub

Private Sub load_messages()
    ' Clearing first means a reload never duplicates rows. The unread count comes from the
    ' database, not from the list.
    list_message.clear()
    Dim msg As cls_msg
    For Each msg In obj_lib.get_mails()
        add_msg_to_list(msg)
    Next
    new_message_count.value = obj_lib.get_unread_msg_count()
End Sub

Private Sub fill_attachment_list(ByVal e_param As Object, ByVal e_param2 As Object)
    If Not IsNumeric(e_param) Then
        Exit Sub
    End If

    ' Files from the previously opened message are deleted first, so the directory holds only this
    ' message's attachments. A file that cannot be deleted is logged and left in place.
    For Each s As String In IO.Directory.GetFiles(attachment_directory)
        Try
            IO.File.Delete(s)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de supprimer la PJ : " & s & " : " & ex.Message)
        End Try
    Next

    Dim mime_parts As col_mime_parts = obj_lib.get_attachments(CInt(e_param))
    Dim file_path As String

    list_attachment.clear()
    For Each mp As cls_mime_part In mime_parts

        Try
            ' GetFileName drops any directory part of the name, e.g. ..\..\x.exe gives x.exe. The
            ' full-path check then rejects any name whose resolved path lies outside
            ' attachment_directory.
            file_path = attachment_directory & IO.Path.GetFileName(mp.content_name)
            If Not IO.Path.GetFullPath(file_path).StartsWith(IO.Path.GetFullPath(attachment_directory), StringComparison.OrdinalIgnoreCase) Then
                Throw New IO.IOException("Nom de fichier invalide : " & mp.content_name)
            End If

            Select Case mp.content_transfer_encoding
                Case "base64"

                    ' Convert.FromBase64String skips whitespace, so the CRLF line breaks inside
                    ' the encoded content are accepted.
                    Dim dataByte As Byte() = Convert.FromBase64String(mp.content)

                    Dim fileStream As IO.FileStream = New IO.FileStream(file_path, IO.FileMode.Create, IO.FileAccess.Write)
                    fileStream.Write(dataByte, 0, dataByte.Length)
                    fileStream.Close()

                Case Else
                    ' par exemple "E-mail Text Encoding - 7bit, 8bit"
                    'http://publib.boulder.ibm.com/infocenter/wmbhelp/v6r0m0/index.jsp?topic=/com.ibm.etools.mft.doc/bk11109_.htm
                    Dim fichier As New IO.StreamWriter(file_path)
                    fichier.Write(mp.content)
                    fichier.Close()

            End Select

        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de cree la PJ : " & file_path & " : " & ex.Message)
        End Try
        

        ' The list row is added whether or not the file was written; a failure shows only in the
        ' log.
        Dim data As New cls_listview_data
        data.add_info("list_item_name", mp.content_name)
        data.add_info("list_item_type", mp.content_type)
        data.add_info("list_item_path", file_path)

        list_attachment.add_item(data, True)

    Next
End Sub

Public Overrides Sub declare_events(ByRef e_events As DomotixEvent.col_event)
    MyBase.declare_events(e_events)
    ' new_mail is the event timer_Tick raises once for each newly inserted message.
    e_events.add(Me.module_name, "new_mail", "Nouvel email")
End Sub

#End Region

End Class
