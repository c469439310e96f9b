' Turns a raw message, as fetched over POP3, into a cls_msg. Header lines fill the address,
' subject, date and id fields. When a boundary is known, the body is cut into cls_mime_part
' objects. CreateFromText drives the parse: it calls set_mime_parts to split the body, takes the
' last text/plain part as Body, and finally replaces a fixed set of =XX escapes.
' set_attachment_list is called separately afterwards and reads the parts to build a
' comma-separated list of file names.
Imports System.Text.RegularExpressions

Public Class cls_msg

Public num As Integer
Public From As String = ""
Public [To] As String = ""
Public [Date] As Date
Public Subject As String = ""
Public Sender As String = ""
Public CC As String = ""
Public BCC As String = ""
Public Received As String = ""
Public Body As String = ""
Public source As String = ""
Public msg_id As String = ""
Public read As Boolean = False
Public attachments_list As String = ""
Public path As String

Private boundary As String
Public mime_parts As New col_mime_parts

Public Shared Function CreateFromText(ByVal strMessage As String) As cls_msg
    Dim m As New cls_msg

    '1- Séparer entete et corps
    Dim intX As Integer = InStr(1, strMessage, vbCrLf & vbCrLf)
    Dim headers, body As String
    If intX > -1 Then
        ' InStr is 1-based. For "A: b" + CRLF + CRLF + "x", intX is 5 and headers is the 4
        ' characters "A: b". Body starts at index 6 with length 9 - 4 - 2 = 3, so it keeps one
        ' leading CRLF before x.
        headers = strMessage.Substring(0, intX - 1)
        body = strMessage.Substring(intX + 1, strMessage.Length - headers.Length - 2)
        m.Body = body
    Else
        'Message invalide, on sort
        Throw New Exception("Invalid message format")
    End If
    m.source = strMessage

    '2- Analyser les entetes
    Dim ligne As String
    Dim tabHeaders() As String = Split(headers, vbCrLf)
    Dim positionPoint As Integer
    Dim nomEntete, valeurEntete As String
    For Each ligne In tabHeaders
        positionPoint = ligne.IndexOf(":")
        If positionPoint >= 0 Then
            nomEntete = ligne.Substring(0, positionPoint)
        Else
            positionPoint = ligne.IndexOf("=")
            If positionPoint >= 0 Then
                nomEntete = ligne.Substring(0, positionPoint).Replace(vbTab, "")
            Else
                nomEntete = ""
            End If
        End If


        ' With no colon and no equals sign, positionPoint is -1, so the whole line becomes the
        ' value. The empty name then matches no case. Names are not trimmed here, so "From :"
        ' would not match from.
        valeurEntete = ligne.Substring(positionPoint + 1)
        Select Case nomEntete.ToLower
            Case "message-id"
                m.msg_id = valeurEntete.Replace("<", "").Replace(">", "").Trim
                Exit Select
            Case "received"
                m.Received = valeurEntete.Trim
                Exit Select
            Case "from"
                m.From = valeurEntete.Trim
                Exit Select
            Case "sender"
                m.Sender = valeurEntete.Trim
                Exit Select
            Case "to"
                m.To = valeurEntete.Trim
                Exit Select
            Case "cc"
                m.CC = valeurEntete.Trim
                Exit Select
            Case "bcc"
                m.BCC = valeurEntete.Trim
                Exit Select
            Case "subject"
                m.Subject = valeurEntete.Trim
                Exit Select
            Case "date" ' Thu, 03 May 2007 13:03:41 -0400
                If valeurEntete.Trim <> "" Then
                    Dim value_date As String = valeurEntete

                    ' A trailing comment such as (EDT) is cut off before IsDate. A date that still
                    ' fails IsDate leaves Date at its default value.
                    If value_date.IndexOf("(") > -1 Then
                        value_date = value_date.Substring(0, value_date.IndexOf("("))
                    End If

                    If Microsoft.VisualBasic.IsDate(value_date) Then
                        m.Date = CDate(value_date)
                    End If
                End If
            Case "boundary"
                m.boundary = valeurEntete.Replace(Chr(34), "")
        End Select
    Next

    ' Without a folded boundary= header line, the whole message text is searched for the quoted
    ' form boundary="...". An unquoted boundary is not found this way, and then no parts are
    ' built.
    If IsNothing(m.boundary) Then
        Dim pattern As String = "boundary=" & Chr(34) & "([^" & Chr(34) & "]*)" & Chr(34)
        Dim objReg As New Regex(pattern)
        If objReg.IsMatch(strMessage) Then
            m.boundary = objReg.Match(strMessage).Groups(1).Value
        End If
    End If

    If Not IsNothing(m.boundary) Then
        set_mime_parts(m)

        Dim de As DictionaryEntry

        For Each part As cls_mime_part In m.mime_parts
            For Each de In part.headers

                ' The stored header value still holds its parameters, e.g. text/plain;
                ' charset=..., so StartsWith is used. Each matching part overwrites Body, so the
                ' last text/plain part wins. The comparison is case-sensitive.
                If de.Key.ToString.ToLower.StartsWith("content-type") Then
                    If de.Value.ToString.StartsWith("text/plain") Then
                        m.Body = part.content
                    End If
                End If

                If de.Key.ToString.ToLower.StartsWith("filename") Then
                    If de.Value.ToString.StartsWith("text/plain") Then
                        m.Body = part.content
                    End If
                End If
            Next
        Next
    End If

    m.Body = replace_special_caracters(m.Body)

    Return m

