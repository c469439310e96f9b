Public Class cls_screen

    ''' <summary>
    ''' Resolution of the primary screen, such as "1024x768".
    ''' </summary>
    Public Shared Function GetStringResolution2() As String
        Return Screen.PrimaryScreen.Bounds.Width & "x" & Screen.PrimaryScreen.Bounds.Height
    End Function

End Class
