Imports ZalviVo

''' <summary>
''' The message store of the mail module: one row a message (its header fields, its raw text and its
''' read flag), kept in a DataSet saved as XML beside the database path it is given (Jet can't be had
''' here). The timer thread writes while the screen reads, so each call holds the store's lock.
''' </summary>
Public Class cls_mail_lib
    Implements IDisposable

    Private xml_path As String
    Private ds As New DataSet("ds_mail")
    Private tbl_mail As DataTable

    Public Sub New(ByVal e_db_path As String)
        xml_path = IO.Path.ChangeExtension(e_db_path, ".xml")
        tbl_mail = ds.Tables.Add("tbl_mail")
        With tbl_mail.Columns.Add("msg_num", GetType(Integer))
            .AutoIncrement = True
            .AutoIncrementSeed = 1
        End With
        tbl_mail.PrimaryKey = New DataColumn() {tbl_mail.Columns("msg_num")}
        For Each l_column As String In New String() {"msg_id", "msg_from", "msg_to", "msg_subject", "msg_cc", "msg_bcc", "msg_received", "msg_body", "msg_source", "msg_attachments"}
            tbl_mail.Columns.Add(l_column, GetType(String))
        Next
        tbl_mail.Columns.Add("msg_date", GetType(Date))
        tbl_mail.Columns.Add("msg_read", GetType(Boolean))
        If IO.File.Exists(xml_path) Then
            Try
                ds.ReadXml(xml_path)
                Dim l_max As Object = tbl_mail.Compute("MAX(msg_num)", "")
                If Not IsDBNull(l_max) Then tbl_mail.Columns("msg_num").AutoIncrementSeed = CInt(l_max) + 1
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de lire la base des mails : " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub save()
        ds.AcceptChanges()
        ds.WriteXml(xml_path)
    End Sub

    ''' <summary>
    ''' A message is known by its Message-ID, or by its whole text when it has none.
    ''' </summary>
    Public Function mail_exists(ByVal e_msg As cls_msg) As Boolean
        SyncLock ds
            For Each l_row As DataRow In tbl_mail.Rows
                If e_msg.msg_id <> "" And CStr(l_row("msg_id")) = e_msg.msg_id Then Return True
                If e_msg.msg_id = "" And CStr(l_row("msg_source")) = e_msg.source Then Return True
            Next
            Return False
        End SyncLock
    End Function

    ''' <summary>
    ''' Stores the message unread and gives it its number.
    ''' </summary>
    Public Function insert_mail(ByVal e_msg As cls_msg) As Boolean
        SyncLock ds
            Try
                Dim l_row As DataRow = tbl_mail.NewRow
                l_row("msg_id") = e_msg.msg_id
                l_row("msg_from") = e_msg.From
                l_row("msg_to") = e_msg.To
                l_row("msg_subject") = e_msg.Subject
                l_row("msg_cc") = e_msg.CC
                l_row("msg_bcc") = e_msg.BCC
                l_row("msg_received") = e_msg.Received
                l_row("msg_body") = e_msg.Body
                l_row("msg_source") = e_msg.source
                l_row("msg_attachments") = e_msg.attachments_list
                l_row("msg_date") = e_msg.Date
                l_row("msg_read") = False
                tbl_mail.Rows.Add(l_row)
                save()
                e_msg.num = CInt(l_row("msg_num"))
                e_msg.path = xml_path
                Return True
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible d'enregistrer le mail : " & ex.Message)
                Return False
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' The stored messages in the order they came.
    ''' </summary>
    Public Function get_mails() As col_msg
        Dim r_mails As New col_msg
        SyncLock ds
            For Each l_row As DataRow In tbl_mail.Rows
                Dim l_msg As New cls_msg
                l_msg.num = CInt(l_row("msg_num"))
                l_msg.msg_id = CStr(l_row("msg_id"))
                l_msg.From = CStr(l_row("msg_from"))
                l_msg.To = CStr(l_row("msg_to"))
                l_msg.Subject = CStr(l_row("msg_subject"))
                l_msg.CC = CStr(l_row("msg_cc"))
                l_msg.BCC = CStr(l_row("msg_bcc"))
                l_msg.Received = CStr(l_row("msg_received"))
                l_msg.Body = CStr(l_row("msg_body"))
                l_msg.source = CStr(l_row("msg_source"))
                l_msg.attachments_list = CStr(l_row("msg_attachments"))
                l_msg.Date = CDate(l_row("msg_date"))
                l_msg.read = CBool(l_row("msg_read"))
                l_msg.path = xml_path
                r_mails.add(l_msg)
            Next
        End SyncLock
        Return r_mails
    End Function

    ''' <summary>
    ''' The named parts of the message (its attached files), read again from its stored text; none
    ''' for an unknown number.
    ''' </summary>
    Public Function get_attachments(ByVal e_num As Integer) As col_mime_parts
        Dim r_parts As New col_mime_parts
        Dim l_row As DataRow
        SyncLock ds
            l_row = tbl_mail.Rows.Find(e_num)
        End SyncLock
        If IsNothing(l_row) Then Return r_parts
        For Each l_part As cls_mime_part In cls_msg.CreateFromText(CStr(l_row("msg_source"))).mime_parts
            If l_part.content_name <> "" Then r_parts.add(l_part)
        Next
        Return r_parts
    End Function

    Public Function get_unread_msg_count() As Integer
        SyncLock ds
            Return tbl_mail.Select("msg_read = false").Length
        End SyncLock
    End Function

    Public Sub mark_as_read(ByVal e_num As Integer)
        SyncLock ds
            Dim l_row As DataRow = tbl_mail.Rows.Find(e_num)
            If IsNothing(l_row) Then Exit Sub
            l_row("msg_read") = True
            save()
        End SyncLock
    End Sub

    Public Sub mark_all_as_read()
        SyncLock ds
            For Each l_row As DataRow In tbl_mail.Rows
                l_row("msg_read") = True
            Next
            save()
        End SyncLock
    End Sub

    Public Sub empty_db()
        SyncLock ds
            tbl_mail.Clear()
            save()
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ds.Dispose()
    End Sub

End Class
