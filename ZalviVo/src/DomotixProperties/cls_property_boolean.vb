' Boolean property that pushes its value to bound targets as module_name.name. It raises the
' change event on every assignment, even when the value is unchanged. It also publishes three
' actions that ignore their arguments (toggle, set to true and set to false), and each goes
' through the value setter so targets and listeners are notified.
Imports DomotixTools

Namespace DomotixProperties
Public Class cls_property_boolean
    Inherits cls_property
    Sub New(ByVal e_name As String, ByVal e_module_name As String)
        MyBase.New(e_name, e_module_name)
    End Sub
    Private _value As Boolean
    Public Shadows Property value() As Boolean
        Get
            Return _value
        End Get
        Set(ByVal Value As Boolean)
            _value = Value
            update_your_target()
            raise_evt_value_has_changed()
        End Set
    End Property
    Public Overrides Sub update_your_target()
        Dim my_target As I_bindable_target
        For Each my_target In targets
            If Not IsNothing(my_target) And Not IsNothing(value) Then
                my_target.update_my_information(module_name & "." & name, _value)
            End If
        Next
    End Sub
    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        ' Action names are prefixed with the property name, so a property named lamp registers
        ' lamp.toggle_value, lamp.set_to_true and lamp.set_to_false.
        e_methods.add(name & ".toggle_value", AddressOf toggle_value, "Inverser la valeur", "Aucun")
        e_methods.add(name & ".set_to_true", AddressOf set_to_true, "Met la valeur à true", "Aucun")
        e_methods.add(name & ".set_to_false", AddressOf set_to_false, "Met la valeur a false", "Aucun")
    End Sub
    Private Sub toggle_value(ByVal e_param As Object, ByVal e_param2 As Object)
        value = Not _value
    End Sub
    Private Sub set_to_true(ByVal e_param As Object, ByVal e_param2 As Object)
        value = True
    End Sub
    Private Sub set_to_false(ByVal e_param As Object, ByVal e_param2 As Object)
        value = False
    End Sub
End Class
End Namespace
