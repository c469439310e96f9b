Public Class cls_condition
    Public expression As String
    Public [equal] As Object
    Public reverse As Boolean = False

    Public Sub New(ByVal e_expression As String, ByVal e_equal As Object, Optional ByVal e_reverse As Boolean = False)
        expression = e_expression
        ' The literal text "nothing" in the equal attribute becomes Nothing, so a skin can test
        ' for a missing value.
        If e_equal.ToString = "nothing" Then
            [equal] = Nothing
        Else
            [equal] = e_equal
        End If

        reverse = e_reverse
    End Sub

End Class
