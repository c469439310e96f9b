''' <summary>
''' Cette classe sert à un serveur pour gérer les clients distants.
''' Elle répertorie les IP des clients distant par rapport à une proprité
''' </summary>
''' <remarks></remarks>
Public Class cls_server_binding

    Public client_ip As New System.Collections.ArrayList
    Public property_name As String

End Class
