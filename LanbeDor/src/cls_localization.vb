''' <summary>
''' A region entry whose name is shown through ToString in choice dialogs.
''' </summary>
Public Class cls_localization

    Public name As String
    Public tag As String

    Public Overrides Function ToString() As String
        Return Me.name
    End Function

End Class
