''' <summary>
''' One web TV channel of the catalogue: num is its number there, url the address of its stream.
''' </summary>
Public Class cls_webtv
    Public num As Integer
    Public name As String
    Public country As String = ""
    Public description As String = ""
    Public url As String = ""
    Public img As Image
    Public quality As String = ""
    Public rank As Integer

    Public Sub New(ByVal e_name As String)
        name = e_name
    End Sub
End Class
