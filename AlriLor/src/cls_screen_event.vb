' Keeps named screen events, each with a parameter string and its own function collection, in a
' typed list. Items are cast back from the untyped inner list, and get_item_by_name returns the
' first event with a matching name, or Nothing if none matches.
Imports System.Collections

Public Class cls_screen_event
    Public name As String
    Public param As String
    Public functions As New col_function
End Class

Public Class col_screen_event
    Inherits CollectionBase

    Public Sub add(ByVal e_value As cls_screen_event)
        Me.InnerList.Add(e_value)
    End Sub

    Default Public Property item(ByVal e_index As Integer) As cls_screen_event
        Get
            Return CType(Me.InnerList(e_index), cls_screen_event)
        End Get
        Set(ByVal Value As cls_screen_event)
            Me.InnerList(e_index) = Value
        End Set
    End Property

    Public Function get_item_by_name(ByVal e_name As String) As cls_screen_event
        For Each objScreenEvent As cls_screen_event In Me.InnerList
            If objScreenEvent.name = e_name Then
                Return objScreenEvent
            End If
        Next
        Return Nothing
    End Function

End Class
