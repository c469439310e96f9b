''' <summary>
''' The criteria of a list filter, written "key=value", several separated by ";". An item passes
''' when each key is in its information with that value.
''' </summary>
Public Class col_filter
    Inherits CollectionBase

    Public Sub New(ByVal e_filter As String)
        For Each l_criterion As String In e_filter.Split(";"c)
            If l_criterion.IndexOf("="c) > 0 Then
                Me.InnerList.Add(New DictionaryEntry(l_criterion.Substring(0, l_criterion.IndexOf("="c)).Trim, l_criterion.Substring(l_criterion.IndexOf("="c) + 1).Trim))
            End If
        Next
    End Sub

    Public Function test_item(ByVal e_t_info As Hashtable) As Boolean
        For Each l_criterion As DictionaryEntry In Me.InnerList
            If Not e_t_info.ContainsKey(l_criterion.Key) OrElse IsNothing(e_t_info(l_criterion.Key)) Then Return False
            If e_t_info(l_criterion.Key).ToString <> l_criterion.Value.ToString Then Return False
        Next
        Return True
    End Function
End Class
