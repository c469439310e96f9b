''' <summary>
''' Ordered list of commands. Lookups compare names exactly and case-sensitively, and the first
''' match wins. add does not reject duplicate names.
''' </summary>
Public Class col_command
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub
    Default Public Property item(ByVal e_index As Integer) As cls_command
        Get
            Return CType(Me.InnerList.Item(e_index), cls_command)
        End Get
        Set(ByVal Value As cls_command)
            Me.InnerList.Item(e_index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing when no command has that name.
    ''' </summary>
    Public Function get_item_by_name(ByVal e_command_name As String) As cls_command
        Dim i As Integer
        For i = 0 To Me.InnerList.Count - 1
            If item(i).name = e_command_name Then
                Return item(i)
            End If
        Next
        Return Nothing
    End Function
    Public Function does_command_exists(ByVal e_command_name As String) As Boolean
        Dim i As Integer
        For i = 0 To Me.InnerList.Count - 1
            If item(i).name = e_command_name Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Sub add(ByVal e_cmd As cls_command)
        Me.InnerList.Add(e_cmd)
    End Sub

End Class
