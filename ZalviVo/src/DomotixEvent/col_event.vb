' Describes events as module, code and name triples, and keeps them in a list that can be searched
' by code.
Namespace DomotixEvent
Public Class cls_event

    Public code As String
    Public name As String
    Public [module] As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Arguments come in module, code, name order, which differs from the order of the fields.
    ''' </summary>
    Public Sub New(ByVal e_module As String, ByVal e_code As String, ByVal e_name As String)
        Me.code = e_code
        Me.[module] = e_module
        Me.name = e_name
    End Sub


End Class

Public Class col_event
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_event
        Get
            Return CType(Me.InnerList(e_index), cls_event)
        End Get
        Set(ByVal Value As cls_event)
            Me.InnerList(e_index) = Value
        End Set
    End Property

    Public Overloads Sub add(ByVal e_event As cls_event)
        Me.InnerList.Add(e_event)
    End Sub

    Public Overloads Sub add(ByVal e_module As String, ByVal e_code As String, ByVal e_name As String)
        Me.InnerList.Add(New cls_event(e_module, e_code, e_name))
    End Sub

    ''' <summary>
    ''' Scans in insertion order and returns the first event whose code matches, so a duplicate code
    ''' hides later entries; returns Nothing when no code matches.
    ''' </summary>
    Public Function get_item_by_code(ByVal e_code As String) As cls_event
        For Each obj_event As cls_event In Me.InnerList
            If obj_event.code = e_code Then
                Return obj_event
            End If
        Next
        Return Nothing
    End Function

End Class
End Namespace
