' Parses one MIME part into a header table and the few values the mail code reads: the lowercased
' content type, a file name and the transfer encoding. The part text runs from its boundary marker
' up to the next one. Everything before the first blank line is read as header lines, and
' everything after it is the content.
Imports System.Text.RegularExpressions

Public Class cls_mime_part

Public content As String
''' <summary>
''' Keys are header names as written, and matching is case-sensitive. Hashtable.Add throws on a
''' repeated name, so a part that carries the same header twice fails to parse.
''' </summary>
Public headers As New Hashtable
Public content_type As String = ""
Public content_name As String = ""
Public content_transfer_encoding As String = ""

Public Sub New()

End Sub

Public Sub New(ByVal e_string As String)

    Dim str_head As String
    str_head = e_string.Substring(0, e_string.IndexOf(vbCrLf & vbCrLf))

    Dim tabl_head As String() = Split(str_head, vbCrLf)
    Dim position_points As Integer
    Dim head_name As String
    Dim head_value As String

    For Each s As String In tabl_head

        position_points = s.IndexOf(":")
        If position_points >= 0 Then
            head_name = s.Substring(0, position_points).Trim
        Else
            ' Folded parameter lines such as a tab followed by name="a.pdf" have no colon. They
            ' are split at the equals sign and the tab removed, giving keys such as name, filename
            ' or boundary.
            position_points = s.IndexOf("=")
            If position_points >= 0 Then
                head_name = s.Substring(0, position_points).Replace(vbTab, "").Trim
            Else
                head_name = ""
            End If
        End If
        
        head_value = s.Substring(position_points + 1).Trim
        If head_name <> "" Then
            Me.headers.Add(head_name, head_value)

            Select Case head_name.ToLower
                Case "content-type"
                    If head_value.IndexOf(";") > -1 Then
                        head_value = head_value.Substring(0, head_value.IndexOf(";"))
                    End If
                    Me.content_type = head_value.ToLower
                Case "filename"
                    Me.content_name = head_value.Trim(New Char() {Chr(34)})
                Case "name"
                    Me.content_name = head_value.Trim(New Char() {Chr(34)})
                Case "content-disposition"

                    ' Matches the quoted or unquoted form: attachment; filename="a.pdf" gives
                    ' a.pdf. A folded filename= or name= line read later overwrites the name, so
                    ' the last one seen wins.
                    Dim pattern As String = "filename=[" & Chr(34) & "]?([^" & Chr(34) & "]*)[" & Chr(34) & "]?"
                    Dim objReg As New Regex(pattern)
                    If objReg.IsMatch(head_value) Then
                        Me.content_name = objReg.Match(head_value).Groups(1).Value
                    End If

                Case "content-transfer-encoding"
                    Me.content_transfer_encoding = head_value.ToLower.Trim

            End Select
        End If
    Next

    Me.content = e_string.Substring(e_string.IndexOf(vbCrLf & vbCrLf) + 4)
    ' A part ends just before the next boundary text, which is preceded by CRLF and two dashes.
    ' For example, content "hello" + CRLF + "--" (9 characters) loses its last 4 and becomes
    ' hello.
    If Me.content.EndsWith("--") And Me.content.Length > 4 Then
        Me.content = Me.content.Substring(0, Me.content.Length - 4)
    End If

End Sub

End Class
