''' <summary>
''' Cette classe sert aux clients distants.  Elle répertorie les targets qui sont à bindé
''' </summary>
''' <remarks></remarks>
Public Class cls_client_binding

    Public property_name As String
    Public targets As New col_bindable_target

End Class
