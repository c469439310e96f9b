' Integer property that notifies targets and raises the change event only when the value actually
' changes. It publishes increment and decrement actions that take the amount as their first
' argument. Both go through the setter, so the same change check applies.
Imports DomotixTools

Namespace DomotixProperties
Public Class cls_property_integer
    Inherits cls_property

    Private _value As Integer
    Public Shadows Property value() As Integer
        Get
            Return _value
        End Get
        Set(ByVal Value As Integer)
            If Value <> _value Then
                _value = Value
                update_your_target()
                raise_evt_value_has_changed()
            End If
        End Set
    End Property

    Sub New(ByVal e_name As String, ByVal e_module_name As String)
        MyBase.New(e_name, e_module_name)
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        e_methods.add(name & ".increment", AddressOf increment, "Incrémenter la valeur", "valeur à ajouter")
        e_methods.add(name & ".decrement", AddressOf decrement, "Décrémenter la valeur", "valeur à déduire")
    End Sub

    Public Sub increment(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Non-numeric amounts are ignored. CInt rounds halves to even, so "2.5" adds 2 and "3.5"
        ' adds 4. An amount of 0 leaves the value equal, so nothing is sent or raised.
        If IsNumeric(e_param) Then
            value = _value + CInt(e_param)
        End If
    End Sub

    Public Sub decrement(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNumeric(e_param) Then
            value = _value - CInt(e_param)
        End If
    End Sub

    Public Overrides Sub update_your_target()
        Dim my_target As I_bindable_target
        For Each my_target In targets
            If Not IsNothing(my_target) And Not IsNothing(value) Then
                my_target.update_my_information(module_name & "." & name, value)
            End If
        Next
    End Sub
End Class
End Namespace
