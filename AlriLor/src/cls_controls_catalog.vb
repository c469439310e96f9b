Public Class cls_controls_catalog
    ''' <summary>
    ''' Writes an XML catalogue of every control type listed below, with a "domotix_controls" root
    ''' holding one "control" element per type, in list order. Any existing file at e_path is
    ''' overwritten.
    ''' </summary>
    Public Shared Sub create_catalog(ByVal e_path As String)
        Dim v_types As New ArrayList
        v_types.Add(GetType(AlriLor.cls_control_animation))
        v_types.Add(GetType(AlriLor.cls_control_border))
        v_types.Add(GetType(AlriLor.cls_control_button))
        v_types.Add(GetType(AlriLor.cls_control_container))
        v_types.Add(GetType(AlriLor.cls_control_image))
        v_types.Add(GetType(AlriLor.cls_control_listview))
        v_types.Add(GetType(AlriLor.cls_control_program_grid))
        v_types.Add(GetType(AlriLor.cls_control_progressbar))
        v_types.Add(GetType(AlriLor.cls_control_scrollbar))
        v_types.Add(GetType(AlriLor.cls_control_text))
        v_types.Add(GetType(AlriLor.cls_control_textarea))
        v_types.Add(GetType(AlriLor.cls_control_toggle_button))
        v_types.Add(GetType(AlriLor.cls_control_web))
        v_types.Add(GetType(AlriLor.cls_control_program))

        Dim v_doc As New Xml.XmlDocument
        Dim v_root As Xml.XmlNode
        v_root = v_doc.CreateElement("domotix_controls")
        v_doc.AppendChild(v_root)
        Dim v_type As Type
        For Each v_type In v_types
            Dim v_obj As AlriLor.cls_control
            ' Each listed type needs a constructor taking two strings and one reference argument,
            ' or this call throws. The instance is built with empty values only to read its name,
            ' methods and properties.
            v_obj = Activator.CreateInstance(v_type, New Object() {"", "", Nothing})
            Dim v_control As Xml.XmlNode
            v_control = v_doc.CreateElement("control")
            Dim v_type_att As Xml.XmlAttribute
            v_type_att = v_doc.CreateAttribute("type")
            v_type_att.Value = v_obj.get_xml_name()
            v_control.Attributes.Append(v_type_att)
            Dim v_prop, v_meth As Xml.XmlNode
            Dim v_properties, v_methods As Xml.XmlNode
            v_properties = v_doc.CreateElement("properties")
            v_methods = v_doc.CreateElement("methods")
            ' Properties is appended before methods, so it comes first in the output even though
            ' methods are filled first.
            v_control.AppendChild(v_properties)
            v_control.AppendChild(v_methods)
            For Each m As ZalviVo.DomotixMethods.cls_method In v_obj.methods
                v_meth = v_doc.CreateElement("method")
                Dim v_name, v_desc, v_param_desc As Xml.XmlAttribute
                v_name = v_doc.CreateAttribute("name")
                v_desc = v_doc.CreateAttribute("description")
                v_param_desc = v_doc.CreateAttribute("param_description")
                v_name.Value = m.name
                ' Keeps only the text after the last dot, so "a.b.play" becomes "play". With no
                ' dot, LastIndexOf gives -1 and the whole name is kept.
                v_name.Value = v_name.Value.Substring(v_name.Value.LastIndexOf(".") + 1)
                v_desc.Value = m.description
                v_param_desc.Value = m.param_description
                v_meth.Attributes.Append(v_name)
                v_meth.Attributes.Append(v_desc)
                v_meth.Attributes.Append(v_param_desc)
                v_methods.AppendChild(v_meth)
            Next
            For Each m As ZalviVo.DomotixProperties.cls_property In v_obj.properties
                Dim v_att As Xml.XmlAttribute
                v_prop = v_doc.CreateElement("property")
                v_att = v_doc.CreateAttribute("name")
                v_att.Value = m.name
                v_prop.Attributes.Append(v_att)
                v_properties.AppendChild(v_prop)
            Next
            v_root.AppendChild(v_control)
        Next
        ' Saving happens only after every type has been read, so an exception above leaves no file
        ' written.
        v_doc.Save(e_path)
    End Sub
End Class
