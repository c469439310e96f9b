' Abstract property that holds child properties instead of a value of its own. Subclasses fill
' properties in declare_properties, which runs from the constructor. Handler and refresh requests
' are forwarded to the matching child after the module prefix is stripped.
Imports DomotixTools

Namespace DomotixProperties
Public MustInherit Class cls_property_container
    Inherits cls_property
    Public properties As New col_properties
    Sub New(ByVal e_name As String, ByVal e_module_name As String)
        MyBase.New(e_name, e_module_name)
        declare_properties(properties)
    End Sub

    Public Overridable Sub declare_properties(ByRef e_properties As col_properties)

    End Sub


    Public Sub add_property_handler(ByVal e_property_name As String, ByRef e_target As I_bindable_target, Optional ByVal e_param As col_sh_data = Nothing)
        ' Drops the text up to the first dot, so "salon.lamp" becomes "lamp". With no dot, IndexOf
        ' gives -1 and the whole name is kept.
        e_property_name = e_property_name.Substring(e_property_name.IndexOf(".") + 1)
        properties.add_property_handler(e_property_name, e_target, e_param)
    End Sub

    Public Sub update_my_information_requested(ByVal e_property_name As String)
        e_property_name = e_property_name.Substring(e_property_name.IndexOf(".") + 1)
        properties.update_my_information_requested(e_property_name)
    End Sub

    ''' <summary>
    ''' Empty because the child properties notify their own targets.
    ''' </summary>
    Public Overrides Sub update_your_target()
    End Sub
End Class
End Namespace
