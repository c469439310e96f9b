Public Class cls_command

    Public name As String
    ''' <summary>
    ''' Each command gets its own function list, created with the object.
    ''' </summary>
    Public functions As New col_function

    Public Sub New(ByVal e_name As String)
            name = e_name
    End Sub
End Class
