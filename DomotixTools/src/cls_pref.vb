Imports System.Xml
Imports System.IO

''' <summary>
''' Parameters of a module kept in one XML file: each parameter has a value, a default, a kind and
''' the labels shown to the user. Values already in the file win over the defaults given to
''' add_parameter.
''' </summary>
Public Class cls_pref

    Public Enum enum_parameter_type
        [string]
        [boolean]
        [integer]
        directory
        list
        shortcut
    End Enum

    Private xml_path As String
    Private doc As XmlDocument

    Public Sub New(ByVal e_xml_path As String)
        xml_path = e_xml_path
        doc = New XmlDocument
        doc.XmlResolver = Nothing
        If File.Exists(xml_path) Then
            Try
                doc.Load(xml_path)
            Catch ex As Exception
                doc = New XmlDocument
            End Try
        End If
        If IsNothing(doc.DocumentElement) Then doc.AppendChild(doc.CreateElement("parameters"))
    End Sub

    Private Function get_node(ByVal e_name As String) As XmlElement
        For Each l_node As XmlNode In doc.DocumentElement.ChildNodes
            If TypeOf l_node Is XmlElement AndAlso CType(l_node, XmlElement).GetAttribute("name") = e_name Then
                Return CType(l_node, XmlElement)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Declares a parameter. A value already stored keeps; otherwise e_default becomes the value.
    ''' </summary>
    Public Sub add_parameter(ByVal e_name As String, ByVal e_default As String, ByVal e_type As enum_parameter_type, ByVal e_label As String, ByVal e_description As String, ByVal e_visible As Boolean, Optional ByVal e_list_values As String = "", Optional ByVal e_category As String = "")
        Dim l_node As XmlElement = get_node(e_name)

        If IsNothing(l_node) Then
            l_node = doc.CreateElement("parameter")
            l_node.SetAttribute("name", e_name)
            l_node.SetAttribute("value", e_default)
            doc.DocumentElement.AppendChild(l_node)
        End If
        l_node.SetAttribute("default", e_default)
        l_node.SetAttribute("type", e_type.ToString)
        l_node.SetAttribute("label", e_label)
        l_node.SetAttribute("description", e_description)
        l_node.SetAttribute("visible", e_visible.ToString)
        l_node.SetAttribute("list_values", e_list_values)
        l_node.SetAttribute("category", e_category)
    End Sub

    ''' <summary>
    ''' Returns "" for a parameter that is neither declared nor stored.
    ''' </summary>
    Public Function get_param(ByVal e_name As String) As String
        Dim l_node As XmlElement = get_node(e_name)
        If IsNothing(l_node) Then Return ""
        Return l_node.GetAttribute("value")
    End Function

    ''' <summary>
    ''' Sets the value in memory, adding the parameter if unknown; save writes it.
    ''' </summary>
    Public Sub set_param(ByVal e_name As String, ByVal e_value As String)
        Dim l_node As XmlElement = get_node(e_name)
        If IsNothing(l_node) Then
            l_node = doc.CreateElement("parameter")
            l_node.SetAttribute("name", e_name)
            doc.DocumentElement.AppendChild(l_node)
        End If
        l_node.SetAttribute("value", e_value)
    End Sub

    Public Sub save()
        Dim l_dir As String = Path.GetDirectoryName(xml_path)
        If l_dir <> "" AndAlso Not Directory.Exists(l_dir) Then Directory.CreateDirectory(l_dir)
        doc.Save(xml_path)
    End Sub

End Class
