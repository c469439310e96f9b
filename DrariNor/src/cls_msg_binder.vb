''' <summary>
''' Lets a binary message bring back only the types that messages are made of: the message, the
''' bind parameters, the lists, pictures and tables that property values hold. Any other type stops
''' the read, so bytes from the network make no other object.
''' </summary>
Public Class cls_msg_binder
    Inherits Runtime.Serialization.SerializationBinder

    Private Shared ReadOnly k_types As String() = {"DrariNor:DrariNor.cls_tcp_message", "DomotixTools:DomotixTools.col_sh_data", "DomotixTools:DomotixTools.cls_sh_data", _
        "ZalviVo:ZalviVo.DomotixProperties.col_listview_data", "ZalviVo:ZalviVo.DomotixProperties.cls_listview_data", _
        "System.Drawing:System.Drawing.Bitmap", "mscorlib:System.Collections.Hashtable"}

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As System.Type
        If Array.IndexOf(k_types, New Reflection.AssemblyName(assemblyName).Name & ":" & typeName) < 0 Then
            Throw New Runtime.Serialization.SerializationException("Type refusé dans un message : " & typeName)
        End If
        Return Nothing
    End Function
End Class
