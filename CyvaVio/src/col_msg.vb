' Typed list of cls_msg objects built on CollectionBase, appending in insertion order and casting
' items back to cls_msg when read.
Option Explicit On
Option Strict On

Public Class col_msg
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_msg
        Get
            Return CType(InnerList.Item(e_index), cls_msg)
        End Get
        Set(ByVal Value As cls_msg)
            InnerList.Item(e_index) = Value
        End Set
    End Property

    Sub [add](ByVal e_value As cls_msg)
        InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Linear scan comparing msg_id by exact string equality: returns True at the first match, and
    ''' False when the list is empty or no message matches.
    ''' </summary>
    Public Function msg_exists(ByVal e_msg_id As String) As Boolean
        Dim msg As cls_msg

        For Each msg In InnerList
            If msg.msg_id = e_msg_id Then
                Return True
            End If
        Next

        Return False
    End Function


End Class
