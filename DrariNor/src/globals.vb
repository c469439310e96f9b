' Holds the message format choice and the byte markers that frame each message on the stream. Each
' marker string is exposed as ASCII bytes, built on first access and cached. ASCIIEncoding turns
' non-ASCII characters into question-mark bytes, so the bytes do not match the string character
' for character.
Imports System.Text

Public Enum enum_msg_format
    binary
    xml
End Enum

Public Class globals

    Public Const k_msg_start_marker As String = "[à$¤µ~[à$¤µ~[à$¤µ~"
    Private Shared _start_marker As Byte()

    Public Shared ReadOnly Property start_marker() As Byte()
        Get
            ' The cached array itself is returned rather than a copy, so a caller that changes it
            ' changes it for everyone.
            If IsNothing(_start_marker) Then
                Dim encoding As ASCIIEncoding = New ASCIIEncoding()
                _start_marker = encoding.GetBytes(k_msg_start_marker)
            End If

            Return _start_marker
        End Get
    End Property

    Public Const k_msg_end_marker As String = "#$#@?@{#$#@?@{#$#@?@{"
    Private Shared _end_marker As Byte()

    Public Shared ReadOnly Property end_marker() As Byte()
        Get
            If IsNothing(_end_marker) Then
                Dim encoding As ASCIIEncoding = New ASCIIEncoding()
                _end_marker = encoding.GetBytes(k_msg_end_marker)
            End If

            Return _end_marker
        End Get
    End Property
End Class

''' <summary>
''' Message kinds carried in cls_tcp_message.msg_type. Both serializers write these by name, so
''' renaming a member stops older messages from parsing.
''' </summary>
Public Enum enum_tcp_msg_type

    execute_function

    bind_to_property                'client ask to be linked to the value of a property
    value_has_changes               'server tell client to change the value of an object property

    hello
    goodbye

End Enum
