''' <summary>
''' Typed list of transitions, kept in insertion order.
''' </summary>
Public Class col_transition
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_transition
        Get
            Return InnerList.Item(e_index)
        End Get
        Set(ByVal value As cls_transition)
            InnerList.Item(e_index) = value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_transition)
        InnerList.Add(e_value)
    End Sub

    Public Function get_item_by_name(ByVal e_name As String) As cls_transition
        For Each l_transition As cls_transition In InnerList
            If l_transition.name = e_name Then
                Return l_transition
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' True while any transition has been started and has not yet reached 100%. next_step clears
    ''' enabled once the end is written.
    ''' </summary>
    Public Function has_enabled_transition() As Boolean
        For Each l_transition As cls_transition In Me
            If l_transition.enabled = True Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
