''' <summary>
''' Cette class regroupe des variables globales
''' </summary>
''' <remarks></remarks>
Public Class cls_globales

    Public Shared show_error_msg As Boolean = True

End Class