End Function

Private Shared Sub set_mime_parts(ByRef e_msg As cls_msg)

    Dim pos, i As Integer
    Dim tab_mime As New ArrayList
    Dim mime_part As cls_mime_part

    ' pos starts at 0, and each offset of the boundary text in Body is recorded. With n
    ' occurrences, n-1 parts are built, each running from one occurrence to the next. The closing
    ' boundary therefore only ends the last part.
    pos = e_msg.Body.IndexOf(e_msg.boundary, pos)
    While pos > 0
        tab_mime.Add(pos)
        pos = e_msg.Body.IndexOf(e_msg.boundary, pos + 1)
    End While

    If tab_mime.Count > 0 Then
        For i = 0 To tab_mime.Count - 2
            mime_part = New cls_mime_part(e_msg.Body.Substring(CInt(tab_mime.Item(i)), CInt(tab_mime.Item(i + 1)) - CInt(tab_mime.Item(i))))
            e_msg.mime_parts.add(mime_part)

            ' A nested multipart/alternative part replaces the message boundary with its own and
            ' rescans the whole Body. The inner parts are appended to the same collection after
            ' the outer part. This loop keeps using its own local offset list.
            If mime_part.content_type.ToLower = "multipart/alternative" Then
                If mime_part.headers.ContainsKey("boundary") Then
                    e_msg.boundary = mime_part.headers.Item("boundary").ToString.Replace(Chr(34), "")
                    set_mime_parts(e_msg)
                End If
            End If

        Next
    End If

End Sub

Private Shared Function replace_special_caracters(ByVal e_source As String) As String

    e_source = e_source.Replace("=E9", "é")
    e_source = e_source.Replace("=E8", "è")
    e_source = e_source.Replace("=EA", "ê")
    e_source = e_source.Replace("=E7", "ç")
    e_source = e_source.Replace("=C9", "é")
    e_source = e_source.Replace("=7E", "~")

    ' Encoded-word markers ?= and =? are removed before =3F becomes ?, so a question mark produced
    ' by that later step survives.
    e_source = e_source.Replace("?=", "")
    e_source = e_source.Replace("=?", "")

    e_source = e_source.Replace("=27", "'")
    e_source = e_source.Replace("=22", Chr(34))
    e_source = e_source.Replace("=28", "'(")
    e_source = e_source.Replace("=29", "')")

    e_source = e_source.Replace("=2E", ".")
    e_source = e_source.Replace("=3A", ":")
    e_source = e_source.Replace("=3F", "?")

    e_source = e_source.Replace("=E0", "à")
    e_source = e_source.Replace("=3B", ";")
    e_source = e_source.Replace("=2B", "+")
    e_source = e_source.Replace("=20", " ")


    e_source = e_source.Replace("=92", "'")
    e_source = e_source.Replace("=F4", "ô")
    e_source = e_source.Replace("=9C", "oe")
    e_source = e_source.Replace("=F1", "ñ")

    ' Soft line breaks (= at a line end) are removed last, which joins the wrapped lines.
    e_source = e_source.Replace("=" & vbCrLf, "")

    Return e_source

End Function

Public Sub set_attachment_list()

    ' Parts with an empty type, a text type or a multipart container type are skipped. The rest
    ' are joined by name, e.g. a.pdf, b.jpg. An empty result is read elsewhere as a message
    ' without attachments.
    attachments_list = ""

    For Each mp As cls_mime_part In Me.mime_parts
        If mp.content_type <> "text/html" And _
           mp.content_type <> "text/plain" And _
           mp.content_type <> "multipart/alternative" And _
           mp.content_type <> "multipart/related" And _
           mp.content_type <> "" Then
            'ces content-type sont ceux trouvés de façon systématique...

            If attachments_list <> "" Then
                attachments_list = attachments_list & ", "
            End If
            attachments_list = attachments_list & mp.content_name

        End If
    Next
End Sub

End Class
