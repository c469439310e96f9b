' Image property that pushes its image to every bound target under module_name.name. It raises the
' change event on each assignment, with no change check.
Imports DomotixTools

Namespace DomotixProperties
Public Class cls_property_image
    Inherits cls_property
    Private _value As Image

    Public Shadows Property value() As Image
        Get
            Return _value
        End Get
        Set(ByVal Value As Image)
            _value = Value
            update_your_target()
            raise_evt_value_has_changed()
        End Set
    End Property

    Sub New(ByVal e_name As String, ByVal e_module_name As String)
        MyBase.New(e_name, e_module_name)
    End Sub


    Public Overrides Sub update_your_target()
        For Each my_target As I_bindable_target In targets
            ' Only the target is checked, so a Nothing image is sent too, which lets targets clear
            ' what they show.
            If Not IsNothing(my_target) Then
                my_target.update_my_information(module_name & "." & name, _value)
            End If
        Next
    End Sub
End Class
End Namespace
