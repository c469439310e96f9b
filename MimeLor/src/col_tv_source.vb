' Wraps the loaded TV sources in a list that hands back typed items, so the manager can reach a
' source by index or look one up by its name.
Namespace MimeLor
Public Class col_tv_source
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_tv_source
        Get
            Return CType(InnerList(e_index), cls_tv_source)
        End Get
        Set(ByVal value As cls_tv_source)
            InnerList(e_index) = value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_tv_source)
        ' Nothing checks for duplicates, so loading the plug-ins again can add a second source
        ' with the same name, and lookup by name then returns the earlier one.
        InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Returns the first source whose name equals e_name, or Nothing.
    ''' </summary>
    Public Function get_source_from_name(ByVal e_name As String) As cls_tv_source
        Dim current As cls_tv_source
        For Each current In InnerList
            If current.source_name = e_name Then Return current
        Next
        Return Nothing
    End Function

End Class
End Namespace
