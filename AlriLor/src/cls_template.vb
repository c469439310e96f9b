''' <summary>
''' Template name plus its XML node; col_template looks entries up by this name.
''' </summary>
Public Class cls_template
    Public name As String
    Public node As Xml.XmlNode
End Class
