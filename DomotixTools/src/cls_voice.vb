''' <summary>
''' Offers a single speak method taking text; its body is empty, so calls have no effect.
''' </summary>
Public Class cls_voice

    Public Sub speak(ByVal e_txt As String)
    End Sub

End Class
